Imports Microsoft.Office.Interop
Partial Public Class frmDispRpt11
    Public Shared DocType As String
    Private mPosted As Boolean

    Public Sub New()
        MyViewer = Me
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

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
        Dim mdbpath, mRptType, strFName, ProperName As String
        Dim oName As Object
        Dim myitemoookoo As Outlook.PostItem
        Dim myolookoo, ForePay, reportname As Object
        Dim thisfoldera As Outlook.Folder
        Dim FilePath As String
        Dim Attachments As Outlook.Attachments
        Dim myolitem As Outlook.Items
        Dim oCon As New Connect
        On Error Resume Next
        Err.Clear()

        FilePath = Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"

        If mPostToFolder.Text <> "mPostToFolder" Then
            gPostPDFToFolder = oCon.ReturnFolderFromPath(mPostToFolder.Text)
        Else
            gPostPDFToFolder = oCon.ReturnFolderFromPath("Account Profiles\Notes")
        End If

        thisfoldera = gPostPDFToFolder

        If mAccountID.Text <> "mAccountID" Then

            If Err.Number = 0 Then
                Me.Hide()
                mydocform = New frmDocType()
                mydocform.ShowDialog()
                MsgBox(DocType)

                DocType = mydocform.ComboBox1.Text
                MsgBox(DocType)
                If DocType <> "" Then
                    reportname = CrystalReportViewer1.ReportSource
                    MsgBox(reportname.ToString)
                    With reportname
                        mRptType = mReportName.Text
                        If reportname.ReportTitle <> "" Then
                            mRptType = reportname.ReportTitle
                        Else
                            mRptType = "PDF Report"
                        End If
                        strFName = ""

                        If UCase(DocType) = "WORD" Then
                            strFName = ".Doc"
                        End If
                        If DocType = "PDF" Then
                            strFName = ".Pdf"
                        End If


                        .ExportOptions.DiskFileName = FilePath & "\" & mRptType & strFName
                        .ExportOptions.DestinationType = 1
                        If UCase(DocType) = "WORD" Then
                            .ExportOptions.FormatType = 39
                        End If
                        If DocType = "PDF" Then
                            .ExportOptions.FormatType = 31
                        End If
                        .Export(False)
                    End With

                    myolitem = thisfoldera.Items
                    ProperName = mRptType & " - " & DocType & " - " & Now

                    myitemoookoo = myolitem.Add(mMessageClass.Text)
                    myitemoookoo.UserProperties.Item("AccountID").Value = mAccountID.Text
                    myitemoookoo.UserProperties.Item("ContactID").Value = mContactID.Text
                    myitemoookoo.UserProperties.Item("OppID").Value = mOppID.Text
                    myitemoookoo.UserProperties.Item("Type").Value = mRptType
                    myitemoookoo.UserProperties.Item("Activity Date").Value = Now
                    Attachments = myitemoookoo.Attachments
                    Attachments.Add(mRptType, Outlook.OlAttachmentType.olByValue, 1, FilePath & "\" & mRptType & strFName)


                    ForePay = thisfoldera.Parent.Items.Find("[AccountID] = '" & mAccountID.Text & "'")
                    If Not ForePay Is Nothing Then


                        oName = golapp.GetMessagefromid(ForePay.EntryID, thisfoldera.StoreID)
                        If Not (oName Is Nothing) Then
                            myitemoookoo.UserProperties.Item("Account Manager").Value = oName.userproperties("Account Manager").Value
                            myitemoookoo.UserProperties.Item("Account Name").Value = oName.userproperties("Account Name").Value
                            myitemoookoo.UserProperties.Item("Team").Value = oName.userproperties("Team").Value
                            myitemoookoo.UserProperties.Item("Alignment").Value = oName.userproperties("Alignment").Value
                            myitemoookoo.UserProperties.Item("Account Manager").Value = oName.userproperties("Account Manager").Value
                        End If
                    End If


                    myitemoookoo.Save()
                    Me.Hide()
                    mPosted = True
                    Me.Close()

                    myitemoookoo = Nothing
                    Attachments = Nothing
                    myolitem = Nothing
                    oName = Nothing
                    myolookoo = Nothing
                    reportname = Nothing
                    ForePay = Nothing
                End If
            End If
        End If
    End Sub
End Class
