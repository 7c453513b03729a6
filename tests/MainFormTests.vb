''' <summary>
''' Drives the real main window through its controls, as a user does.
''' </summary>
Public Class MainFormTests

    Private Shared Sub WithForm(test As Action(Of MainForm))
        Using form As New MainForm()
            form.Show()
            Application.DoEvents()
            test(form)
            form.Close()
        End Using
    End Sub

    Private Shared Function Part(Of T)(form As MainForm, name As String) As T
        Return CType(GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    ''' <summary>
    ''' Sets the objective, the mode and the grid, clicks RISOLVI and returns the output box's text.
    ''' </summary>
    Private Shared Function Solve(form As MainForm, a As Decimal, b As Decimal, maximize As Boolean, ParamArray rows As Object()()) As String
        Part(Of NumericUpDown)(form, "aBox").Value = a
        Part(Of NumericUpDown)(form, "bBox").Value = b
        Part(Of ComboBox)(form, "modeBox").SelectedIndex = If(maximize, 0, 1)
        Dim grid = Part(Of DataGridView)(form, "constraints")
        grid.Rows.Clear()
        For Each r In rows
            grid.Rows.Add(r)
        Next
        Part(Of Button)(form, "solveButton").PerformClick()
        Return Part(Of TextBox)(form, "output").Text
    End Function

    ''' <summary>
    ''' Counts the plot's pixels of the green region or segment. The background, grid, axes, lines
    ''' and labels all have G below B or R.
    ''' </summary>
    Private Shared Function GreenPixels(form As MainForm) As Integer
        Return Pixels(form, Function(c) c.G > c.B + 8 AndAlso c.G > c.R + 20)
    End Function

    ''' <summary>
    ''' Paints the plot panel to a bitmap and counts the pixels that match.
    ''' </summary>
    Private Shared Function Pixels(form As MainForm, match As Func(Of Color, Boolean)) As Integer
        Dim plot = Part(Of Panel)(form, "plot")
        Dim count = 0
        Using bmp As New Bitmap(plot.Width, plot.Height)
            plot.DrawToBitmap(bmp, New Rectangle(0, 0, plot.Width, plot.Height))
            For x = 0 To bmp.Width - 1
                For y = 0 To bmp.Height - 1
                    If match(bmp.GetPixel(x, y)) Then count += 1
                Next
            Next
        End Using
        Return count
    End Function

    <Fact>
    Public Sub OpensWithTheExampleSolved()
        WithForm(Sub(form)
                     Dim text = Part(Of TextBox)(form, "output").Text
                     Assert.Contains("SOLUZIONE OTTIMA: x = 2; y = 4", text)
                     Assert.Contains("VALORE OTTIMO: Z = 140", text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub MinimisesOverGreaterOrEqualRows()
        WithForm(Sub(form)
                     Dim text = Solve(form, 2, 3, False, {1, 1, ">=", 4}, {1, 3, ">=", 6})
                     Assert.Contains("SOLUZIONE OTTIMA: x = 3; y = 1", text)
                     Assert.Contains("VALORE OTTIMO: Z = 9" & Environment.NewLine, text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SaysWhenTheRegionIsEmpty()
        WithForm(Sub(form)
                     Dim text = Solve(form, 1, 1, True, {1, 1, "<=", 2}, {1, 1, ">=", 5})
                     Assert.Contains("REGIONE AMMISSIBILE VUOTA", text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SaysWhenTheProblemIsUnbounded()
        WithForm(Sub(form)
                     Dim text = Solve(form, 1, 1, True, {1, 1, ">=", 2})
                     Assert.Contains("PROBLEMA ILLIMITATO", text)
                     Assert.DoesNotContain("SOLUZIONE OTTIMA", text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SolvesAnEqualityAndDrawsItsSegment()
        WithForm(Sub(form)
                     Dim text = Solve(form, 30, 20, True, {1, 2, "=", 6})
                     Assert.Contains("SOLUZIONE OTTIMA: x = 6; y = 0", text)
                     Assert.Contains("VALORE OTTIMO: Z = 180", text)
                     Assert.True(GreenPixels(form) > 0)
                     ' y ≥ 2x is steeper than 45 degrees and meets two edges at the origin. Its line is
                     ' the first one, steel blue: no other part of the plot has B and G that far above R.
                     Solve(form, 30, 20, True, {-2, 1, ">=", 0}, {1, 1, "<=", 6})
                     Assert.True(Pixels(form, Function(c) c.B > c.R + 60 AndAlso c.G > c.R + 30) > 100)
                 End Sub)
    End Sub

    <Fact>
    Public Sub BadInputWarnsAndKeepsTheLastResult()
        WithForm(Sub(form)
                     Dim before = Part(Of TextBox)(form, "output").Text
                     ' An empty cell, a bad number, no sign, A = B = 0 and no rows.
                     Dim cases As Object()()() = {
                         ({New Object() {1, 1, "<=", Nothing}}),
                         ({New Object() {1, 1, "<=", "sei"}}),
                         ({New Object() {1, 1, Nothing, 6}}),
                         ({New Object() {0, 0, "<=", 6}}),
                         (New Object()() {})}
                     For Each rows In cases
                         Dim caption As String = Nothing
                         ' The warning is modal, so a timer closes it from inside its own message loop.
                         Using closer As New Timer() With {.Interval = 200}
                             AddHandler closer.Tick, Sub(s, e)
                                                         For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(o) o IsNot form).ToList()
                                                             caption = f.Text
                                                             f.Close()
                                                         Next
                                                     End Sub
                             closer.Start()
                             Assert.Equal(before, Solve(form, 1, 1, False, rows))
                         End Using
                         Assert.Equal("Controlla i dati", caption)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub EsempioReloadsTheExample()
        WithForm(Sub(form)
                     Solve(form, 1, 1, True, {1, 1, ">=", 2})
                     Part(Of Button)(form, "exampleButton").PerformClick()
                     Assert.Equal(30D, Part(Of NumericUpDown)(form, "aBox").Value)
                     Assert.Contains("VALORE OTTIMO: Z = 140", Part(Of TextBox)(form, "output").Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub PulisciEmptiesGridOutputAndPlot()
        WithForm(Sub(form)
                     Part(Of Button)(form, "clearButton").PerformClick()
                     Assert.True(Part(Of DataGridView)(form, "constraints").Rows.Cast(Of DataGridViewRow)().All(Function(r) r.IsNewRow))
                     Assert.Equal("", Part(Of TextBox)(form, "output").Text)
                     Assert.Equal(0, GreenPixels(form))
                 End Sub)
    End Sub
End Class
