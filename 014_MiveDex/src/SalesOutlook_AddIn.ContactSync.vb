' Keeps account contacts and the user's personal contacts in step inside Outlook. When an item is
' added to the account contacts folder, the add handler stamps it as an account contact and logs
' it. If contact sync is switched on in the registry, it then links or copies the item into the
' personal contacts, matching first by the account ContactID held in the personal CustomerID
' field, then by name, then by first e-mail address. When a personal contact changes, the change
' handler finds the account contact whose ContactID equals its CustomerID and hands both to
' MyRibbon.CheckContactFields. AccountContactUpdated is set after sync writes and cleared by the
' next personal change event, which that event then ignores; every method runs under On Error
' Resume Next, so a failing step is skipped rather than stopping the handler.
Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports MetroFramework
Imports Microsoft.Office.Tools
Imports Microsoft.Win32

Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' Returns the key that links a contact to its twin: the ContactID user property for an account
    ''' contact, and the built-in CustomerID for any other contact. Under On Error Resume Next, a
    ''' source that is not a ContactItem leaves oMsg as Nothing, so nothing is assigned and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function UpdateItem(ByVal srcMessage As Object, ByVal srcStoreID As String, ByVal dstMessage As Object, ByVal dstStoreID As String) As String
        On Error Resume Next
        Dim oMsg As Outlook.ContactItem = srcMessage

        If oMsg IsNot Nothing Then
            If srcMessage.MessageClass = "IPM.Contact.Account Contact" Then
                UpdateItem = oMsg.UserProperties("ContactID").Value
            Else
                UpdateItem = oMsg.CustomerID
            End If
        End If

    End Function

    ''' <summary>
    ''' Runs for each item added to the account contacts folder. Distribution lists are left alone,
    ''' and any other item is given the account contact class before sync.
    ''' </summary>
    Private Sub goAccountContacts_ItemAdd(ByVal Item As Object) Handles goAccountContacts.ItemAdd
        On Error Resume Next

        If Item.messageclass = "IPM.Contact" Then

        End If
        If Item.MessageClass = "IPM.DistList" Then
            Exit Sub
        End If
        ' Re-saving only when the class differs keeps an item that already carries the account
        ' class from being saved a second time here.
        If Item.messageclass <> "IPM.Contact.Account Contact" Then
            Item.messageclass = "IPM.Contact.Account Contact"
            Item.save()
        End If


        ' The log sits under the roaming APPDATA folder, and each event adds one line. If the
        ' SalesOutlook folder does not exist the append fails and is skipped.
        ProgramFilesFolder = Environment.GetEnvironmentVariable("APPDATA")
        SalesOutlookFolder = ProgramFilesFolder & "\SalesOutlook"

        Dim LogFilename As String
        LogFilename = String.Format(SalesOutlookFolder + "\SalesOutlook-ContactSync.log")
        Dim str As String = Item.Subject & "Account Contact created" & vbNewLine
        File.AppendAllText(LogFilename, str)

        Dim CompanionAddInKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the companion settings key, creating it if absent, so the reads below
        ' return Nothing instead of failing when values were never written. A missing
        ' PDAContactSync does not equal "1" and ends the handler.
        CompanionAddInKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim strContactSync As String = Convert.ToString(CompanionAddInKey.GetValue("PDAContactSync"))
        If Not strContactSync = "1" Then
            Exit Sub
        End If

        ' SyncAllContacts = "1" links or copies every account contact. Any other value limits sync
        ' to contacts whose Account Manager or Team field names the current user.
        Dim SyncAllContacts As String = Convert.ToString(CompanionAddInKey.GetValue("SyncAllContacts"))
        Dim strCriteria As String = ""
        Dim oItems As Outlook.Items
        Dim oContactItem As Outlook.ContactItem
        Dim ContactUpdated As Boolean = False
        Dim target As Object

        'Personal Contacts Folder.
        Dim DestFolder As Outlook.MAPIFolder = Nothing
        ' With no stored entry ID, the default Contacts folder is the destination; otherwise the
        ' stored entry and store IDs name it. If GetFolderFromID fails, DestFolder stays Nothing,
        ' which the next check turns into an exit.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", "") = "" Then
            DestFolder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderContacts)
        Else
            DestFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", ""), My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsStoreID", ""))
        End If
        If TypeName(DestFolder) = "Nothing" Then
            Exit Sub
        End If

        '1. Check for existence of MappedContact in Personal Contacts 

        If SyncAllContacts = "1" Then
            ' Single quotes are doubled so the value stays inside the DASL string literal, e.g.
            ' ContactID A'1 becomes 'A''1'. The search looks in goPersonalContacts for a contact
            ' whose CustomerID already holds this ContactID.
            strCriteria = "@SQL=(""urn:schemas:contacts:customerid"" = '" & Replace(Item.UserProperties("ContactID").Value, "'", "''") & "')"
            oItems = goPersonalContacts.Restrict(strCriteria)
            oContactItem = oItems.GetFirst

            ' With an existing link, the account item and its personal twin go to
            ' MyRibbon.CheckContactFields in that order, its result is kept in ContactUpdated, and
            ' nothing new is created.
            If Not oContactItem Is Nothing Then
                'This is an existing contact - update the fields only
                ContactUpdated = MyRibbon.CheckContactFields(Item, oContactItem)
            Else
                'Contact does not exist - try to find it by first and last name
                If Item.FirstName <> "" Or Item.LastName <> "" Then
                    ' Both given name and surname must equal the account item's. This search runs
                    ' when at least one of the two is non-empty.
                    strCriteria = "@SQL=""urn:schemas:contacts:givenName"" = '" & Replace(Item.FirstName, "'", "''") & "' AND ""urn:schemas:contacts:sn"" = '" & Replace(Item.LastName, "'", "''") & "'"
                    oItems = goPersonalContacts.Restrict(strCriteria)
                    oContactItem = oItems.GetFirst
                    If Not oContactItem Is Nothing Then
                        ' On a name match, the account item's ContactID is written into the
                        ' personal contact's CustomerID, which links the pair without making a copy.
                        ' The flag skips the personal change event of this save, so the link alone
                        ' does not pass the personal contact's fields to the new account contact.
                        oContactItem.CustomerID = Item.UserProperties("ContactID").Value
                        AccountContactUpdated = True
                        oContactItem.Save()
                        ' Jumping to the exit point skips the e-mail search and the copy, so this
                        ' pass links the account contact to at most one personal contact.
                        GoTo LABELMyMethodExitPoint
                    End If
                End If
                'No match by name - check the email address
                If TypeName(Item.Email1Address) = "Nothing" Then
                    ' A missing address sends the item straight to copying.
                    GoTo LabelContactNotFound
                End If
                ' Err.Number still holds the last error swallowed by On Error Resume Next, so a
                ' failed address read also leads to the copy.
                If Err.Number > 0 Or Item.Email1Address = "" Then
                    GoTo LabelContactNotFound
                End If
                'Try to Find a Personal Contact that has this email address
                strCriteria = "@SQL=(""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" = '" & Replace(Item.Email1Address, "'", "''") & "')"
                ' This search runs on DestFolder's items by the first e-mail address property,
                ' whereas the ContactID and name searches run on goPersonalContacts.
                oItems = DestFolder.Items.Restrict(strCriteria)
                oContactItem = oItems.GetFirst
                If Not oContactItem Is Nothing Then
                    ' An e-mail match is linked the same way as a name match: CustomerID takes the
                    ' ContactID, and the flag makes the next personal change event be skipped.
                    oContactItem.CustomerID = Item.UserProperties("ContactID").Value
                    AccountContactUpdated = True
                    oContactItem.Save()
                    GoTo LABELMyMethodExitPoint
                End If
                'Contact does not exist as requested - Copy it now
