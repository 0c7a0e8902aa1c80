''' <summary>
''' Plain wait window; Form1 sets Label1 to the report being loaded.
''' </summary>
Public Class frmWait

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub
End Class
