' Drives periodic syncs from a Windows Forms timer and opens the settings dialog. Ticking RunTimer
' checks the TimerTime text and starts Timer1. Each tick then calls runme with the RunDays text
' and a document type chosen by SyncSalesOrder.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub addcustomer()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If SyncSalesOrder = True Then
            runme(RunDays.Text, "Sales Order")
        Else
            runme(RunDays.Text, "Invoice")
        End If
    End Sub

    Private Sub RunTimer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunTimer.CheckedChanged
        If RunTimer.Checked Then
            ' Interval is in milliseconds, so "60000" runs every minute. Text that is not a
            ' number, or that rounds outside the range Interval accepts, unticks the box.
            Dim ms As Double
            ' The 0.5 floor matters because CInt rounds half to even: "0.5" would become 0, which
            ' Interval rejects, while "0.6" becomes 1 ms.
            If Not Double.TryParse(TimerTime.Text, ms) OrElse Not (ms > 0.5 AndAlso ms <= Integer.MaxValue) Then
                ' Unticking the box raises this handler again, and its Else branch disables the
                ' timer.
                RunTimer.Checked = False
                Return
            End If
            Timer1.Interval = CInt(ms)
            Timer1.Enabled = True
        Else
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub Label10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' ShowDialog blocks until Settings closes, and Using disposes the dialog afterwards.
        Using C As New Settings
            Call C.ShowDialog()
        End Using

    End Sub
End Class
