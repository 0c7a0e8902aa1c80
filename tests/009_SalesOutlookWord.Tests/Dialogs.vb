Imports System.Reflection
Imports System.Windows.Forms

' Answering the dialogs an add-in's job opens while the test waits in it (also linked into the
' Excel add-in's tests, and for its presses into the tests of programs 005, 010, 011 and 012).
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

    ' Presses a message box's button when it is on screen (under Mono each button is a window named
    ' by its text), again until it is gone. A button that is not on screen within 45 s ends the
    ' xdotool run with exit code 1: then the message boxes open in this process are closed, so
    ' that the job goes on and the test fails (the tests' Dispose checks each press).
    Public Function Press(button As String) As Process
        Dim xdo = Process.Start("bash", "-c """ & PressScript(button) & """")
        Dim watch As New Timer With {.Interval = 500}
        AddHandler watch.Tick, Sub()
                                   If Not xdo.HasExited Then Return
                                   watch.Stop()
                                   If xdo.ExitCode <> 1 Then Return
                                   For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.GetType().Assembly Is GetType(Form).Assembly).ToList()
                                       box.Close()
                                   Next
                               End Sub
        watch.Start()
        Return xdo
    End Function

    ' the bash lines of a press (exit code 0: pressed, 1: not on screen or not taking the click; a
    ' search that a window closing meets ends with an X error, and is made again)
    Public Function PressScript(button As String) As String
        Dim name = "^&?" & button & "$"
        Return "w=" & FindScript(name, 45) & "; [ $w ] || exit 1; for i in $(seq 60); do l=$(xdotool search --onlyvisible --name '" & name & "' 2>&1); " &
               "case $l in *Error*) ;; *) grep -qx $w <<< $l || exit 0; xdotool mousemove --window $w 5 5 click 1;; esac; sleep 0.5; done; exit 1"
    End Function

    ' the bash that waits up to the seconds given for a visible window of this name (a regular
    ' expression) and gives its id; it searches again where xdotool's --sync would end with the
    ' X error of a window that closed during the search
    Public Function FindScript(name As String, seconds As Integer) As String
        Return "$(for i in $(seq " & seconds * 2 & "); do xdotool search --onlyvisible --name '" & name & "' 2>/dev/null | head -1 | grep . && break; sleep 0.5; done)"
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
