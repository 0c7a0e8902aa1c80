' Exports the Crystal report shown in MyViewer to a PDF or RTF file and attaches that file to a
' new Outlook post item in a chosen folder. Button1 runs PostReport and then closes the form,
' while Button2 just clears DocType and closes. PostReport reads the target folder, message class,
' IDs and report file name from MyViewer's controls, and it sets the globals gPostPDFToFolder and
' DocType. It copies account fields from a matching item in the folder's parent, saves the post,
' and deletes the exported file.
Imports Outlook = Microsoft.Office.Interop.Outlook


Public Class frmDocType

    Sub New()
        ' Stores this instance in mydocform before the designer controls exist, so anything using
        ' that reference at this point sees a form without its controls.
        mydocform = Me
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ComboBox1.Text = "PDF"
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' VB names ignore case, so this clears the same DocType that PostReport sets from the
        ' combo box.
        docType = ""
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub FrmDocType_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.Text = "PDF"
    End Sub

    Private Sub frmDocType_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        ComboBox1.Text = ""

        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        PostReport()
        Me.Hide()
        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the export file name from the report's .rpt path, exports to disk, then creates and
    ''' fills the post item. It stops early only when the export or the attaching fails.
    ''' </summary>
    Private Sub PostReport()
        Dim ocConnect As New Connect
        Dim oFolder As Outlook.Folder
        Dim postITem As Outlook.PostItem
        Dim sPDFDocName As String
        Dim MySubject As String
        Dim objAcctItem As Object
        Dim objAttachment As Outlook.Attachment
        Dim objPDFAttachment As Outlook.Attachments
        Dim objFolderItems As Outlook.Items
        Dim objReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strActReportName As String
        Dim objOptions As CrystalDecisions.Shared.ExportOptions
        Dim strPerfFolder As String

        ' Every failing statement is skipped. Only the export and the attach are checked through
        ' Err.Number, so a failed folder lookup or a missing user property lets later lines run
        ' with Nothing or unset values.
        On Error Resume Next

        Err.Clear()
        strPerfFolder = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        ' If the control's text still equals its own name, it is treated as unset and the post
        ' goes to the Account Profiles\Notes folder.
        If MyViewer.mPostToFolder.Text <> "mPostToFolder" Then
            gPostPDFToFolder = ocConnect.ReturnFolderFromPath(MyViewer.mPostToFolder.Text)
        Else
            gPostPDFToFolder = ocConnect.ReturnFolderFromPath("Account Profiles\" & "Notes")
        End If


        oFolder = gPostPDFToFolder
        DocType = ComboBox1.Text

        If DocType <> "" Then

            objReport = MyViewer.CrystalReportViewer1.ReportSource

            With objReport

                Dim DiskOpts As New CrystalDecisions.Shared.DiskFileDestinationOptions
                objOptions = objReport.ExportOptions

                strActReportName = .SummaryInfo.ReportSubject
                ' An empty report subject falls back to "Saved Report", which then heads the post
                ' subject.
                If .SummaryInfo.ReportSubject <> "" Then
                    strActReportName = .SummaryInfo.ReportSubject
                Else : strActReportName = "Saved Report"
                End If
                Dim strDocExt As String = ""
                If DocType = "Word" Then
                    strDocExt = ".rtf"
                End If
                If DocType = "PDF" Then
                    strDocExt = ".Pdf"

                End If
                ' Text comparison also matches ".RPT". For example, "C:\Reports\Sales.rpt" with
                ' PDF gives "C:\Reports\Sales.Pdf". For any other choice the extension is empty
                ' and ".rpt" is just removed.
                sPDFDocName = Replace(MyViewer.mReportName.Text, ".rpt", strDocExt, Compare:=CompareMethod.Text)

                With objOptions
                    .ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                    If DocType = "Word" Then
                        Dim objRTFOpts As New CrystalDecisions.Shared.EditableRTFExportFormatOptions
                        .ExportFormatType = CrystalDecisions.Shared.ExportFormatType.EditableRTF
                        .FormatOptions = objRTFOpts
                    End If

                    If DocType = "PDF" Then
                        Dim objPDFoPts As New CrystalDecisions.Shared.PdfRtfWordFormatOptions
                        .ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                        .FormatOptions = objPDFoPts
                    End If
                    .DestinationOptions = DiskOpts
                End With

                DiskOpts.DiskFileName = sPDFDocName
                ' Clearing here means the check below only sees errors from Export or from reading
                ' oFolder.Items.
                Err.Clear()
                .Export()
                objFolderItems = oFolder.Items
                If Err.Number <> 0 Then
                    MsgBox("The report could not be saved: " & Err.Description)
                    Exit Sub
                End If

                ' For example, this gives "Quarterly Sales - PDF - " followed by the current date
                ' and time.
                MySubject = strActReportName & " - " & DocType & " - " & Now

                ' Adding with MyViewer's message class creates the item from that form. The user
                ' properties set below must be defined there, or the assignments fail silently.
                postITem = objFolderItems.Add(MyViewer.mMessageClass.Text)
                postITem.UserProperties("AccountID").Value = MyViewer.mAccountID.Text
                postITem.UserProperties("ContactID").Value = MyViewer.mContactID.Text
                postITem.UserProperties("OppID").Value = MyViewer.mOppID.Text
                postITem.UserProperties("Type").Value = DocType & " Report"
                postITem.UserProperties("Activity Date").Value = Now
                postITem.Subject = MySubject

                objPDFAttachment = postITem.Attachments

                ' olByValue copies the file into the item, so the file can be deleted
                ' once the post is saved.
                Err.Clear()
                objAttachment = objPDFAttachment.Add(sPDFDocName, Outlook.OlAttachmentType.olByValue, 1, MySubject)
                If Err.Number <> 0 Then
                    MsgBox("The report could not be attached: " & Err.Description)
                    ' The exported file is removed on failure, so no file is left behind when no
                    ' post is made.
                    Kill(sPDFDocName)
                    Exit Sub
                End If

                ' Replaces the subject set earlier with the attachment's file name plus the
                ' current time.
                postITem.Subject = objAttachment.FileName & " " & Now

                ' Looks in the parent folder for the first item whose AccountID matches. If none
                ' matches it returns Nothing, and the account fields below are skipped.
                objAcctItem = oFolder.Parent.Items.Find("[AccountID] = '" & MyViewer.mAccountID.Text & "'")


                If Not objAcctItem Is Nothing Then
                    postITem.UserProperties("Account Manager").Value = objAcctItem.userproperties("Account Manager").Value
                    postITem.UserProperties("Account Name").Value = objAcctItem.userproperties("Account Name").Value
                    postITem.UserProperties("Team").Value = objAcctItem.userproperties("Team").Value
                    postITem.UserProperties("Alignment").Value = objAcctItem.userproperties("Alignment").Value
                    postITem.UserProperties("Account Manager").Value = objAcctItem.userproperties("Account Manager").Value
                End If

                ' olDiscard drops changes to the account item, so reading its properties never
                ' writes back to it.
                objAcctItem.Close(Outlook.OlInspectorClose.olDiscard)

                postITem.Save()
                Me.Hide()
                Me.Close()
                ' Releasing the COM references before GC.Collect lets Outlook free the items,
                ' which are then set to Nothing so they are not used again.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objAcctItem)
                System.Runtime.InteropServices.Marshal.ReleaseComObject(postITem)
                postITem = Nothing : objAcctItem = Nothing
                System.GC.Collect()
                objAttachment = Nothing : objPDFAttachment = Nothing : objFolderItems = Nothing
                objReport = Nothing
                ' Runs only after Save, because the attachment must be copied into the item before
                ' the file goes.
                Kill(sPDFDocName)

            End With
        End If

    End Sub

End Class
