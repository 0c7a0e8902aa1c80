' Lists report documents and opens them in a viewer window. The constructor reads folder and store
' IDs from the current user's registry and looks up that folder. It then collects the items in the
' folder's parent whose subject ends in .RPT, sorted by subject. Each grid row holds the subject,
' two document properties and the entry ID in columns 0 to 3. Running a row finds the item by that
' ID, saves its first attachment under gAppPath, shows it in a new viewer, then releases the item
' and deletes the saved file.
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Public Class frmReports
    ''' <summary>
    ''' Saved report attachments are written here, and the trailing backslash lets the attachment
    ''' file name be appended directly.
    ''' </summary>
    Public gAppPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
    Public olapp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
    ''' <summary>
    ''' Only the most recently opened viewer is kept, since each RunReports call replaces it.
    ''' </summary>
    Public MyViewer As frmDispRpt11

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ' If error, continue
        On Error Resume Next
        Dim wPos As Integer = 0
        Dim mySalesOutlookKey As RegistryKey
        Dim sFolderID, sStoreID As String
        ' CreateSubKey creates the key if it is absent, so missing values come back as Nothing and
        ' Convert.ToString turns them into empty strings.
        mySalesOutlookKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        sFolderID = Convert.ToString(mySalesOutlookKey.GetValue("AccountProfileFolderID"))
        sStoreID = Convert.ToString(mySalesOutlookKey.GetValue("SalesOutlookStoreID"))
        Dim oFolder As Outlook.Folder = olapp.GetNamespace("MAPI").GetFolderFromID(sFolderID, sStoreID)
        Dim sSysFolderID As String = Convert.ToString(mySalesOutlookKey.GetValue("SystemFolderID"))
        mySalesOutlookKey.Close()
        ' Reports are searched in the parent of the account profile folder, not in that folder
        ' itself.
        Dim nFolder As Outlook.Folder = oFolder.Parent
        Dim sFilter As String = "@SQL=""urn:schemas:httpmail:subject"" LIKE '%.RPT'"
        Dim olItems As Outlook.Items = nFolder.Items.Restrict(sFilter)

        ' Sorting before the loop makes the grid rows appear in subject order.
        olItems.Sort("[Subject]")
        ' Build new report id list
        Dim Item As Outlook.DocumentItem
        Dim count As Integer = 0
        ' After Clear each Rows.Add appends at the end, so count always equals the index of the
        ' row just added.
        lstItem.Rows.Clear()
        For Each Item In olItems
            ' Modify each item
            lstItem.Rows.Add()
            lstItem.Rows(count).Cells(0).Value = Item.Subject.ToString
            ' Under On Error Resume Next a missing property makes this line fail and be skipped,
            ' which leaves the cell empty without stopping the loop.
            lstItem.Rows(count).Cells(1).Value = Item.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Comments").ToString
            lstItem.Rows(count).Cells(2).Value = Item.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Title").ToString
            lstItem.Rows(count).Cells(3).Value = Item.EntryID.ToString
            count += 1

        Next Item

    End Sub

    Private Sub lstItem_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellContentClick
        Try
            ' The Try swallows failures such as a header click, where RowIndex is -1, or an empty
            ' cell.
            Me.Label1.Text = lstItem.Rows(e.RowIndex).Cells(1).Value.ToString
            Me.Label1.Refresh()
        Catch
        End Try
    End Sub

    Private Sub lstItem_CellContentDoubleClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        'If error, continue
        On Error Resume Next
        If e.RowIndex >= 0 Then
            Dim gReportName As String
            ' Column 3 holds the entry ID, which ties the grid row back to its Outlook item.
            Dim myItem As Outlook.DocumentItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(lstItem.Rows(e.RowIndex).Cells(3).Value.ToString)

            Dim olAttachments As Outlook.Attachments = myItem.Attachments
            ' Attachments is 1-based, and only the first attachment is used.
            gReportName = gAppPath & olAttachments.Item(1).FileName.ToString
            olAttachments.Item(1).SaveAsFile(gReportName)
            RunReports(gReportName)
            myItem.Close(Outlook.OlInspectorClose.olDiscard)
            olAttachments = Nothing
            System.Runtime.InteropServices.Marshal.ReleaseComObject(myItem)
            myItem = Nothing
            Kill(gReportName)
        End If
    End Sub

    Sub RunReports(ByVal FileName As String)
        'If error, continue
        On Error Resume Next
        MyViewer = New frmDispRpt11
        MyViewer.CrystalReportViewer1.ReportSource = FileName
        MyViewer.Show()
    End Sub

    Private Sub RUNREPORT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RUNREPORT.Click
        'If error, continue
        On Error Resume Next
        Dim Myrow As Object
        Dim myresponse As Integer
        Dim gReportName As String
        ' Confirmation is asked only above two rows, so three selected rows prompt and two run at
        ' once.
        If Me.lstItem.SelectedRows.Count > 2 Then
            myresponse = MsgBox("Do you want to run all " & Me.lstItem.SelectedRows.Count & " reports?", MsgBoxStyle.YesNo, "SalesOutlook")
            If myresponse <> MsgBoxResult.Yes Then
                Exit Sub
            End If
        End If

        For Each Myrow In Me.lstItem.SelectedRows
            ' Clearing here makes Err.Number on the next check reflect only this row's save.
            Err.Clear()
            Dim myItem As Outlook.DocumentItem = olapp.Session.GetItemFromID(lstItem.Rows(Myrow.index).Cells(3).Value.ToString)
            Dim olAttachments As Outlook.Attachments = myItem.Attachments
            gReportName = gAppPath & olAttachments.Item(1).FileName.ToString

            olAttachments.Item(1).SaveAsFile(gReportName)
            ' A failed save neither opens a viewer nor deletes a file.
            Dim bSaved As Boolean = (Err.Number = 0)
            If bSaved Then RunReports(gReportName)
            myItem.Close(Outlook.OlInspectorClose.olDiscard)
            olAttachments = Nothing
            System.Runtime.InteropServices.Marshal.ReleaseComObject(myItem)
            myItem = Nothing
            If bSaved Then Kill(gReportName)
        Next
    End Sub

    Private Sub MapButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapButton.Click
        Dim mFolder As New SalesOutlookFolderSettings
        Mapping.map(False)

    End Sub

End Class
