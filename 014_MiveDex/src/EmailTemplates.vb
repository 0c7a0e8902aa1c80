' Runs a form inside an Outlook add-in that lets the user pick a stored email template and opens a
' new, pre-filled message built from it. The constructor reads folder and store IDs from the
' current user's registry and fills the combo box with the distinct subjects of 'Email Blast'
' records in the "Drop Downs" folder. It also remembers whether it was opened from an explorer
' selection or from an open inspector. On confirm, Button1_Click copies the chosen record into a
' temporary .oft file and creates a mail from that file. It then addresses the mail from the
' current item, looks up a matching contact or lead, replaces %TAG% placeholders in the body and
' subject, and displays the result for the user to send.
Imports Microsoft.Office.Interop

Public Class EmailTemplates
    Const PR_GIVEN_NAME = &H3A06001E           '/* PT_TSTRING */
    Const PR_SURNAME = &H3A11001E              '/* PT_TSTRING */
    Const PR_TITLE_W = &H3A45001F
    ''' <summary>
    ''' MyRightCLick chooses the source item: True reads the first selected item of the active
    ''' explorer and puts its sender name in toUser, while False reads the active inspector's item.
    ''' Button1_Click later treats a non-empty toUser as the sign of the explorer path.
    ''' </summary>
    Public Sub New(ByVal MyRightCLick As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        ' Any failing statement is skipped from here on. For example, if the stored folder IDs do
        ' not resolve, the combo box simply stays empty and the form still opens.
        On Error Resume Next
        Dim SelectedItem As Object
        Dim PostItem As Object
        Dim NavBarFolder As Object
        Dim Folder1 As Object
        Dim MyRegistry As Microsoft.Win32.RegistryKey
        Dim AccountProfileFolderID As String
        Dim JalviLinStoreID As String, UserName As String
        Dim ToAddress As Object

        ' CreateSubKey opens the key, or creates it when absent, so the reads below never fail on
        ' a missing key. A missing value comes back as Nothing, and Convert.ToString turns that
        ' into an empty string.
        MyRegistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        AccountProfileFolderID = Convert.ToString(MyRegistry.GetValue("AccountProfileFolderID"))
        JalviLinStoreID = Convert.ToString(MyRegistry.GetValue("JalviLinStoreID"))
        UserName = Convert.ToString(MyRegistry.GetValue("UserName"))

        ' The folder is located by its entry ID together with its store ID, both taken from the
        ' registry values just read.
        NavBarFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileFolderID, JalviLinStoreID)

        'Load combo box with templates
        ComboBox1.Text = ""

        Dim Temp1 As String, Temp As Object

        ' Folder1 holds the filtered Items collection, not a folder. Only records whose RecordType
        ' is exactly 'Email Blast' are kept.
        Folder1 = NavBarFolder.Folders("Drop Downs").Items.Restrict("[RecordType] = 'Email Blast'")
        ' Sorting by subject puts equal subjects next to each other, which is what lets the loop
        ' below drop duplicates with a single remembered value.
        Folder1.sort("Subject")

        Temp1 = ""
        Folder1.MoveFirst()

        ' Each subject is added only when it differs from the previous one. For example, sorted
        ' subjects A, A, B add A and B.
        For Each Temp In Folder1
            If Temp1 <> Temp.subject Then
                ComboBox1.Items.Add(Temp.subject)
            End If
            Temp1 = Temp.subject
        Next

        'end of load combobox

        If MyRightCLick Then
            ' Selection is 1-based, so index 1 is the first selected item.
            SelectedItem = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection(1)
            toUser.Text = SelectedItem.sendername
        Else
            SelectedItem = Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem
        End If

        ' Comparing the first 11 characters matches "IPM.Contact" and any custom class that starts
        ' with it, such as "IPM.Contact.Something".
        If Mid(SelectedItem.MessageClass, 1, 11) = "IPM.Contact" Then
            PostItem = SelectedItem
        Else
            PostItem = SelectedItem
            ToAddress = PostItem.[to]
            If ToAddress = "" Then ToAddress = PostItem.[To]
        End If

        Refresh()

        PostItem = Nothing
        NavBarFolder = Nothing

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub EmailTemplates_Load(sender As Object, e As EventArgs, Optional WhereFrom As String = "") Handles Me.Load

    End Sub

    ''' <summary>
    ''' Builds the outgoing mail in a fixed order. It validates the selection and finds the template
    ''' record, round-trips the record through a temporary post and an .oft file, and creates the
    ''' mail from that file. It then addresses the mail, fills in the tags and displays it. Every
    ''' exit, including the early ones, goes through label l for cleanup.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim UserName4 As String
        Dim Firstname, Middlename, Lastname As Object
        Dim TemplatePostItem As Outlook.PostItem
        Dim PostItem As Object
        Dim NavBarFolder As Outlook.MAPIFolder
        Dim MyRegistry As Microsoft.Win32.RegistryKey
        Dim AccountProfileFolderID As String
        Dim JalviLinStoreID As String, UserName As String
        Dim Folder1, SelectedItem As Object
        Dim wordDoc As Word.Document
        Dim DestinationToUser As String = ""


        ' With errors resumed, a failed step does not stop the sequence, so later steps may run on
        ' objects that were never set.
        On Error Resume Next

        Dim MyDataDir As String
        MyDataDir = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\"
        Dim path As String = String.Format(MyDataDir + "\JalviLinEmailTemplate.log")
        ' The log is deleted first, so each click starts a fresh log. If no log exists yet, the
        ' error from Kill is ignored.
        Kill(path)
        System.IO.File.AppendAllText(path, String.Format("Log-- {0}{1}{2}", DateTime.Now, " Start Email Template log", Environment.NewLine))


        MyRegistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        AccountProfileFolderID = Convert.ToString(MyRegistry.GetValue("AccountProfileFolderID"))
        JalviLinStoreID = Convert.ToString(MyRegistry.GetValue("JalviLinStoreID"))
        UserName = Convert.ToString(MyRegistry.GetValue("UserName"))


        Dim PathToOpenForms As String
        PathToOpenForms = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"


        ' The form is hidden before the work starts, and it is closed for good on every path
        ' through label l.
        hide()
        ' An empty or missing selection compares equal to "", so nothing is built and control
        ' jumps straight to cleanup.
        If ComboBox1.SelectedItem = "" Then MsgBox("An invalid template was selected.  Please select a valid template and try again.", vbInformation, "JalviLin") : GoTo l

        NavBarFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileFolderID, JalviLinStoreID)

        'Drop Down Folder
        Dim Folder As Outlook.MAPIFolder, DropDownFolder As Outlook.Folder
        ' DropDownFolder is the parent of "Drop Downs". The contact lookup further down starts
        ' from it, searching its "Account Contacts" subfolder and then "Leads" under its own
        ' parent.
        Folder = NavBarFolder.Folders("Drop Downs")
        DropDownFolder = Folder.Parent

        Dim txtFilter As String
        ' Single quotes in the subject are doubled so the value stays inside the quoted filter
        ' literal. For example, O'Neil becomes [Subject] = 'O''Neil'.
        txtFilter = "[Subject] = '" & Replace(ComboBox1.SelectedItem, "'", "''") & "'" 'Build Filter text to find record

        TemplatePostItem = Folder.Items.Find("[Subject] = '" & Replace(ComboBox1.SelectedItem, "'", "''") & "'")

        ' Find returns Nothing when no record has that exact subject. In that case the user is
        ' told and the handler goes to cleanup.
        If TemplatePostItem Is Nothing Then MsgBox("The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin") : GoTo l

        Dim WaitForm As New frmWait 'Create the instance of the form

        WaitForm.Label1.Text = "Loading email template " & ComboBox1.SelectedItem
        WaitForm.Show()  'show wait form
        ' Refresh paints the wait form at once, because the UI thread stays busy until the mail is
        ' displayed.
        WaitForm.Refresh()


        ' The wrapper is created from its COM ProgID, with an empty string as the server name
        ' argument. Its Item is set to the template record and then copied into a new post item.
        PostItem = CreateObject("JalviLinOMG.SafePostItem", "")
        System.IO.File.AppendAllText(path, String.Format("Log-- {0}{1}{2}", DateTime.Now, " Found Template - " & TemplatePostItem.Subject, Environment.NewLine))

        PostItem.Item = TemplatePostItem
        Dim TemplatePost As Outlook.PostItem
        TemplatePost = Globals.JalviLin_AddIn.Application.CreateItem(Outlook.OlItemType.olPostItem)
        PostItem.CopyTo(TemplatePost)

        ' The copy must be saved before it has an EntryID. It is then fetched back from the
        ' session by that ID, so the next wrapper works with the stored item.
        TemplatePost.Save()
        Dim strEntryID
        strEntryID = TemplatePost.EntryID

        TemplatePost = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(CStr(strEntryID))

        Dim TemplateMailItem As Redemption.SafeMailItem
        TemplateMailItem = CreateObject("JalviLinOMG.SafeMailItem", "")
        TemplateMailItem.Item = TemplatePost

        'Save the template as a temp file
        TemplateMailItem.MessageClass = "IPM.Note"
        TemplateMailItem.Save()
        ' Err is cleared just before SaveAs, so the description logged when the file is missing
        ' comes from the save attempt and not from an earlier step.
        Err.Clear()
        TemplateMailItem.SaveAs(PathToOpenForms & "\MyEmailTemplate.oft", Outlook.OlSaveAsType.olTemplate)
        If System.IO.File.Exists(PathToOpenForms & "\MyEmailTemplate.oft") Then
            System.IO.File.AppendAllText(path, String.Format("Log-- {0}{1}{2}", DateTime.Now, " Teamplate Saved - " & TemplatePostItem.Subject, Environment.NewLine))

        Else
            System.IO.File.AppendAllText(path, String.Format("Log-- {0}{1}{2}", DateTime.Now, " Template was not saved - " & Err.Description, Environment.NewLine))
        End If
        ' The temporary post is deleted once the .oft has been written, so from here on the file
        ' is the only carrier of the template.
        TemplatePost.Delete()
        TemplatePost = Nothing

        'Open the actual template

        Dim MailItem As Outlook.MailItem
        Dim MailItem2 As Outlook.MailItem
        MailItem = Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem

        ' Err was last cleared before SaveAs, so the description logged here may be empty or may
        ' hold any error raised since then.
        MailItem2 = Globals.JalviLin_AddIn.Application.CreateItemFromTemplate(PathToOpenForms & "\MyEmailTemplate.oft")
        System.IO.File.AppendAllText(path, String.Format("Log-- {0}{1}{2}", DateTime.Now, " New Email Created from Template - " & Err.Description, Environment.NewLine))

        ' The .oft file is removed as soon as the new mail exists, so it does not persist between
        ' runs.
        Kill(PathToOpenForms & "\MyEmailTemplate.oft")


        ' The subject is taken from the template record, so any subject tags it contains are
        ' replaced further down.
        MailItem2.Subject = TemplatePostItem.Subject

        'Get sender information from currently open window

        Dim CurrentMessage As Object
        ' This repeats the constructor's choice: an empty toUser means the form was opened from an
        ' inspector, otherwise the explorer selection is used.
        If toUser.Text = "" Then
            CurrentMessage = Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem
        Else
            CurrentMessage = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection(1)
        End If

        ' For a contact, a timestamped line naming the template is prepended to its notes, its
        ' "Last Contact" property is set to now, and the contact is saved. UserName4 is only
        ' assigned further down, so at this point it adds an empty string.
        If InStr(CurrentMessage.messageclass, "IPM.Contact") > 0 Then
            CurrentMessage.body = Now() & " Email Template '" & ComboBox1.SelectedItem & "' was sent. " & UserName4 & ControlChars.Cr & CurrentMessage.body
            CurrentMessage.userproperties("Last Contact").value = Now()
            CurrentMessage.save()
        End If

        ' The template record is closed without keeping any changes.
        TemplatePostItem.Close(Outlook.OlInspectorClose.olDiscard)
        Dim FolderID, FolderStoreID
        Dim MyTempContact As Object, MyTempContact2 As Object
        FolderID = CurrentMessage.EntryID
        FolderStoreID = Folder.StoreID

        If Mid(CurrentMessage.MessageClass, 1, 11) = "IPM.Contact" Then
            ' The contact's first and second email addresses are kept so they can be added to the
            ' recipient list below.
            MyTempContact = CurrentMessage.Email1Address
            MyTempContact2 = CurrentMessage.Email2Address
        End If

        UserName4 = Mapping.GetUserName()

        If CurrentMessage.MessageClass = "IPM.Note" Then


            ' Resolving first gives each recipient an address before the names are matched against
            ' the To and CC text.
            CurrentMessage.Recipients.ResolveAll()
            CurrentMessage.Mileage = CurrentMessage.Mileage
            Dim i
            ' Recipients are numbered from 1. Each one other than the user is added, with a
            ' leading semicolon, when its name appears in the To or CC text, so a name found in
            ' both is added twice. For example, To "Ann; Bob" adds ";a@x;b@x".
            For i = 1 To CurrentMessage.Recipients.Count

                If CurrentMessage.Recipients(i).Name <> UserName4 Then 'check to make sure this is not the sender
                    If InStr(1, CurrentMessage.To, CurrentMessage.Recipients(i).Name) > 0 Then
                        DestinationToUser = DestinationToUser & ";" & CurrentMessage.Recipients(i).Address
                    End If
                    If InStr(1, CurrentMessage.CC, CurrentMessage.Recipients(i).Name) > 0 Then
                        DestinationToUser = DestinationToUser & ";" & CurrentMessage.Recipients(i).Address
                    End If

                End If
            Next
        End If


        ' The contact addresses are always appended, even when empty. For example, ";a@x" from a
        ' mail becomes ";a@x;;".
        DestinationToUser = DestinationToUser & ";" & MyTempContact & ";" & MyTempContact2
        ' A non-empty toUser replaces the collected list entirely.
        If toUser.Text = "" Then
            MailItem2.To = DestinationToUser
        Else
            MailItem2.To = toUser.Text
        End If

        ' Closing the form here does not end the handler; the rest of the code still runs to
        ' completion.
        hide()
        Close()

        Dim MailItemConv2ContactItem As Outlook.ContactItem
        Dim MailItemContactItem As Outlook.MailItem
        Dim MyFilterString As String = ""

        ' If the current item is not a contact, TryCast yields Nothing, and the item is then taken
        ' as a mail so its sender and To fields can build the lookup filter.
        MailItemConv2ContactItem = TryCast(CurrentMessage, Outlook.ContactItem)
        MailItemContactItem = CObj(TryCast(CurrentMessage, Outlook.ContactItem))
        If TypeName(MailItemConv2ContactItem) = "Nothing" Then
            MailItemContactItem = TryCast(CurrentMessage, Outlook.MailItem)
        End If

        MailItemContactItem.Recipients.ResolveAll()

        ' Without a sender address, the To text is used. If it contains "@", it is matched as a
        ' substring against the three listed contact properties; otherwise it is matched against
        ' the contact's common name. The percent signs make each comparison a contains-match.
        If MailItemContactItem.SenderEmailAddress = "" Then
            If InStr(MailItemContactItem.To, "@") > 0 Then
                MyFilterString = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(MailItemContactItem.To, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(MailItemContactItem.To, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(MailItemContactItem.To, "'", "''") & "%'"
            Else
                MyFilterString = "@SQL=""urn:schemas:contacts:cn"" Like '%" & Replace(MailItemContactItem.To, "'", "''") & "%' "
            End If

        Else
            ' When a sender address exists, it is matched as a substring against the same three
            ' properties.
            MyFilterString = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(MailItemContactItem.SenderEmailAddress, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(MailItemContactItem.SenderEmailAddress, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(MailItemContactItem.SenderEmailAddress, "'", "''") & "%'"
        End If

        ' A non-empty toUser overrides whichever filter was built above. For example, "Ann Lee"
        ' without an "@" gives cn Like '%Ann Lee%'.
        If toUser.Text <> "" Then
            If InStr(toUser.Text, "@") > 0 Then
                MyFilterString = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(toUser.Text, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(toUser.Text, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(toUser.Text, "'", "''") & "%'"
            Else
                MyFilterString = "@SQL=""urn:schemas:contacts:cn"" Like '%" & Replace(toUser.Text, "'", "''") & "%' "
            End If


        End If

        ' Lookup order is the current contact itself, then the first match in "Account Contacts",
        ' then the first match in "Leads". A later search runs only while nothing has been found
        ' yet.
        If TypeName(MailItemConv2ContactItem) = "Nothing" Then
            MailItemConv2ContactItem = DropDownFolder.Folders("Account Contacts").Items.Find(MyFilterString)
        End If

        If TypeName(MailItemConv2ContactItem) = "Nothing" Then
            MailItemConv2ContactItem = DropDownFolder.Parent.Folders("Leads").items.find(MyFilterString)
        End If

        ' Replace Email Template Tags
        If TypeName(MailItemConv2ContactItem) <> "Nothing" Then

            ' Each tag is replaced in every place it occurs, and only when it is present. For
            ' example, "Dear %FIRSTNAME%" with FirstName Ann becomes "Dear Ann". Body tags and
            ' subject tags are handled separately; the subject only gets FIRSTNAME, LASTNAME and
            ' ACCOUNTNAME.
            If InStr(MailItem2.HTMLBody, "%JOBTITLE%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%JOBTITLE%", MailItemConv2ContactItem.JobTitle)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%ADDRESS%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%ADDRESS%", MailItemConv2ContactItem.BusinessAddress)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%STREET%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%STREET%", MailItemConv2ContactItem.BusinessAddressStreet)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%CITY%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%CITY%", MailItemConv2ContactItem.BusinessAddressCity)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%STATE%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%STATE%", MailItemConv2ContactItem.BusinessAddressState)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%POSTALCODE%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%POSTALCODE%", MailItemConv2ContactItem.BusinessAddressPostalCode)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%PHONE%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%PHONE%", MailItemConv2ContactItem.BusinessTelephoneNumber)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%MOBILE%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%MOBILE%", MailItemConv2ContactItem.MobileTelephoneNumber)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%FIRSTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%FIRSTNAME%", MailItemConv2ContactItem.FirstName)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%LASTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%LASTNAME%", MailItemConv2ContactItem.LastName)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.Subject, "%FIRSTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.Subject, "%FIRSTNAME%", MailItemConv2ContactItem.FirstName)
                MailItem2.Subject = strOutput
            End If

            If InStr(MailItem2.Subject, "%LASTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.Subject, "%LASTNAME%", MailItemConv2ContactItem.LastName)
                MailItem2.Subject = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%EMAIL%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%EMAIL%", MailItemConv2ContactItem.Email1Address)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%ACCOUNTMANAGER%") > 0 Then
                ' The account manager comes from the contact's custom "Account Manager" property
                ' rather than from a built-in field.
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%ACCOUNTMANAGER%", MailItemConv2ContactItem.UserProperties("Account Manager").Value)
                MailItem2.HTMLBody = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%COMPANY%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%COMPANY%", MailItemConv2ContactItem.CompanyName)
                MailItem2.HTMLBody = strOutput
            End If

            ' In the subject, %ACCOUNTNAME% is filled with the company name, the same field
            ' %COMPANY% uses in the body.
            If InStr(MailItem2.Subject, "%ACCOUNTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.Subject, "%ACCOUNTNAME%", MailItemConv2ContactItem.CompanyName)
                MailItem2.Subject = strOutput
            End If

            If InStr(MailItem2.HTMLBody, "%TITLE%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%TITLE%", MailItemConv2ContactItem.Title)
                MailItem2.HTMLBody = strOutput
            End If
        Else
            ' With no matching contact, both name tags in the body fall back to the whole To line.
            ' For example, To "a@x" turns "Dear %FIRSTNAME%" into "Dear a@x". Subject tags are
            ' left as they are.
            If InStr(MailItem2.HTMLBody, "%LASTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%LASTNAME%", MailItem2.To)
                MailItem2.HTMLBody = strOutput
            End If
            If InStr(MailItem2.HTMLBody, "%FIRSTNAME%") > 0 Then
                Dim strOutput As String = Replace(MailItem2.HTMLBody, "%FIRSTNAME%", MailItem2.To)
                MailItem2.HTMLBody = strOutput
            End If
        End If
        ' The MY* tags are filled from the user's registry values whether or not a contact was
        ' found. A missing value replaces the tag with an empty string.
        If InStr(MailItem2.HTMLBody, "%MYPHONE%") > 0 Then
            Dim strOutput As String = Replace(MailItem2.HTMLBody, "%MYPHONE%", Convert.ToString(MyRegistry.GetValue("UserPhoneOffice")))
            MailItem2.HTMLBody = strOutput
        End If

        If InStr(MailItem2.HTMLBody, "%MYMOBILE%") > 0 Then
            Dim strOutput As String = Replace(MailItem2.HTMLBody, "%MYMOBILE%", Convert.ToString(MyRegistry.GetValue("UserPhoneCell")))
            MailItem2.HTMLBody = strOutput
        End If

        If InStr(MailItem2.HTMLBody, "%MYEMAIL%") > 0 Then
            Dim strOutput As String = Replace(MailItem2.HTMLBody, "%MYEMAIL%", Convert.ToString(MyRegistry.GetValue("UserEmail1")))
            MailItem2.HTMLBody = strOutput
        End If
        If InStr(MailItem2.HTMLBody, "%MYSALUTATION%") > 0 Then
            Dim strOutput As String = Replace(MailItem2.HTMLBody, "%MYSALUTATION%", Convert.ToString(MyRegistry.GetValue("UserSalutation")))
            MailItem2.HTMLBody = strOutput
        End If

        If InStr(MailItem2.HTMLBody, "%MYCLOSING%") > 0 Then
            Dim strOutput As String = Replace(MailItem2.HTMLBody, "%MYCLOSING%", Convert.ToString(MyRegistry.GetValue("UserClosing")))
            MailItem2.HTMLBody = strOutput
        End If


        ' The signature lists the closing, name, three address lines, office phone, mobile and
        ' email. Each one is followed by an HTML line break only when it is non-empty, so blank values
        ' leave no empty lines. For example, closing C and name N with nothing else give C, break,
        ' N, break.
        If InStr(MailItem2.HTMLBody, "%ME%") > 0 Then
            Dim strOutput2 As String = Convert.ToString(MyRegistry.GetValue("UserClosing"))
            If strOutput2 <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserName"))
            If Convert.ToString(MyRegistry.GetValue("UserName")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserCompanyAddress"))
            If Convert.ToString(MyRegistry.GetValue("UserCompanyAddress")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserCompanyAddress2"))
            If Convert.ToString(MyRegistry.GetValue("UserCompanyAddress2")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserCompanyAddress3"))
            If Convert.ToString(MyRegistry.GetValue("UserCompanyAddress3")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserPhoneOffice"))
            If Convert.ToString(MyRegistry.GetValue("UserPhoneOffice")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserPhoneCell"))
            If Convert.ToString(MyRegistry.GetValue("UserPhoneCell")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If

            strOutput2 = strOutput2 & Convert.ToString(MyRegistry.GetValue("UserEmail1"))
            If Convert.ToString(MyRegistry.GetValue("UserEmail1")) <> "" Then
                strOutput2 = strOutput2 & "<br>"
            End If
            ' Every %ME% in the body gets the same assembled block.
            Dim strOutput As String = Replace(MailItem2.HTMLBody, "%ME%", strOutput2)
            MailItem2.HTMLBody = strOutput
        End If

        ' The wait form is removed before the mail window appears.
        WaitForm.Hide()
        WaitForm.Close()
        WaitForm.Dispose()
        Me.Hide()
        ' These checkboxes only ever turn the flags on, so when a box is unchecked, whatever the
        ' template carried is kept.
        If Me.DeliveryRequest.Checked Then

            MailItem2.OriginatorDeliveryReportRequested = True

        End If

        If Me.ReadReceipt.Checked Then

            MailItem2.ReadReceiptRequested = True

        End If
        System.IO.File.AppendAllText(path, String.Format("Log-- {0}{1}{2}", DateTime.Now, " New Email - " & TypeName(MailItem2), Environment.NewLine))

        ' The mail is only displayed, not sent; the user reviews it and sends it by hand.
        MailItem2.Display()


' Both early exits and the normal path arrive here. Every object reference is dropped, and the
' form is closed and disposed.
l:
        'Cleanup
        Folder1 = Nothing
        If TypeName(Firstname) <> "Nothing" Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Firstname)
        Firstname = Nothing
        Middlename = Nothing
        Lastname = Nothing
        Folder = Nothing
        DropDownFolder = Nothing
        CurrentMessage = Nothing
        MyRegistry = Nothing
        NavBarFolder = Nothing
        SelectedItem = Nothing
        DestinationToUser = Nothing
        MailItemContactItem = Nothing
        PostItem = Nothing
        TemplatePostItem = Nothing
        wordDoc = Nothing
        TemplateMailItem = Nothing
        TemplatePost = Nothing
        Folder1 = Nothing
        Close()
        MyBase.Dispose()
        Exit Sub

        MsgBox("Error: " & Err.Number & " - " & Err.Description & vbCr & "The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
        Resume l

    End Sub
    ''' <summary>
    ''' Cancels without building any mail, closing and disposing the form in the same way as the
    ''' cleanup path.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        hide()
        Close()
        MyBase.Dispose()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

    End Sub

    Private Sub EmailTemplates_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
