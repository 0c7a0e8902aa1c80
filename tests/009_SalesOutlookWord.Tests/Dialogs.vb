Imports System.Reflection
Imports System.Windows.Forms

' Answering the dialogs an add-in's job opens while the test waits in it (also linked into the
' Excel add-in's tests).
Public Module Dialogs

    ' Answers the add-in's own modal dialogs (not message boxes), in order: each step gets the
    ' next dialog shown.
    Public Sub Answer(ParamArray steps As Action(Of Form)())
        Dim queue As New Queue(Of Action(Of Form))(steps)
        Dim seen As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso Not seen.Contains(x) AndAlso x.GetType().Assembly IsNot GetType(Form).Assembly)
                                   If f Is Nothing Then Return
                                   seen.Add(f)
                                   Dim [step] = queue.Dequeue()
                                   If queue.Count = 0 Then timer.Stop()
                                   f.BeginInvoke(Sub() [step](f))
                               End Sub
        timer.Start()
    End Sub

    ' Presses a message box's button when it shows (under Mono each button is a window named by
    ' its text); the test ends the run of xdotool if it is still waiting.
    Public Function Press(button As String) As Process
        Return Process.Start("bash", "-c ""xdotool mousemove --window $(xdotool search --sync --name '^&?" & button & "$' | head -1) 5 5 click 1""")
    End Function

    ' the search dialog: search for the text (in the list given) and click the first row's cell
    ' (the grid event given: OnCellDoubleClick, which a double-click raises, or OnCellContentClick)
    Public Function Pick(text As String, Optional list As String = Nothing, Optional gridEvent As String = "OnCellDoubleClick") As Action(Of Form)
        Return Sub(f)
                   If list IsNot Nothing Then CType(f.Controls.Find("SearchDropDown", True)(0), ComboBox).Text = list
                   f.Controls.Find("SearchString", True)(0).Text = text
                   CType(f.Controls.Find("SearchButton", True)(0), Button).PerformClick()
                   Dim grid = CType(f.Controls.Find("lstItem", True)(0), DataGridView)
                   If grid.Rows.Count = 0 OrElse grid.Rows(0).Cells(6).Value Is Nothing Then f.Close() : Return
                   GetType(DataGridView).GetMethod(gridEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(0, 0)})
               End Sub
    End Function
End Module
