Partial Module Module1
    Const HKEY_CURRENT_USER = -2147483647
    Public MyViewer As frmDispRpt11

    Public Sub RunReports(ByVal FileName As String)

        ' Errors are skipped, so the window still opens if loading fails.
        On Error Resume Next
        MyViewer = New frmDispRpt11

        MyViewer.CrystalReportViewer1.ReportSource = FileName
        MyViewer.Show()
    End Sub


End Module
