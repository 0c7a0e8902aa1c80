Imports Microsoft.Office.Interop
Partial Public Class frmDispRpt11
    ''' <summary>
    ''' Shared across instances; PostReport fills it from the frmDocType combo box and matches it to
    ''' "WORD" in any letter case but to "PDF" only in exact case.
    ''' </summary>
    Public Shared DocType As String
    ''' <summary>
    ''' Set to True just before PostReport closes the form, so the Closed handler knows a report was
    ''' posted and does not prompt again.
    ''' </summary>
    Private mPosted As Boolean

    Public Sub New()
        ' Hands this instance to MyViewer before the designer builds the controls.
        MyViewer = Me
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Unless a report was already posted, closing hides the viewer and shows the document type
    ''' dialog modally; errors here are silently skipped.
    ''' </summary>
    Private Sub frmDispRpt11_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        ' Prompt to attach a document to current outlook window. 
        On Error Resume Next
        If mPosted Then Exit Sub
        Me.Hide()
        mydocform = New frmDocType()

        mydocform.ShowDialog()

    End Sub
    Private Sub frmDispRpt11_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub PostReport()
        Dim mdbpath, mRptType, strDocExt, ProperName As String
        Dim oName As Object
        Dim reportPost As Outlook.PostItem
        Dim myolookoo, AcctItem, objReport As Object
        Dim targetFolder As Outlook.Folder
        Dim FilePath As String
        Dim Attachments As Outlook.Attachments
        Dim myolitem As Outlook.Items
        Dim oCon As New Connect
        ' Errors no longer stop the method, so failed Outlook or export calls fall through to the
        ' next line; Err.Number is checked only once, below.
        On Error Resume Next
        Err.Clear()

        FilePath = Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"

        ' A hidden text box still holding its own name counts as unset, so the post goes to
        ' "Account Profiles\Notes".
        If mPostToFolder.Text <> "mPostToFolder" Then
            gPostPDFToFolder = oCon.ReturnFolderFromPath(mPostToFolder.Text)
        Else
            gPostPDFToFolder = oCon.ReturnFolderFromPath("Account Profiles\Notes")
        End If

        targetFolder = gPostPDFToFolder

        ' Nothing is exported or posted without an account ID.
        If mAccountID.Text <> "mAccountID" Then

            ' A nonzero error here means the folder lookup failed, so the whole post is skipped.
            If Err.Number = 0 Then
                Me.Hide()
                mydocform = New frmDocType()
                mydocform.ShowDialog()
                MsgBox(DocType)

                ' Read after the modal dialog closes; an empty choice cancels the post.
                DocType = mydocform.ComboBox1.Text
                MsgBox(DocType)
                If DocType <> "" Then
                    objReport = CrystalReportViewer1.ReportSource
                    MsgBox(objReport.ToString)
                    With objReport
                        mRptType = mReportName.Text
                        ' A non-empty report title names both the file and the post; otherwise
                        ' "PDF Report" is used whatever the format.
                        If objReport.ReportTitle <> "" Then
                            mRptType = objReport.ReportTitle
                        Else
                            mRptType = "PDF Report"
                        End If
                        strDocExt = ""

                        ' For example, "Word" gives ".Doc" with format 39, and "PDF" gives ".Pdf"
                        ' with format 31; "pdf" in lower case gets neither extension nor format
                        ' type.
                        If UCase(DocType) = "WORD" Then
                            strDocExt = ".Doc"
                        End If
                        If DocType = "PDF" Then
                            strDocExt = ".Pdf"
                        End If


                        ' For example, title "Sales Summary" as PDF is written to
                        ' %APPDATA%\SalesOutlook\Sales Summary.Pdf, the same path attached below.
                        .ExportOptions.DiskFileName = FilePath & "\" & mRptType & strDocExt
                        .ExportOptions.DestinationType = 1
                        If UCase(DocType) = "WORD" Then
                            .ExportOptions.FormatType = 39
                        End If
                        If DocType = "PDF" Then
                            .ExportOptions.FormatType = 31
                        End If
                        .Export(False)
                    End With

                    myolitem = targetFolder.Items
                    ProperName = mRptType & " - " & DocType & " - " & Now

                    ' Created with the message class from mMessageClass; the UserProperties
                    ' lookups that follow rely on that class defining these fields.
                    reportPost = myolitem.Add(mMessageClass.Text)
                    reportPost.UserProperties.Item("AccountID").Value = mAccountID.Text
                    reportPost.UserProperties.Item("ContactID").Value = mContactID.Text
                    reportPost.UserProperties.Item("OppID").Value = mOppID.Text
                    reportPost.UserProperties.Item("Type").Value = mRptType
                    reportPost.UserProperties.Item("Activity Date").Value = Now
                    Attachments = reportPost.Attachments
                    Attachments.Add(mRptType, Outlook.OlAttachmentType.olByValue, 1, FilePath & "\" & mRptType & strDocExt)


                    ' Looks in the parent folder for the item whose AccountID matches, and copies
                    ' its account fields onto the post.
                    AcctItem = targetFolder.Parent.Items.Find("[AccountID] = '" & mAccountID.Text & "'")
                    If Not AcctItem Is Nothing Then


                        oName = golapp.GetMessagefromid(AcctItem.EntryID, targetFolder.StoreID)
                        If Not (oName Is Nothing) Then
                            reportPost.UserProperties.Item("Account Manager").Value = oName.userproperties("Account Manager").Value
                            reportPost.UserProperties.Item("Account Name").Value = oName.userproperties("Account Name").Value
                            reportPost.UserProperties.Item("Team").Value = oName.userproperties("Team").Value
                            reportPost.UserProperties.Item("Alignment").Value = oName.userproperties("Alignment").Value
                            reportPost.UserProperties.Item("Account Manager").Value = oName.userproperties("Account Manager").Value
                        End If
                    End If


                    ' The post is saved before closing, and mPosted is set before Close so the
                    ' Closed handler returns at once.
                    reportPost.Save()
                    Me.Hide()
                    mPosted = True
                    Me.Close()

                    reportPost = Nothing
                    Attachments = Nothing
                    myolitem = Nothing
                    oName = Nothing
                    myolookoo = Nothing
                    objReport = Nothing
                    AcctItem = Nothing
                End If
            End If
        End If
    End Sub
End Class