LabelContactNotFound:
                ' messageid holds the source EntryID only while CopyItem runs. Because errors are
                ' resumed, the reset on the next line runs even if the copy fails.
                messageid = Item.EntryID
                target = CopyItem(goAccountContacts.Parent, DestFolder, Item)
                messageid = ""
            End If
        Else
            'Just Copy Personal Contacts belonging to current user

            Dim currentuser As String = GetUserName()
            Dim strAccountManager As String = Item.UserProperties("Account Manager").Value
            Dim strTeam As String = Item.UserProperties("Team").Value
            ' The current user counts as an owner when their name appears anywhere in either
            ' field, ignoring case. For example, user1 in Account Manager "Team USER1" gives InStr
            ' 6, so the contact is synced. An empty user name makes InStr return 1, so every
            ' contact qualifies.
            If InStr(1, strAccountManager, currentuser, vbTextCompare) > 0 Or InStr(1, strTeam, currentuser, vbTextCompare) > 0 Then
                strCriteria = "@SQL=(""urn:schemas:contacts:customerid"" = '" & Replace(Item.UserProperties("ContactID").Value, "'", "''") & "')"
                oItems = goPersonalContacts.Restrict(strCriteria)
                oContactItem = oItems.GetFirst
                If Not oContactItem Is Nothing Then
                    'This is an existing contact - update the fields 
                    ContactUpdated = MyRibbon.CheckContactFields(Item, oContactItem)
                    ' PersonalContactUpdated is set only when CheckContactFields reports a change.
                    If ContactUpdated Then
                        PersonalContactUpdated = True

                    End If
                Else
                    messageid = Item.EntryID
                    target = CopyItem(goAccountContacts.Parent, DestFolder, Item)
                    messageid = ""
                End If

            End If
        End If
