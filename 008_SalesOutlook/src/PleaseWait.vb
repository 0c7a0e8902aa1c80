' The progress window that Sync Now shows (Main.SyncNowAndCredentials.vb SynNow_Click): its caption names the step
' that runs.
Public Class PleaseWait
    Inherits Form

    Public Sub New()
        Size = New Size(420, 80)
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
    End Sub
End Class
