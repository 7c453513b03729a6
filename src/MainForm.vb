' Solves two-variable linear programs by the graphical method: the user enters Z = a·x + b·y,
' chooses to maximize or minimize, and types constraint rows into a grid. SolveProblem validates
' the grid and finds the feasible vertices by intersecting every pair of boundary lines, including
' both axes. It then checks for an unbounded improving direction, picks the best vertex and writes
' a text report. It stores the constraints, vertices, optimum and plot range in fields that
' DrawPlot reads on every repaint. DrawPlot clips a square to each constraint to shade the
' feasible region, then draws the lines, the vertices and the optimum.
Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Public Class MainForm

    ''' <summary>
    ''' One constraint A·x + B·y Op RHS, where Op is "&lt;=", "&gt;=" or "=". CandidateVertices also
    ''' builds the two axis lines with this type, leaving Op as Nothing, because there they are used
    ''' only as lines.
    ''' </summary>
    Private Class ConstraintRow
        Public A As Double
        Public B As Double
        Public RHS As Double
        Public Op As String
    End Class

    ''' <summary>
    ''' SolveProblem writes these fields and DrawPlot reads them. A solve that fails while parsing
    ''' throws before they are assigned, so the previous picture stays.
    ''' </summary>
    Private currentConstraints As New List(Of ConstraintRow)()
    Private vertices As New List(Of PointF)()
    ''' <summary>
    ''' Nothing when the region is empty, the problem is unbounded, or nothing has been solved.
    ''' </summary>
    Private optimum As PointF?
    ''' <summary>
    ''' Side of the plotted square in problem units. It stays 10 until the first successful solve.
    ''' </summary>
    Private plotLimit As Double = 10.0#
    ''' <summary>
    ''' Tolerance for constraint slack, determinants and direction components, so points on a
    ''' boundary count as feasible despite rounding.
    ''' </summary>
    Private Const EPS As Double = 0.000001

    Public Sub New()
        Text = "LinearGraph Optimizer 1.0 — Programmazione lineare"
        ' If the icon file is missing or cannot be read, the icon associated with the executable
        ' is used instead.
        Try
            Icon = New Icon(Path.Combine(AppContext.BaseDirectory, "LinearGraphOptimizer.ico"))
        Catch
            Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        End Try
        WindowState = FormWindowState.Maximized
        MinimumSize = New Size(1080, 720)
        BackColor = Color.FromArgb(9, 24, 43)
        ForeColor = Color.White
        Font = New Font("Segoe UI", 10.0F)
        ' The controls must exist before LoadExample fills them and runs the first solve.
        BuildUi()
        LoadExample()
    End Sub

    Private Function TitleLabel(t As String, size As Single) As Label
        Return New Label() With {
            .Text = t,
            .AutoSize = True,
            .ForeColor = Color.FromArgb(232, 196, 119),
            .Font = New Font("Segoe UI", size, FontStyle.Bold),
            .Margin = New Padding(0, 8, 8, 8)
        }
    End Function

    ''' <summary>
    ''' Minimum and Maximum are set before Value, because NumericUpDown rejects a value outside its
    ''' current range.
    ''' </summary>
    Private Sub ConfigureNumber(n As NumericUpDown, value As Decimal)
        n.DecimalPlaces = 2
        n.Minimum = -100000
        n.Maximum = 100000
        n.Increment = 1
        n.Value = value
        n.Width = 95
    End Sub

    Private Sub BuildUi()
        Dim header As New Label() With {
            .Text = "LINEARGRAPH OPTIMIZER 1.0  |  Metodo grafico",
            .Dock = DockStyle.Top, .Height = 65,
            .Font = New Font("Segoe UI", 20.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(232, 196, 119), .TextAlign = ContentAlignment.MiddleCenter
        }
        Controls.Add(header)

        Dim main As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1,
            .BackColor = Color.FromArgb(9, 24, 43)
        }
        main.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 460.0F))
        main.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ' Docking is laid out from the back of the z-order. Bringing the fill panel to the front
        ' makes it take only the space left below the top header.
        Controls.Add(main)
        main.BringToFront()

        Dim lpanel As New Panel() With {.Dock = DockStyle.Fill}
        Dim rpanel As New Panel() With {.Dock = DockStyle.Fill, .Padding = New Padding(8, 12, 16, 12)}
        main.Controls.Add(lpanel, 0, 0)
        main.Controls.Add(rpanel, 1, 0)

        ' Rows hold the objective title, the a/b inputs with the mode, the constraint title, the
        ' grid (55%) and the buttons with the report (45%).
        Dim layout As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .Padding = New Padding(14), .ColumnCount = 1, .RowCount = 5
        }
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 45.0F))
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 65.0F))
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 38.0F))
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 55.0F))
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 45.0F))
        lpanel.Controls.Add(layout)
        layout.Controls.Add(TitleLabel("Funzione obiettivo: Z = a·x + b·y", 13.0F), 0, 0)

        Dim obj As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .WrapContents = False}
        ConfigureNumber(aBox, 30D)
        ConfigureNumber(bBox, 20D)
        modeBox.DropDownStyle = ComboBoxStyle.DropDownList
        modeBox.Items.AddRange(New Object() {"Massimizza", "Minimizza"})
        ' Index 0 means maximize; SolveProblem tests SelectedIndex = 0.
        modeBox.SelectedIndex = 0
        modeBox.Width = 135
        obj.Controls.AddRange(New Control() {
            New Label() With {.Text = "a =", .AutoSize = True, .Margin = New Padding(3, 10, 3, 0)}, aBox,
            New Label() With {.Text = "b =", .AutoSize = True, .Margin = New Padding(12, 10, 3, 0)}, bBox, modeBox
        })
        layout.Controls.Add(obj, 0, 1)

        layout.Controls.Add(TitleLabel("Vincoli: A·x + B·y  ≤/≥/=  C   (x ≥ 0, y ≥ 0)", 11.0F), 0, 2)

        constraints.Dock = DockStyle.Fill
        constraints.BackgroundColor = Color.FromArgb(20, 43, 68)
        constraints.ForeColor = Color.Black
        constraints.AllowUserToAddRows = True
        constraints.AllowUserToDeleteRows = True
        constraints.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        constraints.RowHeadersVisible = False
        ' SolveProblem reads cells by the column names A, B, Op and C, so renaming a column here
        ' breaks parsing.
        constraints.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "A", .HeaderText = "A"})
        constraints.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "B", .HeaderText = "B"})

        Dim op As New DataGridViewComboBoxColumn() With {.Name = "Op", .HeaderText = "Segno"}
        ' These exact strings are compared in SolveProblem, Feasible, ImprovingRay and
        ' ClipPolygon.
        op.Items.AddRange(New Object() {"<=", ">=", "="})
        constraints.Columns.Add(op)

        constraints.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "C", .HeaderText = "C"})
        layout.Controls.Add(constraints, 0, 3)

        Dim actions As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .RowCount = 2, .ColumnCount = 1}
        actions.RowStyles.Add(New RowStyle(SizeType.Absolute, 49.0F))
        actions.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Fill}
        For Each b In New Button() {solveButton, exampleButton, clearButton}
            b.Width = 132
            b.Height = 36
            b.FlatStyle = FlatStyle.Flat
            b.BackColor = Color.FromArgb(40, 85, 130)
            b.ForeColor = Color.White
            buttons.Controls.Add(b)
        Next
        solveButton.Text = "RISOLVI"
        exampleButton.Text = "ESEMPIO"
        clearButton.Text = "PULISCI"
        AddHandler solveButton.Click, AddressOf SolveClick
        AddHandler exampleButton.Click, Sub(s, e)
                                            LoadExample()
                                        End Sub
        ' Clearing resets everything DrawPlot uses except plotLimit, so the axes keep the last
        ' scale.
        AddHandler clearButton.Click, Sub(s, e)
                                          constraints.Rows.Clear()
                                          output.Clear()
                                          vertices.Clear()
                                          currentConstraints.Clear()
                                          optimum = Nothing
                                          plot.Invalidate()
                                      End Sub
        actions.Controls.Add(buttons, 0, 0)

        output.Dock = DockStyle.Fill
        output.Multiline = True
        output.ReadOnly = True
        output.ScrollBars = ScrollBars.Both
        output.WordWrap = False
        output.BackColor = Color.FromArgb(20, 43, 68)
        output.ForeColor = Color.White
        output.Font = New Font("Consolas", 10.0F)
        actions.Controls.Add(output, 0, 1)
        layout.Controls.Add(actions, 0, 4)

        plot.Dock = DockStyle.Fill
        plot.BackColor = Color.FromArgb(245, 249, 253)
        AddHandler plot.Paint, AddressOf DrawPlot
        rpanel.Controls.Add(plot)
    End Sub

    ''' <summary>
    ''' Loads max 30x + 20y with x + y ≤ 6 and 2x + y ≤ 8. The feasible vertices are (0,0), (4,0),
    ''' (2,4) and (0,6), with Z = 0, 120, 140 and 120, so the optimum is (2,4) with Z = 140.
    ''' </summary>
    Private Sub LoadExample()
        aBox.Value = 30
        bBox.Value = 20
        modeBox.SelectedIndex = 0
        constraints.Rows.Clear()
        constraints.Rows.Add(1, 1, "<=", 6)
        constraints.Rows.Add(2, 1, "<=", 8)

        SolveProblem()
    End Sub

    Private Sub SolveClick(sender As Object, e As EventArgs)
        SolveProblem()
    End Sub

    ''' <summary>
    ''' A blank cell raises an error that SolveProblem shows in a message box. The current culture
    ''' is tried first. Float does not allow group separators, so "2.5" fails under a comma-decimal
    ''' culture; it then succeeds as invariant. Likewise "2,5" under a dot culture becomes "2.5".
    ''' </summary>
    Private Function ParseNumber(value As Object) As Double
        If value Is Nothing OrElse String.IsNullOrWhiteSpace(value.ToString()) Then Throw New Exception("Compila tutti i campi dei vincoli.")
        Dim t As String = value.ToString().Trim()
        Dim d As Double
        If Double.TryParse(t, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return d
        If Double.TryParse(t.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        Throw New Exception("Numero non valido: " & t)
    End Function

    ''' <summary>
    ''' Checks x ≥ 0 and y ≥ 0, then every constraint, each within EPS of its bound. Any violated
    ''' row rejects the point.
    ''' </summary>
    Private Function Feasible(x As Double, y As Double, cs As List(Of ConstraintRow)) As Boolean
        If x < -EPS OrElse y < -EPS Then Return False
        For Each c In cs
            Dim v As Double = c.A * x + c.B * y - c.RHS
            If c.Op = "<=" AndAlso v > EPS Then Return False
            If c.Op = ">=" AndAlso v < -EPS Then Return False
            If c.Op = "=" AndAlso Math.Abs(v) > EPS Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Works on a copy of cs, so the axis lines x = 0 and y = 0 are not added to the caller's list.
    ''' For n constraints, (n+2)(n+1)/2 pairs of lines are solved. Feasibility is tested only
    ''' against cs, because Feasible checks the signs of x and y itself.
    ''' </summary>
    Private Function CandidateVertices(cs As List(Of ConstraintRow)) As List(Of PointF)
        Dim lines As New List(Of ConstraintRow)(cs)
        lines.Add(New ConstraintRow() With {.A = 1, .B = 0, .RHS = 0})
        lines.Add(New ConstraintRow() With {.A = 0, .B = 1, .RHS = 0})
        Dim res As New List(Of PointF)()
        For i As Integer = 0 To lines.Count - 2
            For j As Integer = i + 1 To lines.Count - 1
                Dim line1 = lines(i)
                Dim line2 = lines(j)
                Dim det As Double = line1.A * line2.B - line2.A * line1.B
                ' Parallel or identical lines have no single crossing point and are skipped.
                If Math.Abs(det) < EPS Then Continue For
                ' Cramer's rule. For x + y = 6 and 2x + y = 8, det = 1·1 − 2·1 = −1, so x = (6·1 −
                ' 8·1)/−1 = 2 and y = (1·8 − 2·6)/−1 = 4.
                Dim x As Double = (line1.RHS * line2.B - line2.RHS * line1.B) / det
                Dim y As Double = (line1.A * line2.RHS - line2.A * line1.RHS) / det
                ' Crossings that coincide within 0.0001, such as three lines meeting at one point,
                ' are kept once.
                If Feasible(x, y, cs) AndAlso Not res.Any(Function(p) Math.Abs(p.X - x) < 0.0001 AndAlso Math.Abs(p.Y - y) < 0.0001) Then
                    res.Add(New PointF(CSng(x), CSng(y)))
                End If
            Next
        Next
        Return res
    End Function

    ''' <summary>
    ''' Reports whether Z can improve without limit along a ray. The only directions tried are the
    ''' two axes and both directions along each constraint line, (B, −A) and (−B, A). A direction
    ''' qualifies if it is nonzero and non-negative, so it stays in x, y ≥ 0. It must also not push
    ''' A·d up for "&lt;=", down for "&gt;=", or away from zero for "=". For the example, (1,0) and
    ''' (0,1) both raise x + y, and the other directions have a negative component, so the result is
    ''' False.
    ''' </summary>
    Private Function ImprovingRay(cs As List(Of ConstraintRow), a As Double, b As Double, maximize As Boolean) As Boolean
        Dim dirs As New List(Of PointF)() From {New PointF(1, 0), New PointF(0, 1)}
        For Each c In cs
            dirs.Add(New PointF(CSng(c.B), CSng(-c.A)))
            dirs.Add(New PointF(CSng(-c.B), CSng(c.A)))
        Next
        For Each d In dirs
            If d.X < -EPS OrElse d.Y < -EPS OrElse (Math.Abs(d.X) + Math.Abs(d.Y) < EPS) Then Continue For
            Dim ok As Boolean = True
            For Each c In cs
                Dim v As Double = c.A * d.X + c.B * d.Y
                If c.Op = "<=" AndAlso v > EPS Then ok = False
                If c.Op = ">=" AndAlso v < -EPS Then ok = False
                If c.Op = "=" AndAlso Math.Abs(v) > EPS Then ok = False
            Next
            Dim rate As Double = a * d.X + b * d.Y
            ' Z changes by a·dx + b·dy per unit step along d; a strictly improving rate for the
            ' chosen mode means unbounded.
            If ok AndAlso ((maximize AndAlso rate > EPS) OrElse (Not maximize AndAlso rate < -EPS)) Then Return True
        Next
        Return False
    End Function

    Private Sub SolveProblem()
        Try
            ' Commits a cell that is still being edited, so its typed value is read.
            constraints.EndEdit()
            Dim cs As New List(Of ConstraintRow)()
            For Each row As DataGridViewRow In constraints.Rows
                ' The empty placeholder row used for adding new rows is ignored.
                If row.IsNewRow Then Continue For
                Dim op = Convert.ToString(row.Cells("Op").Value)
                ' An unset sign cell converts to an empty string and is rejected here.
                If op <> "<=" AndAlso op <> ">=" AndAlso op <> "=" Then Throw New Exception("Seleziona il segno <=, >= oppure = per ogni vincolo.")
                Dim c As New ConstraintRow() With {
                    .A = ParseNumber(row.Cells("A").Value),
                    .B = ParseNumber(row.Cells("B").Value),
                    .RHS = ParseNumber(row.Cells("C").Value),
                    .Op = op
                }
                ' A row with both coefficients zero describes no line and would give zero
                ' determinants and no drawable boundary.
                If Math.Abs(c.A) < EPS AndAlso Math.Abs(c.B) < EPS Then Throw New Exception("Un vincolo non può avere A e B entrambi nulli.")
                cs.Add(c)
            Next
            If cs.Count = 0 Then Throw New Exception("Inserisci almeno un vincolo.")

            Dim objA As Double = Convert.ToDouble(aBox.Value)
            Dim objB As Double = Convert.ToDouble(bBox.Value)
            Dim maximize As Boolean = modeBox.SelectedIndex = 0
            Dim vs As List(Of PointF) = CandidateVertices(cs)

            currentConstraints = cs
            vertices = vs
            ' Reset first, so an empty or unbounded result shows no red circle.
            optimum = Nothing

            Dim sb As New StringBuilder()
            sb.AppendLine(If(maximize, "MASSIMIZZAZIONE", "MINIMIZZAZIONE") & $"  Z = {objA:0.##}x + {objB:0.##}y")
            sb.AppendLine("Vincoli: x >= 0, y >= 0")
            For Each c In cs
                sb.AppendLine($"  {c.A:0.##}x + {c.B:0.##}y {c.Op} {c.RHS:0.##}")
            Next
            sb.AppendLine()

            If vs.Count = 0 Then
                sb.AppendLine("REGIONE AMMISSIBILE VUOTA: nessuna soluzione.")
            Else
                sb.AppendLine("VERTICI AMMISSIBILI:")
                ' Sorted by x and then y for the report only; vs itself keeps its discovery order.
                For Each p In vs.OrderBy(Function(pt) pt.X).ThenBy(Function(pt) pt.Y)
                    sb.AppendLine($"  ({p.X:0.###}; {p.Y:0.###})   Z = {objA * p.X + objB * p.Y:0.###}")
                Next
                sb.AppendLine()

                ' The unboundedness check runs only when there is at least one feasible vertex.
                If ImprovingRay(cs, objA, objB, maximize) Then
                    sb.AppendLine("PROBLEMA ILLIMITATO: la funzione obiettivo migliora senza limite.")
                Else
                    ' The order is stable, so among vertices with equal Z the first one found by
                    ' CandidateVertices wins.
                    Dim best As PointF = If(maximize, vs.OrderByDescending(Function(v) objA * v.X + objB * v.Y).First(), vs.OrderBy(Function(v) objA * v.X + objB * v.Y).First())
                    optimum = best
                    sb.AppendLine($"SOLUZIONE OTTIMA: x = {best.X:0.###}; y = {best.Y:0.###}")
                    sb.AppendLine($"VALORE OTTIMO: Z = {objA * best.X + objB * best.Y:0.###}")
                    sb.AppendLine("Nota: possono esistere più soluzioni ottime lungo un lato.")
                End If
            End If

            output.Text = sb.ToString()
            ' The range starts at 8 and grows to 1.3 times the largest vertex coordinate. It also
            ' grows to 1.15 times each axis intercept with a positive coefficient, capped at 1000
            ' per intercept, with 100000 overall. For the example, the vertices give 7.8 and 2x +
            ' y ≤ 8 has a y-intercept of 8·1.15 = 9.2, so plotLimit = 9.2.
            Dim limit As Double = 8.0#
            For Each p In vs
                limit = Math.Max(limit, Math.Max(p.X, p.Y) * 1.3)
            Next
            For Each c In cs
                If c.A > EPS Then limit = Math.Max(limit, Math.Min(1000, Math.Abs(c.RHS / c.A) * 1.15))
                If c.B > EPS Then limit = Math.Max(limit, Math.Min(1000, Math.Abs(c.RHS / c.B) * 1.15))
            Next
            plotLimit = Math.Min(100000, limit)
            plot.Invalidate()
        Catch ex As Exception
            ' Every validation or parse error ends up here as a warning; the report and plot keep
            ' their earlier content.
            MessageBox.Show(ex.Message, "Controlla i dati", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Clips a convex polygon to one half-plane by the Sutherland–Hodgman method. f is negated for
    ''' "&gt;=", so f ≤ EPS always means inside. Each edge from cur to nxt adds points in polygon
    ''' order: nxt if both ends are inside, the crossing if it leaves, and the crossing then nxt if
    ''' it enters.
    ''' </summary>
    Private Function ClipPolygon(poly As List(Of PointF), c As ConstraintRow) As List(Of PointF)
        Dim f = Function(p As PointF) As Double
                    Dim v As Double = c.A * p.X + c.B * p.Y - c.RHS
                    If c.Op = ">=" Then v = -v
                    Return v
                End Function
        ' An equality is clipped as "<=" and then ">=". This leaves a region of zero width along
        ' the line, which DrawPlot draws as a segment once its repeated points are merged.
        If c.Op = "=" Then
            Dim le As New ConstraintRow() With {.A = c.A, .B = c.B, .RHS = c.RHS, .Op = "<="}
            Dim ge As New ConstraintRow() With {.A = c.A, .B = c.B, .RHS = c.RHS, .Op = ">="}
            Return ClipPolygon(ClipPolygon(poly, le), ge)
        End If
        Dim result As New List(Of PointF)()
        If poly.Count = 0 Then Return result
        For i As Integer = 0 To poly.Count - 1
            Dim cur As PointF = poly(i)
            Dim nxt As PointF = poly((i + 1) Mod poly.Count)
            Dim fc As Double = f(cur)
            Dim fn As Double = f(nxt)
            Dim ci As Boolean = fc <= EPS
            Dim ni As Boolean = fn <= EPS
            If ci AndAlso ni Then
                result.Add(nxt)
            ElseIf ci AndAlso Not ni Then
                ' The crossing lies where f becomes zero. For cur (0,0), nxt (10,0) and x + y ≤ 6,
                ' fc = −6 and fn = 4, so t = 0.6 and the point is (6,0).
                Dim t As Double = fc / (fc - fn)
                result.Add(New PointF(CSng(cur.X + t * (nxt.X - cur.X)), CSng(cur.Y + t * (nxt.Y - cur.Y))))
            ElseIf Not ci AndAlso ni Then
                Dim t As Double = fc / (fc - fn)
                result.Add(New PointF(CSng(cur.X + t * (nxt.X - cur.X)), CSng(cur.Y + t * (nxt.Y - cur.Y))))
                result.Add(nxt)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Maps problem units onto a square of side pixels whose origin is at the bottom-left margin,
    ''' with y increasing upward on screen.
    ''' </summary>
    Private Sub DrawPlot(sender As Object, e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim w As Integer = plot.ClientSize.Width
        Dim h As Integer = plot.ClientSize.Height
        ' Nothing is drawn while the control is too small to hold the margins.
        If w < 100 OrElse h < 100 Then Return
        Dim margin As Single = 58.0F
        Dim side As Single = Math.Min(w - margin - 24, h - margin - 24)
        If side <= 0 Then Return
        ' Pixels per unit. An 800×600 client gives side = min(718, 518) = 518, so with plotLimit
        ' 9.2 one unit is about 56.3 pixels.
        Dim sc As Single = side / CSng(plotLimit)

        Dim frameOrigin As Single = margin
        Dim frameBottom As Single = h - margin
        Dim toScreen As Func(Of Double, Double, PointF) = Function(x As Double, y As Double) New PointF(frameOrigin + CSng(x) * sc, frameBottom - CSng(y) * sc)

        Using grid As New Pen(Color.FromArgb(221, 229, 237), 1.0F), axis As New Pen(Color.FromArgb(35, 58, 79), 2.0F)
            ' Eleven grid lines per axis at tenths of plotLimit, each with its value printed below
            ' or to the left.
            For i As Integer = 0 To 10
                Dim v As Double = plotLimit * i / 10
                g.DrawLine(grid, toScreen(v, 0), toScreen(v, plotLimit))
                g.DrawLine(grid, toScreen(0, v), toScreen(plotLimit, v))
                Using f As New Font("Segoe UI", 8.0F)
                    g.DrawString(v.ToString("0.##"), f, Brushes.DimGray, toScreen(v, 0).X - 10, frameBottom + 8)
                    g.DrawString(v.ToString("0.##"), f, Brushes.DimGray, frameOrigin - 50, toScreen(0, v).Y - 8)
                End Using
            Next
            g.DrawLine(axis, toScreen(0, 0), toScreen(plotLimit, 0))
            g.DrawLine(axis, toScreen(0, 0), toScreen(0, plotLimit))
        End Using

        ' The region starts as the whole plotted square, which already applies x ≥ 0 and y ≥ 0.
        ' Each constraint then cuts it down in turn. With no constraints nothing is filled.
        Dim poly As New List(Of PointF)() From {New PointF(0, 0), New PointF(CSng(plotLimit), 0), New PointF(CSng(plotLimit), CSng(plotLimit)), New PointF(0, CSng(plotLimit))}
        For Each c In currentConstraints
            poly = ClipPolygon(poly, c)
        Next
        ' Clipping repeats the end points of an equality's segment, so a point is kept once.
        poly = poly.Where(Function(p, i) Not poly.Take(i).Any(Function(q) Math.Abs(q.X - p.X) < 0.0001 AndAlso Math.Abs(q.Y - p.Y) < 0.0001)).ToList()
        If poly.Count >= 3 AndAlso currentConstraints.Count > 0 Then
            Using fill As New SolidBrush(Color.FromArgb(95, 40, 165, 116))
                g.FillPolygon(fill, poly.Select(Function(pt) toScreen(pt.X, pt.Y)).ToArray())
            End Using
        ElseIf poly.Count = 2 Then
            Using p As New Pen(Color.FromArgb(40, 165, 116), 4)
                g.DrawLine(p, toScreen(poly(0).X, poly(0).Y), toScreen(poly(1).X, poly(1).Y))
            End Using
        End If

        ' Constraint lines take colors by index, cycling after five.
        Dim colors() As Color = {Color.SteelBlue, Color.DarkOrange, Color.MediumVioletRed, Color.DarkCyan, Color.DarkSlateBlue}
        For idx As Integer = 0 To currentConstraints.Count - 1
            Dim c = currentConstraints(idx)
            Dim pts As New List(Of PointF)()
            ' The line is intersected with the four edges of the square, and only hits inside the
            ' square are kept. A line through a corner hits two edges there, so that point is kept
            ' once. The first two hits are joined.
            If Math.Abs(c.B) > EPS Then
                ' For 2x + y = 8 with plotLimit 9.2, the left edge gives y0 = 8, which is kept as
                ' (0,8). The right edge gives y1 = −10.4, which is dropped. Then x0 = 4 gives
                ' (4,0), and x1 = −0.6 is dropped. So the segment runs from (0,8) to (4,0).
                Dim y0 As Double = c.RHS / c.B
                Dim y1 As Double = (c.RHS - c.A * plotLimit) / c.B
                If y0 >= 0 AndAlso y0 <= plotLimit Then pts.Add(toScreen(0, y0))
                If y1 >= 0 AndAlso y1 <= plotLimit Then pts.Add(toScreen(plotLimit, y1))
            End If
            If Math.Abs(c.A) > EPS Then
                Dim x0 As Double = c.RHS / c.A
                Dim x1 As Double = (c.RHS - c.B * plotLimit) / c.A
                If x0 >= 0 AndAlso x0 <= plotLimit Then pts.Add(toScreen(x0, 0))
                If x1 >= 0 AndAlso x1 <= plotLimit Then pts.Add(toScreen(x1, plotLimit))
            End If
            ' Hits closer than half a pixel on screen count as the same point.
            pts = pts.Where(Function(p, i) Not pts.Take(i).Any(Function(q) Math.Abs(q.X - p.X) < 0.5 AndAlso Math.Abs(q.Y - p.Y) < 0.5)).ToList()
            If pts.Count >= 2 Then
                Using p As New Pen(colors(idx Mod colors.Length), 2)
                    g.DrawLine(p, pts(0), pts(1))
                End Using
            End If
        Next

        ' Each feasible vertex gets a dot and its coordinates, whether or not the problem is
        ' bounded.
        For Each v In vertices
            Dim p = toScreen(v.X, v.Y)
            g.FillEllipse(Brushes.DarkBlue, p.X - 4, p.Y - 4, 8, 8)
            Using f As New Font("Segoe UI", 9, FontStyle.Bold)
                g.DrawString($"({v.X:0.##}; {v.Y:0.##})", f, Brushes.DarkBlue, p.X + 5, p.Y - 18)
            End Using
        Next

        ' The red ring appears only after a solve that found a bounded optimum.
        If optimum.HasValue Then
            Dim o = toScreen(optimum.Value.X, optimum.Value.Y)
            Using p As New Pen(Color.Red, 3)
                g.DrawEllipse(p, o.X - 9, o.Y - 9, 18, 18)
            End Using
        End If
        Using f As New Font("Segoe UI", 11, FontStyle.Bold)
            g.DrawString("Regione ammissibile (verde) — ottimo (cerchio rosso)", f, Brushes.DarkSlateGray, 16, 10)
        End Using
    End Sub
End Class
