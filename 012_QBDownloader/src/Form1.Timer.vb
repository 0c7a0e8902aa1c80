Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub addcustomer()


    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        runme(30)
    End Sub

    Private Sub RunTimer_CheckedChanged(sender As Object, e As EventArgs) Handles RunTimer.CheckedChanged

        If (RunTimer.Checked = True) Then
            ' CDbl accepts decimal text, which CInt rounds; non-numeric text throws, and Interval
            ' rejects zero or negative values.
            Timer1.Interval = CInt(CDbl(TimerTime.Text))
            Timer1.Enabled = True
        Else
            Timer1.Enabled = False
        End If

    End Sub
End Class
