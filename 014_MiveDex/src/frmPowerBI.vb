' Lists the report items in the Reports subfolder of an Outlook folder whose IDs are stored in the
' current user's registry, keeping only those whose subjects end in .rdl. It then saves the chosen
' item's first attachment under the user's AppData SalesOutlook folder and opens it with its
' associated program. Loading fills three list boxes that stay parallel by index. The selected
' subject is both the key used to find the Outlook item and the output file name.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System
Imports Microsoft.Win32
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Excel.XlDataType
Imports System.Data.DataSet
Imports System.Linq
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Data

Public Class frmPowerBI
    Private objApp As Microsoft.Office.Interop.Excel.Application
    Public oFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public startFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public objMessCol As Microsoft.Office.Interop.Outlook.Items
    Public objMess As Microsoft.Office.Interop.Outlook.Items
    ''' <summary>
    ''' Set from the registry during Load and reused by LoadDocument_Click to reopen the same
    ''' folder.
    ''' </summary>
    Public fid As String
    Public sid As String
    Public gFolderPath As String
    Public oOutlook As Microsoft.Office.Interop.Outlook.Application = Globals.SalesOutlook_AddIn.Application
    Public oVersion As String
    Dim gAppPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
    ''' <summary>
    ''' Must be set before the form loads, because Load copies its Subject into Text2.
    ''' </summary>
    Public gAttachItemDocument As Object

    Private Sub frmDocument_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If the registry IDs are missing or no Reports folder exists, oProfile stays Nothing and
        ' the critical message is shown instead.
        On Error Resume Next
        Dim ts As String
        Dim filename As String

        Dim objSOkey As RegistryKey
        objSOkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Text2.Text = gAttachItemDocument.Subject
        fid = Convert.ToString(objSOkey.GetValue("AccountProfileFolderID"))
        sid = Convert.ToString(objSOkey.GetValue("SalesOutlookStoreID"))
        gFolderPath = Convert.ToString(objSOkey.GetValue("AccountProfileFolderName"))
        objSOkey.Close()
        Dim oFolder As Object = oOutlook.Session.GetFolderFromID(fid, sid)

        Dim oProfile As Object = oFolder.folders("Reports")
        Dim oMailItems As Object

        If Not oProfile Is Nothing Then
            Dim filter As String = "@SQL=(""urn:schemas:httpmail:subject"" Like '%.rdl')"

            ' The DASL filter keeps only subjects ending in .rdl, and sorting by subject sets the
            ' list order.
            oMailItems = oProfile.Items.Restrict(filter)
            oMailItems.Sort("[Subject]")


            For Each objmess As Object In oMailItems
                Dim oAccessor As PropertyAccessor = objmess.PropertyAccessor
                ts = ""
                filename = ""
                ts = objmess.Subject
                ' The description comes from the Comments named property, then DocParts, then
                ' fixed text. Appending "" turns Nothing into an empty string so the comparisons
                ' work.
                filename = oAccessor.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Comments/0x0000001F") & ""

                If filename = "" Then
                    filename = oAccessor.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/DocParts/0x0000101F") & ""
                    If filename = "" Then
                        filename = "No Description Available"
                    End If
                End If
                ' All three lists are appended in the same pass, so index i in each list refers to
                ' the same item.
                List1.Items.Add(ts & "")
                List2.Items.Add(filename & "")


                List3.Items.Add(objmess.EntryID)
                objmess.close(OlInspectorClose.olDiscard)

                ' Each item's COM reference is released inside the loop rather than left for
                ' garbage collection.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objmess)
                objmess = Nothing
                oAccessor = Nothing

            Next
        Else
            MsgBox("SalesOutlook folder not available or not currently set!", MsgBoxStyle.Critical, "SalesOutlook")
        End If
        If List1.Items.Count > 0 Then
            ' Selecting the first entry gives LoadDocument_Click a SelectedItem.
            List1.SelectedIndex = 0
        Else

        End If
    End Sub
    Private Sub LoadDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDocument.Click
        On Error Resume Next
        Me.Hide()
        Dim oFolder As Object = oOutlook.Session.GetFolderFromID(fid, sid)
        Dim attach, attachment As Object
        Dim Filepath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
        Dim Filename As String = List1.SelectedItem
        Dim targetPath As String = System.IO.Path.GetFullPath(Filepath & Filename)
        Dim inReportFolder As Boolean = False
        ' For example, a subject of Sales.rdl resolves inside the folder and passes. A subject of
        ' ..\x.rdl resolves outside it, so nothing is deleted, saved or opened.
        inReportFolder = targetPath.StartsWith(System.IO.Path.GetFullPath(Filepath), StringComparison.OrdinalIgnoreCase)
        If inReportFolder Then
            Kill(targetPath)
            ' Kill raises an error when no earlier copy exists. Clearing it means the check below
            ' reflects only the find and save steps.
            Err.Clear()
            ' Single quotes are doubled for the filter string, so O'Neil.rdl becomes
            ' 'O''Neil.rdl'.
            Dim myOlitem = oFolder.folders("Reports").items.find("[Subject]='" + Filename.Replace("'", "''") + "'")
            Dim oAttachments As Outlook.Attachments = myOlitem.Attachments
            ' Only the first attachment is saved.
            oAttachments.Item(1).SaveAsFile(targetPath)
            If Err.Number <> 0 Then
                MsgBox("The report could not be saved.", MsgBoxStyle.Critical, "SalesOutlook")
            End If
            System.Diagnostics.Process.Start(targetPath)
        End If
        attachment = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(attachment)
        oFolder = Nothing
        attach = Nothing
        gAttachItemDocument = Nothing
        Dim pb As System.Diagnostics.Process = Nothing

        ' The form is closed and disposed whatever the outcome.
        Me.Close()
        Me.Dispose()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub MapButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapButton.Click
        Dim ofrm As New SalesOutlookFolderSettings
        Mapping.map(False)
    End Sub
End Class
