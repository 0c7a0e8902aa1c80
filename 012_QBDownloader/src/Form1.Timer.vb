Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub addcustomer()


    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        runme(30)
    End Sub

    Private Sub RunTimer_CheckedChanged(sender As Object, e As EventArgs) Handles RunTimer.CheckedChanged

        If (RunTimer.Checked = True) Then
            ' Decimal text is accepted and rounded by CInt; text that is not a number, or that
            ' rounds outside the range Interval accepts, unticks the box.
            Dim ms As Double
            If Not Double.TryParse(TimerTime.Text, ms) OrElse Not (ms > 0.5 AndAlso ms <= Integer.MaxValue) Then
                RunTimer.Checked = False
                Return
            End If
            Timer1.Interval = CInt(ms)
            Timer1.Enabled = True
        Else
            Timer1.Enabled = False
        End If

    End Sub
End Class
