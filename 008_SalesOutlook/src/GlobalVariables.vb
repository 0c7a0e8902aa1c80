' The values Connect and the forms it opens share (set by Connect.MessageID/ShowList and the
' report forms, read by frmDocument, frmSpreadsheet, frmDispRpt11 and frmDocType).
Module GlobalVariables
    Public goMessageID As String = ""
    Public gTargetFolderPath As String = ""
    Public golapp As Object = New Microsoft.Office.Interop.Outlook.Application
    Public MyViewer As frmDispRpt11
    Public mydocform As frmDocType
    Public gPostPDFToFolder As Object
    Public DocType As String = ""
End Module
