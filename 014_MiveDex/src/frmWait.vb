Imports System.ComponentModel
Imports System.Runtime.Remoting.Contexts
Imports Microsoft.Office.Tools.Ribbon
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports MetroFramework
Imports MetroFramework.Forms
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.VisualBasic.Devices
Imports Redemption

''' <summary>
''' Runs on a background worker to open the mail store through a Redemption session and raise a date
''' property on stored items. It reads a folder ID and a store ID from the current user's registry,
''' logs on, and walks the folder those IDs name, five of its named subfolders, a sibling "System
''' Folder" and the parent folder itself. In each, any item whose date is earlier than 1 January
''' 3500 is set to that date and saved. Items in "Reports" also keep their earlier date in a
''' "CreatedDate" user property. The session is logged off only after every folder has been visited.
''' </summary>
Public Class frmWait

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Public Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' With this handler, any failing call is skipped and execution goes on with the next
        ' statement, so a missing registry value, folder or field does not stop the remaining
        ' folders from being processed.
        On Error Resume Next
        'Setup folder to pull the user properties from
        Dim SalesOutlookRegistry As RegistryKey
        Dim rdoItem As Object
        Dim rdoSession As Redemption.RDOSession
        Dim strAccountProfileFolderID As String
        Dim strStoreID As String
        Dim rdoFolder As Redemption.RDOFolder
        Dim rdoSubFolder As Redemption.RDOFolder
        Dim rdoItems As Redemption.RDOItems
        ' CreateSubKey opens the key, or creates it if it is absent, so the two GetValue reads
        ' below run against a key either way.
        SalesOutlookRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        strAccountProfileFolderID = Convert.ToString(SalesOutlookRegistry.GetValue("AccountProfileFolderID"))
        strStoreID = Convert.ToString(SalesOutlookRegistry.GetValue("SalesOutlookStoreID"))
        ' The key is closed as soon as both IDs are read, because nothing later in the method
        ' touches the registry.
        SalesOutlookRegistry.Close()
        rdoSession = CreateObject("SalesOutlookOMG.RDOSession")


        rdoSession.Logon()
        ' Both IDs are needed to locate the folder. Every folder visited below is reached from
        ' this one, either as a named child or through its Parent.
        rdoFolder = rdoSession.GetFolderFromID(strAccountProfileFolderID, strStoreID)
        rdoItems = rdoFolder.Items
        For Each rdoItem In rdoItems
            ' The test moves forward only items with an earlier date. Items already dated 1
            ' January 3500 or later are left unsaved, so a second run changes nothing they hold.
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next
        rdoSubFolder = rdoFolder.Folders("Account Contacts")
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next
        rdoSubFolder = rdoFolder.Folders("Reports")
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                ' This folder differs from the others: before the date is overwritten, a
                ' date-typed "CreatedDate" user property is added to the item.
                rdoItem.userproperties.add("CreatedDate", rdoUserPropertyType.olDateTime)
                ' The old date is copied in first. For example, an item dated 5 March 2020 ends
                ' with CreatedDate = 5 March 2020 and the field = 1 January 3500.
                rdoItem.userproperties("CreatedDate").value = rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040")
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next


        rdoSubFolder = rdoFolder.Folders("Products")
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next
        rdoSubFolder = rdoFolder.Folders("Drop Downs")
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next
        ' Unlike the other subfolders, "System Folder" is looked up under the parent folder, as a
        ' sibling of the account profile folder.
        rdoSubFolder = rdoFolder.Parent.Folders("System Folder")
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next


        ' The parent folder's own items are processed as well, not just the items in its
        ' subfolders.
        rdoSubFolder = rdoFolder.Parent
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next
        rdoSubFolder = rdoFolder.Folders("Sticky Notes")
        rdoItems = rdoSubFolder.Items
        For Each rdoItem In rdoItems
            If rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") < #1/1/3500# Then
                rdoItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/3500#
                rdoItem.Save()
            End If
        Next
        rdoItems = Nothing
        ' The session is logged off only after all folders have been processed. Every loop needs
        ' the logged-on session.
        rdoSession.Logoff()
        rdoSession = Nothing
    End Sub

End Class