' The found, copied and linked paths all end here, where the local COM references are dropped.
LABELMyMethodExitPoint:
        oContactItem = Nothing
        oItems = Nothing
        If Not TypeName(oContactItem) = "Nothing" Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oContactItem)
        End If

    End Sub

    ''' <summary>
    ''' Runs when a contact in the personal folder changes and passes the change to its linked
    ''' account contact.
    ''' </summary>
    Private Sub goPersonalContacts_ItemChange(ByVal Item As Outlook.ContactItem) Handles goPersonalContacts.ItemChange
        On Error Resume Next
        ' A personal-to-account write (or the link written on a new account contact's personal
        ' twin) sets this flag, and the next personal change event is then skipped and clears it,
        ' so one sync pass is not answered by another.
        If AccountContactUpdated Then
            AccountContactUpdated = False
        Else

            If Item.MessageClass = "IPM.DistList" Then
                Exit Sub
            End If

            ' ContactSyncCopy counts each personal change that passes the flag and distribution
            ' list tests, even when sync is then found to be switched off.
            ContactSyncCopy = ContactSyncCopy + 1

            ProgramFilesFolder = Environment.GetEnvironmentVariable("APPDATA")
            SalesOutlookFolder = ProgramFilesFolder & "\SalesOutlook"

            Dim LogFilename As String
            LogFilename = String.Format(SalesOutlookFolder + "\SalesOutlook-ContactSync.log")
            Dim str As String = Item.Subject + "Personal contact changed" + vbNewLine
            File.AppendAllText(LogFilename, str)


            Dim CompanionAddInKey As Microsoft.Win32.RegistryKey
            CompanionAddInKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            ' The settings window's contact sync box (PDAContactSync) switches this direction on
            ' as well as the one for new account contacts.
            Dim strContactSync As String = Convert.ToString(CompanionAddInKey.GetValue("PDAContactSync"))
            If Not strContactSync = "1" Then
                Exit Sub
            End If

            Dim SyncAllContacts As String = Convert.ToString(CompanionAddInKey.GetValue("SyncAllContacts"))
            Dim strCriteria As String = ""
            Dim oItems As Outlook.Items
            Dim oContactItem As Outlook.ContactItem
            Dim ContactUpdated As Boolean = False

            'Personal Contacts Folder.
            Dim DestFolder As Outlook.MAPIFolder = Nothing
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", "") = "" Then
                DestFolder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderContacts)
            Else
                DestFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", ""), My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook", "DefaultContactsStoreID", ""))
            End If
            If TypeName(DestFolder) = "Nothing" Then
                Exit Sub
            End If

            ' The account folder comes from the AccountProfileFolderID and JalviLinStoreID values,
            ' followed by its Account Contacts subfolder. If either lookup fails, the searches
            ' below fail silently, oContactItem stays Nothing and no account contact is changed.
            Dim strAccountProfileFolderID As String = Convert.ToString(CompanionAddInKey.GetValue("AccountProfileFolderID"))
            Dim strSalesOutlookStoreID As String = Convert.ToString(CompanionAddInKey.GetValue("JalviLinStoreID"))


            Dim targetFolder As Outlook.Folder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strAccountProfileFolderID, strSalesOutlookStoreID)
            targetFolder = targetFolder.Folders("Account Contacts")

            ' Matches the account contact whose ContactID user property equals this contact's
            ' CustomerID, with quotes doubled as in the add handler.
            strCriteria = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & Replace(Item.CustomerID, "'", "''") & "')"
            oItems = targetFolder.Items.Restrict(strCriteria)
            oContactItem = oItems.GetFirst
            ' Here CheckContactFields gets the personal contact first and the account contact
            ' second, the reverse of the add handler, so in both directions the changed item comes
            ' first.
            If Not oContactItem Is Nothing Then
                'This is an existing contact - update the fields
                ContactUpdated = MyRibbon.CheckContactFields(Item, oContactItem)
                If ContactUpdated Then
                    ' The flag is set only after a reported change, so the next personal change
                    ' event is skipped once and then cleared.
                    AccountContactUpdated = True

                End If
            End If
            oContactItem = Nothing
            ' PersonalContactUpdated is set whether or not an account contact was found or
            ' changed.
            PersonalContactUpdated = True

            oItems = Nothing

            If Not TypeName(oContactItem) = "Nothing" Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oContactItem)
            End If

        End If
    End Sub

End Class
