' Shows the report at the given path in a new viewer form, which is stored in MyViewer.
Partial Module Module1
    Const HKEY_CURRENT_USER = -2147483647
    Const SCA_PR_SENDER_ADDRTYPE = &HC1E001E
    Const SCA_PR_SENDER_EMAIL_ADDRESS = &HC1F001E
    Public MyViewer As frmDispRpt11

    Public Sub RunReports(ByVal FileName As String)

        On Error Resume Next
        ' Each call makes a fresh form and replaces MyViewer, but earlier viewers remain open.
        MyViewer = New frmDispRpt11

        MyViewer.CrystalReportViewer1.ReportSource = FileName
        MyViewer.Show()
    End Sub


End Module
