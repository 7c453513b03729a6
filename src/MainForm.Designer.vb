Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly aBox As New NumericUpDown()
    Private ReadOnly bBox As New NumericUpDown()
    Private ReadOnly modeBox As New ComboBox()
    Private ReadOnly constraints As New DataGridView()
    Private ReadOnly output As New TextBox()
    Private ReadOnly plot As New Panel()
    Private ReadOnly exampleButton As New Button()
    Private ReadOnly solveButton As New Button()
    Private ReadOnly clearButton As New Button()
End Class
