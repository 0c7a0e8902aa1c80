' Copies account contacts from the JalviLin "Account Contacts" folder into a target contacts
' folder, and locates the "Account Profiles" folder that the copy reads from. FindFolder walks
' each store and hands subfolders to the recursive FindNextFolder, which stops the walk through
' the shared SetDatabase flag. FindNextFolder writes the chosen folder's entry ID and store ID to
' the registry. The copy handler later reads those IDs back to open the source folder. During a
' copy, PDAContactSync is held at 0, matching contacts are linked by CustomerID, and the remaining
' ones are copied in one batch through a separate RDO session.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared stop flag for the folder search: the walk continues only while it is True, and
    ''' FindNextFolder sets it False on Yes or Cancel. Its default is False, so unless a caller sets
    ''' it True first, FindFolder stops after the first store that has subfolders.
    ''' </summary>
    Public Shared SetDatabase As Boolean
    ''' <summary>
    ''' Links contacts already present in the target by name, and queues only contacts with no name
    ''' match there for one batch copy at the end.
    ''' </summary>
    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles CopyContacts.Click
        Dim valid As Integer
        valid = MsgBox("Are you sure you want to copy contacts?", MsgBoxStyle.YesNoCancel, "Copy Contacts")
        ' Both No and Cancel leave without changing anything.
        If valid <> vbYes Then
            Exit Sub
        End If
        Me.Hide()
        ' From here on, a failing call is skipped and the next line runs. A missing registry
        ' value, folder or property therefore does not stop the copy.
        On Error Resume Next
        whoami = GetUserName()
        Dim regkey As RegistryKey
        ' CreateSubKey opens the key or creates it when absent. On a first run, GetValue then
        ' returns Nothing, which Convert.ToString turns into an empty string.
        regkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim OriginalValue
        OriginalValue = "0"
        ' PDAContactSync stays 0 for the whole copy and is set back to 1 only at the end. The
        ' exits after the count prompt and after the folder check return with it still 0.
        regkey.SetValue("PDAContactSync", "0")

        Dim mysubfolders As Outlook.MAPIFolder
        Dim AccountProfileFolderID As String
        Dim mystore As String
        AccountProfileFolderID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        mystore = Convert.ToString(regkey.GetValue("JalviLinStoreID"))
        ' Opens the Account Profiles folder saved by FindNextFolder, using its entry ID and store
        ' ID.
        mysubfolders = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileFolderID, mystore)
        Dim Items As Outlook.Items

        If CheckBox3.Checked Then
            Dim strContacts As String
            ' The Team match is a substring LIKE, so user "Ann" also matches a Team value of
            ' "Annabel". Quotes are doubled so a name such as O'Brien keeps the literal intact.
            ' The second clause limits results to items whose MAPI property equals
            ' 'IPM.Contact.Account Contact'.
            strContacts = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Team"" LIKE '%" & Replace(whoami, "'", "''") & "%' And ""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Contact.Account Contact'"
            Items = mysubfolders.Folders("Account Contacts").Items.Restrict(strContacts)
        End If

        If CheckBox2.Checked Then
            ' This runs after the CheckBox3 branch, so when both boxes are checked, this wider
            ' filter replaces the team filter.
            Items = mysubfolders.Folders("Account Contacts").Items.restrict("[MessageClass]='IPM.Contact.Account Contact'")
        End If

        ' A second confirmation shows the user and the count: 1500 contacts prompts again, while
        ' exactly 1000 does not.
        If Items.Count > 1000 Then
            valid = MsgBox("Are you sure you want to continue? " + whoami + "   " & Items.Count & " Contacts.", MsgBoxStyle.YesNoCancel, "Copy Contacts")
            If valid <> vbYes Then
                Exit Sub
            End If
        End If

        Dim currentContact As Outlook.ContactItem
        Dim frm As New frmWait()
        Dim i As Long = 1

        Dim defaultContactsFolder As Outlook.MAPIFolder

        ' A non-empty DefaultContactsEntryID under HKCU\SOFTWARE\SalesOutlook redirects the copy. An
        ' empty one means the default Contacts folder.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", "") = "" Then

            defaultContactsFolder = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Else
            defaultContactsFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", ""), My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsStoreID", ""))
        End If

        ' TypeName of an object variable that holds no object is "Nothing", which catches a folder
        ' lookup that failed silently above.
        If TypeName(defaultContactsFolder) = "Nothing" Then
            Exit Sub
        End If

        Dim Outlook_RDOSession2
        ' A separate late-bound RDO session. mysourceFolder3 reopens Account Contacts through it
        ' so that CopyMultiple can run on that folder.
        Outlook_RDOSession2 = CreateObject("JalviLinOMG.RDOSession")
        Outlook_RDOSession2.Logon(, , , True, , True)
        Dim mysourceFolder3 = Outlook_RDOSession2.GetFolderFromID(mysubfolders.Folders("Account Contacts").EntryID, mysubfolders.Folders("Account Contacts").StoreID)

        ' The upper bound is Items.Count, so a count of 3 gives slots 0 to 3. Item i goes to slot
        ' i-1, and every slot not filled stays Nothing.
        Dim myitemsarray(Items.Count) As Object

        Dim myitem
        Dim findstring As String
        Dim mydefaultcontactsfolder As Redemption.RDOFolder
        Dim thisItem
        Dim thisItem2
        Dim flderitem
        Dim inputValue
        Dim foundContact As Outlook.ContactItem

        ' Walks the restricted items from last to first, using 1-based indexes.
        For i = Items.Count To 1 Step -1
            myitem = Items(i)

            frm.Label1.Text = "Gathering .... " & i & " " & myitem.Subject
            frm.Refresh()
            frm.Show()
            Err.Clear()
            ' Fills an empty CustomerID on the source contact from its ContactID user property,
            ' and saves it, before any matching is done.
            If myitem.CustomerID = "" Then
                myitem.CustomerID = myitem.UserProperties("ContactID").Value
                myitem.Save()
            End If
            ' Looks for an existing target contact with the same first and last name. Quotes are
            ' doubled as in the team filter.
            findstring = "@SQL=(""urn:schemas:contacts:givenName"" = '" & Replace(myitem.FirstName, "'", "''") & "' AND ""urn:schemas:contacts:sn"" = '" & Replace(myitem.LastName, "'", "''") & "')"
            ' The target folder is reopened through the RDO session on every pass.
            mydefaultcontactsfolder = Outlook_RDOSession2.GetFolderFromID(defaultContactsFolder.EntryID, defaultContactsFolder.StoreID)
            thisItem = mydefaultcontactsfolder.Items.Find(findstring)
            ' A same-named target contact that lacks a CustomerID takes the source's ContactID.
            ' This links the two instead of making a duplicate.
            If thisItem.CustomerID = "" Then
                thisItem.CustomerID = myitem.UserProperties("ContactID").Value
                thisItem.Save()
                thisItem.Close(1)
            End If

            ' This lookup by CustomerID is only closed and released afterwards. Whether a contact
            ' is copied rests on the name match alone.
            findstring = "@SQL=(""urn:schemas:contacts:customerid"" = '" & Replace(myitem.UserProperties("ContactID").Value, "'", "''") & "')"
            thisItem2 = mydefaultcontactsfolder.Items.Find(findstring)

            ' Only source contacts with no same-named contact in the target are queued for
            ' copying.
            If TypeName(thisItem) = "Nothing" Then

                thisItem2.close(1)
                thisItem2 = Nothing

                If myitem.CustomerID = "" Then
                    Dim newcontact
                    newcontact = Outlook_RDOSession2.GetMessageFromID(myitem.EntryID, myitem.Parent.storeid)
                    newcontact.CustomerID = myitem.UserProperties("ContactID").Value
                    newcontact.close(0)
                End If
                myitemsarray(i - 1) = Items(i).EntryID
                myitem.Close(Outlook.OlInspectorClose.olDiscard)
            End If
            currentContact = Nothing
            thisItem2 = Nothing
        Next
        frm.Label1.Text = "Processing .... "
        frm.Refresh()
        frm.Show()
        ' One call copies every queued entry ID from the source folder to the target folder,
        ' reopened through the RDO session.
        mysourceFolder3.Items.CopyMultiple(myitemsarray, Outlook_RDOSession2.GetFolderFromID(defaultContactsFolder.EntryID, defaultContactsFolder.StoreID))
        frm.Hide()
        frm.Close()

        Outlook_RDOSession2.Logoff()
        Outlook_RDOSession2 = Nothing
        mysourceFolder3 = Nothing
        mysubfolders = Nothing
        currentContact = Nothing
        Items = Nothing
        myitem = Nothing
        defaultContactsFolder = Nothing
        flderitem = Nothing
        thisItem2 = Nothing
        thisItem = Nothing
        inputValue = Nothing
        foundContact = Nothing
        frm.Hide()
        frm.Close()
        frm.Dispose()
        myitemsarray = Nothing
        ' Sync is turned back on only after the batch copy and cleanup.
        regkey.SetValue("PDAContactSync", "1")
        MsgBox("Copy Contacts complete!  Synchronization has been enabled.", vbInformation, "JalviLin")
    End Sub
    ''' <summary>
    ''' Variant of the copy that reads the target folder setting from HKCU\SOFTWARE\JalviLin and
    ''' copies each unmatched contact on its own through Mapping.CopyItem.
    ''' </summary>
    Private Sub Button8OLD(sender As System.Object, e As System.EventArgs)
        Dim valid As Integer
        valid = MsgBox("Are you sure you want to copy contacts?", MsgBoxStyle.YesNoCancel, "Copy Contacts")
        If valid <> vbYes Then
            Exit Sub
        End If
        Me.Hide()
        On Error Resume Next
        whoami = GetUserName()
        Dim regkey As RegistryKey
        regkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim OriginalValue
        OriginalValue = "0"
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "PDAContactSync", "0")
        Dim mysubfolders As Outlook.MAPIFolder
        Dim AccountProfileFolderID As String
        Dim mystore As String
        AccountProfileFolderID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        mystore = Convert.ToString(regkey.GetValue("JalviLinStoreID"))
        mysubfolders = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileFolderID, mystore)
        Dim Items As Outlook.Items
        If CheckBox3.Checked Then
            Dim strContacts As String
            ' This team filter has no message-class clause, and the CheckBox2 branch takes the
            ' whole folder with no filter.
            strContacts = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Team"" LIKE '%" & Replace(whoami, "'", "''") & "%'"
            Items = mysubfolders.Folders("Account Contacts").Items.Restrict(strContacts)
        End If
        If CheckBox2.Checked Then
            Items = mysubfolders.Folders("Account Contacts").Items
        End If

        If Items.Count > 1000 Then
            valid = MsgBox("Are you sure you want to continue? " + whoami + "   " & Items.Count & " Contacts.", MsgBoxStyle.YesNoCancel, "Copy Contacts")
            If valid <> vbYes Then
                Exit Sub
            End If
        End If

        Dim currentContact As Outlook.ContactItem
        Dim frm As New frmWait()
        Dim i As Long = 1
        Dim defaultContactsFolder As Outlook.MAPIFolder
        Dim oContact As Redemption.SafeContactItem

        ' Registry value names are case-insensitive, so this spelling reads the same value as the
        ' one used on the next lookup.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "DefaultCOntactsEntryID", "") = "" Then
            defaultContactsFolder = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Else
            defaultContactsFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "DefaultContactsEntryID", ""), My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "DefaultContactsStoreID", ""))
        End If

        Dim MyItem As Outlook.ContactItem
        Dim foundContact As Outlook.ContactItem
        Dim inputValue
        Dim flderitem
        Dim copiedContact As Outlook.ContactItem
        For i = Items.Count To 1 Step -1
            MyItem = Items(i)
            foundContact = Nothing
            inputValue = Nothing
            Dim holdstring As String
            holdstring = "@SQL=(""urn:schemas:contacts:givenName"" = '" & Replace(MyItem.FirstName, "'", "''") & "' AND ""urn:schemas:contacts:sn"" = '" & Replace(MyItem.LastName, "'", "''") & "')"
            ' Searches the target through the Outlook object model directly, not through an RDO
            ' session.
            foundContact = defaultContactsFolder.Items.Find(holdstring)

            If foundContact.CustomerID = "" Then
                foundContact.CustomerID = MyItem.UserProperties("ContactID").Value
                foundContact.Save()
                foundContact.Close(Outlook.OlInspectorClose.olDiscard)
            End If
            If TypeName(foundContact) <> "Nothing" Then

            Else
                inputValue.close(1)
                inputValue = Nothing
                frm.Label1.Text = "Copying .... " & i & " " & MyItem.Subject
                ' Each copied source item is closed, released and followed by a collection, so COM
                ' references do not build up over a long loop.
                Mapping.CopyItem(MyItem.Parent, defaultContactsFolder, MyItem)
                frm.Refresh()
                frm.Show()
                MyItem.Close(Outlook.OlInspectorClose.olDiscard)
                Runtime.InteropServices.Marshal.ReleaseComObject(MyItem)
                GC.Collect()
            End If
            currentContact = Nothing
            inputValue = Nothing
        Next

        mysubfolders = Nothing
        currentContact = Nothing
        Items = Nothing
        MyItem = Nothing
        Runtime.InteropServices.Marshal.ReleaseComObject(MyItem)
        defaultContactsFolder = Nothing
        oContact = Nothing
        inputValue = Nothing
        foundContact = Nothing
        flderitem = Nothing
        copiedContact = Nothing
        frm.Hide()
        frm.Close()
        frm.Dispose()

        ' Here the completion message comes before PDAContactSync is set back to 1, the reverse of
        ' the order in Button8_Click.
        MsgBox("Copy Contacts complete!  Synchronization has been enabled.", vbInformation, "JalviLin")
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "PDAContactSync", "1")
    End Sub
    ''' <summary>
    ''' Shows a GenKey form without blocking; the handler returns at once.
    ''' </summary>
    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim frm = New GenKey()
        frm.Visible = True
    End Sub
    ''' <summary>
    ''' Passes each top-level store's subfolders to FindNextFolder and skips stores that have none.
    ''' It stops once SetDatabase turns False.
    ''' </summary>
    Sub FindFolder()
        On Error Resume Next
        Dim sFolder
        Dim fFolders
        Dim fFolder
        Dim fFolder2
        sFolder = Globals.JalviLin_AddIn.Application.Session.Folders

        For Each fFolder In sFolder
            fFolders = fFolder.Folders
            If fFolders.Count > 0 Then
                Call FindNextFolder(fFolders)
                If Not SetDatabase Then
                    Exit For
                End If
            End If
        Next
        fFolder = Nothing
        fFolders = Nothing
        sFolder = Nothing
        fFolder2 = Nothing

    End Sub
    ''' <summary>
    ''' Depth-first search for a folder named "Account Profiles". A match jumps out of the loop with
    ''' fFolder still on it, so remaining siblings at that level are not searched. On No,
    ''' SetDatabase stays True and the caller's loop moves on to its next folder.
    ''' </summary>
    Sub FindNextFolder(ByRef mySubfolders As Object)
        On Error Resume Next
        Dim fFolder
        Dim fFolder2
        Dim fFolder3
        Dim foldername As String
        Dim shortname As String
        Dim fFolders
        Dim answer As Integer
        Dim Outlook_Connect
        Outlook_Connect = CreateObject("JalviLin.connect")
        Dim list
        For Each fFolder In mySubfolders
            shortname = ""
            shortname = fFolder.name
            If shortname = "Account Profiles" Then
                GoTo Foundone
            End If

            fFolders = fFolder.Folders
            If fFolders.Count > 0 Then
                Call FindNextFolder(fFolders)
                If Not SetDatabase Then
                    Exit For
                End If
            End If
        Next
        ' A level with no match skips the prompt and goes straight to cleanup.
        GoTo thenext
Foundone:
        shortname = ""
        shortname = fFolder.name & ""
        foldername = "\" & fFolder.name & ""
        If Trim(shortname) = "" Then
            MsgBox("Could not find a JalviLin Folder", vbInformation, "JalviLin")
            GoTo thenext
        End If
        list = fFolder
        Err.Clear()
        ' Each pass prepends "\" and the parent's name, so "\Account Profiles" under "Shared"
        ' becomes "\Shared\Account Profiles". The walk ends when a call raises an error, leaving
        ' Err set for the While test.
        While Err.Number = 0
            fFolder2 = list.Parent
            If Err.Number <> 0 Then
                Exit While
            End If
            foldername = "\" & fFolder2.name & foldername
            list = fFolder2
        End While
        ' The extra leading backslash gives the path its double-backslash start.
        foldername = "\" & foldername
        answer = MsgBox("A JalviLin database was found at " & vbCr & vbCr & foldername & vbCr & vbCr & "Would you like to use this location as the default database?", MsgBoxStyle.YesNoCancel, "Choose JalviLin Database")
        ' Yes saves this folder and stops the whole search through SetDatabase.
        If answer = vbYes Then
            SetDatabase = False
            whoami = Globals.JalviLin_AddIn.Application.Session.CurrentUser.Name
            ' An empty session user name is stored as "New User".
            If whoami = "" Then
                whoami = "New User"
            End If

            Dim regkey As RegistryKey
            regkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            ' Button8_Click reads these two values back to open the source folder.
            regkey.SetValue("JalviLinStoreID", fFolder.StoreID)
            regkey.SetValue("AccountProfileFolderID", fFolder.EntryID)
            regkey.SetValue("AccountProfileFolderName", foldername)
            regkey.SetValue("UserName", whoami)
            regkey.Close()
            ' the SalesOutlook-named readers (add-in start, cache) take the folder from here
            regkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            regkey.SetValue("SalesOutlookStoreID", fFolder.StoreID)
            regkey.SetValue("AccountProfileFolderID", fFolder.EntryID)
            regkey.SetValue("UserName", whoami)
            regkey.Close()

            Dim frm = New SalesOutlookFolderSettings()
            Mapping.map(True)
        End If
        ' Cancel also stops the search without saving anything, while No leaves SetDatabase as it
        ' was.
        If answer = vbCancel Then
            SetDatabase = False
        End If

' Cleanup target, reached both after a match and when a level has none.
thenext:
        fFolder = Nothing
        fFolders = Nothing
        list = Nothing
        fFolder2 = Nothing
        fFolder3 = Nothing
        Outlook_Connect = Nothing
    End Sub

End Class
