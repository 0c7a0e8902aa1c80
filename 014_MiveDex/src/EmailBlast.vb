' Sends templated email campaigns and creates campaign tasks for the items selected in the active
' Outlook explorer. Settings come from a per-user registry key. Templates and campaign steps are
' looked up in the "Drop Downs" subfolder of a folder found by the stored folder ID and store ID.
' The constructor fills the template list, Load fills the campaign list, and choosing a campaign
' or a spacing fills TemplatesView with one dated row per step, which the send and task buttons
' then read by column index. Sending copies a stored post item into a temporary .oft file, creates
' one mail per contact from it, replaces %TOKEN% placeholders with contact and sender fields, and
' defers delivery. Most methods use On Error Resume Next, so a failing statement is skipped and
' the method carries on.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
''' <summary>
''' The form's only fields are the two send-on-behalf values below. Every other input is read again
''' from the registry, the controls and Outlook inside each handler.
''' </summary>
Public Class EmailBlast

    ''' <summary>
    ''' Address chosen in the address-book picker in Button4_Click_1. When it is not empty, every
    ''' blast mail from CreateEmailBlast is sent on behalf of it and lists it as the reply address.
    ''' When it is empty, mails go out as the current user.
    ''' </summary>
    Private SendAsEmail As String = ""
    ''' <summary>
    ''' Display name of the same picker choice, set together with SendAsEmail.
    ''' </summary>
    Private SendAsName As String = ""

    ''' <summary>
    ''' Fills ComboBox1 with the distinct subjects of the 'Email Blast' items in the Drop Downs
    ''' folder. CreateEmailBlast later finds the chosen template by this exact subject.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' From here on any failing statement is skipped. A missing registry value or folder
        ' therefore leaves ComboBox1 empty instead of raising an error out of the constructor.
        On Error Resume Next

        Dim aFolder As Object

        ' CreateSubKey opens the per-user settings key and creates it when it is absent, so this
        ' line also works on a first run. Values that are not set come back as Nothing, and
        ' Convert.ToString turns Nothing into an empty string.
        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))
        Dim UserName As String = Convert.ToString(JalviLin.GetValue("UserName"))

        ' The folder is found by the entry ID and store ID kept in the settings. Its Drop Downs
        ' subfolder holds both the templates and the campaign steps.
        Dim SOFolder As Object = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)
        ComboBox1.Text = ""
        ' Restrict keeps only template records. Sorting by subject puts equal subjects next to
        ' each other, and the duplicate check in the loop depends on that.
        Dim items As Object = SOFolder.Folders("Drop Downs").Items.Restrict("[RecordType] = 'Email Blast'")
        items.sort("Subject")
        Dim lastSubject As String = ""


        ' A For Each loop is used here instead of a Do Until Loop as the Find Method works most of the time and the Find First, Find Next method stops working after you do a find next by querying the Next record when doing subsequent find method
        items.MoveFirst()
        For Each item In items

            ' After the sort, a comparison with the previous subject is enough to drop repeats.
            ' Example: the subjects Intro, Intro, Promo add only Intro and Promo.
            If lastSubject <> item.subject Then
                ComboBox1.Items.Add(item.subject)
            End If


            lastSubject = item.subject

        Next

        Me.Refresh()

        aFolder = Nothing
        SOFolder = Nothing

    End Sub

    ''' <summary>
    ''' Cancel button. It hides and closes the form without changing any setting or item.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
        Close()
    End Sub

    ''' <summary>
    ''' Fills ComboBox2 with the campaign names, which are the distinct, sorted first values of the
    ''' Product Group property on 'Email Blast' items that have one. Choosing an entry later
    ''' triggers ComboBox2_SelectedIndexChanged, which builds the step grid.
    ''' </summary>
    Private Sub EmailBlast_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        ' These are the same folder and store IDs that the constructor and the other handlers
        ' read.
        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))

        Dim SOFolder As Outlook.MAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)

        Dim filter As String = ""

        ' The > '' condition keeps only items whose Product Group is not empty, so blank campaign
        ' names never reach the list.
        filter = "[RecordType] = 'Email Blast' AND [Product Group] > ''"


        Dim items As Outlook.Items = SOFolder.Folders("Drop Downs").Items.Restrict(filter)
        items.Sort("Product Group")
        Dim LastType As String = ""

        ' A For Each loop is used here instead of a Do Until Loop as the Find Method works most of the time and the Find First, Find Next method stops working after you do a find next by querying the Next record when doing subsequent find method

        Dim xArray() As Object

        ' The SortedList orders the names, and because its keys must be unique it also removes
        ' duplicates before anything reaches the combo.
        Dim mySortedList As New SortedList(Of String, String)
        For Each item As Outlook.PostItem In items
            Dim found As Boolean = False
            ' Product Group is read as an array, and only its first element is used as the
            ' campaign name.
            xArray = item.UserProperties.Item("Product Group").Value


            ' This reads as (Count = 0) = False, which means the combo already has entries. In
            ' that case, names already present in the combo are not added to the list again.
            If ComboBox2.Items.Count = 0 = False Then

                For i = 0 To ComboBox2.Items.Count - 1

                    If xArray(0) = ComboBox2.Items.Item(i) Then
                        found = True
                    End If

                Next

                If found = True Then
                    found = False
                Else
                    ' Adding a key that is already in the list raises an error, which On Error
                    ' Resume Next skips, so each campaign name is kept once.
                    mySortedList.Add(xArray(0), "")
                End If


            Else
                ' Same duplicate handling as above. Example: the groups B, A, B leave the list
                ' holding A and B.
                mySortedList.Add(xArray(0), "")
            End If
            LastType = xArray(0)


        Next

        ' Keys come out in sorted order, so ComboBox2 shows the campaigns alphabetically.
        For i = 0 To mySortedList.Count - 1
            ComboBox2.Items.Add(mySortedList.Keys(i))
        Next

    End Sub

    ''' <summary>
    ''' Handles CreateEmailBlast. It sends the ComboBox1 template to every selected item, one mail
    ''' per contact, and fills placeholders from that contact and from the sender settings. Order of
    ''' steps: check the template, build the .oft file, ask for confirmation, loop and send, report
    ''' the count, then restore the auto-file setting and close the form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateEmailBlast.Click
        On Error Resume Next

        Dim aFolder As Object
        Dim aItem As Object

        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))
        Dim UserName As String = Convert.ToString(JalviLin.GetValue("UserName"))
        ' The original auto-file value is kept here so the Oops block can write it back after the
        ' run.
        Dim AutoFileSentEmails As String = Convert.ToString(JalviLin.GetValue("AutoFileSentEmails"))

        Dim TempLatePath As String

        ' Working folder under the roaming application data folder. The temporary template file is
        ' written here and read back later in this handler.
        TempLatePath = Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"

        Me.Hide()

        ' The selection is captured once. Its Count is used both in the confirmation prompt and in
        ' the final summary.
        Dim mySelections As Outlook.Selection = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection
        Dim rdoMail As Redemption.SafeMailItem
        Dim anEmail As Outlook.PostItem
        Dim thisEmail As Outlook.PostItem
        Dim MyEntryID As String
        ' The delivery start takes its date from MyDate and its time of day from MyTIme. Example:
        ' 5 March from MyDate and 09:30:00 from MyTIme give 5 March 09:30:00.
        Dim DeliveryDate As Date = New Date(MyDate.Value.Year, MyDate.Value.Month, MyDate.Value.Day, MyTIme.Value.Hour, MyTIme.Value.Minute, MyTIme.Value.Second)

        Dim SOFolder As Object = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)
        Dim DropDownFolder As Outlook.Folder = SOFolder.Folders("Drop Downs")

        ' When the setting is "1" and AutoFile is ticked, the setting is switched to "0" for the
        ' length of the run. The Oops block writes the saved value back on every path, including
        ' the normal end.
        If AutoFileSentEmails = "1" Then
            If AutoFile.Checked = True Then
                JalviLin.SetValue("AutoFileSentEmails", "0")
            End If
        End If

        ' An empty choice jumps straight to the cleanup at Oops, so no template file is written.
        If ComboBox1.SelectedItem = "" Then
            MsgBox("An invalid template was selected.  Please select a valid template and try again.", MsgBoxStyle.Information, "JalviLin")
            GoTo Oops
        Else
            ' Single quotes are doubled so the subject fits inside the quoted Find filter.
            ' Example: Bob's Offer becomes Bob''s Offer.
            Dim modTemplate As String = Replace(ComboBox1.SelectedItem, "'", "''")
            ' Find returns the first item whose subject matches exactly, or Nothing, which the
            ' check below handles.
            anEmail = DropDownFolder.Items.Find("[Subject] = '" + modTemplate + "'")
        End If

        ' The wait form is created after the first GoTo. When that GoTo is taken the variable
        ' stays Nothing, which is why the Oops block checks TypeName before it hides or closes the
        ' form.
        Dim myForm12 As New frmWait

        If anEmail Is Nothing Then
            MsgBox("The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
            GoTo Oops
        End If

        ' The stored template is a post item. It is copied through the wrapper object into a new
        ' post item, so the stored original is never changed.
        Dim SafeItem = CreateObject("JalviLinOMG.SafePostItem")
        SafeItem.Item = anEmail
        thisEmail = Globals.JalviLin_AddIn.Application.CreateItem(OlItemType.olPostItem)

        SafeItem.CopyTo(thisEmail)


        ' Saving gives the copy an EntryID. Reopening the copy by that ID gives the mail wrapper
        ' below the stored item.
        thisEmail.Save()
        MyEntryID = thisEmail.EntryID
        thisEmail = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(MyEntryID)
        rdoMail = CreateObject("JalviLinOMG.SafeMailItem")
        rdoMail.Item = thisEmail
        ' Setting the message class to IPM.Note lets the copy be saved as a mail template.
        ' CreateItemFromTemplate later turns that template into a MailItem.
        rdoMail.MessageClass = "IPM.Note"
        rdoMail.Save()
        ' Both tabs write the same file, %APPDATA%\JalviLin\MyEmailTemplate.oft, and each run
        ' overwrites the last one.
        rdoMail.SaveAs(TempLatePath + "\MyEmailTemplate.oft", OlSaveAsType.olTemplate)
        ' The temporary post copy is deleted once the .oft file exists. From here on only the file
        ' is used.
        thisEmail.Delete()
        thisEmail = Nothing

        Me.Hide()

        Dim Answer As Integer

        ' Any answer other than Yes skips the whole send loop and falls through to Oops, which
        ' still restores the setting and closes the form.
        Answer = MsgBox("You have selected " & mySelections.Count & " Contacts. Do you want to continue?" + vbCr + "Please Note that this may take a while." + Chr(13) + "Check with your Email provider for Blacklist rules.", MsgBoxStyle.YesNo, "JalviLin")

        If Answer = vbYes Then


            myForm12.Label1.Text = "Loading email template " & ComboBox1.SelectedItem
            myForm12.Show()
            myForm12.Refresh()

            ' counter counts mails sent without error, ProcessCount drives the progress label, and
            ' MaxCounter is the selection size shown in that label.
            Dim counter As Integer = 0
            Dim ProcessCount As Integer = 1
            Dim MaxCounter As Integer = mySelections.Count
            On Error Resume Next

            Dim objMailItem As Outlook.MailItem
            ' The template file is loaded once. Each contact gets a Copy of this item, so the
            ' placeholders in objMailItem stay untouched for the next contact.
            objMailItem = Globals.JalviLin_AddIn.Application.CreateItemFromTemplate(TempLatePath + "\MyEmailTemplate.oft")
            Dim rdoSession As Redemption.RDOSession
            rdoSession = CreateObject("JalviLinOMG.RDOSession")
            rdoSession.Logon()
            Dim rdoInbox As Redemption.RDOFolder
            rdoInbox = rdoSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
            Dim rdoFolder As Redemption.RDOItems
            rdoFolder = rdoInbox.Items
            Dim blastEmail As Outlook.MailItem


            For Each TmpObj In mySelections

                blastEmail = objMailItem.Copy()

                ' A send-on-behalf address picked in Button4_Click_1 is applied to every copy, and
                ' replies are directed to that address.
                If SendAsEmail <> "" Then
                    blastEmail.SentOnBehalfOfName = SendAsEmail
                    blastEmail.ReplyRecipients.Add(SendAsEmail)
                End If


                ' The body is taken again from the untouched master, so each contact starts from
                ' the original placeholders.
                blastEmail.HTMLBody = objMailItem.HTMLBody


                ' Recipients carried over from the template are removed starting at the last
                ' index, so removing one never shifts an index that is still to be removed.
                ' Example: with 3 recipients, indexes 3, 2 and 1 are removed in that order.
                If blastEmail.Recipients.Count > 0 Then
                    For y = blastEmail.Recipients.Count To 1 Step -1
                        blastEmail.Recipients.Remove(y)
                    Next
                End If

                ' In the Opportunities folder the selected items are opportunities, not contacts.
                ' The matching contact is looked up in Account Contacts by the opportunity's
                ' ContactID, and an opportunity with no ContactID gets no mail.
                If Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder.Name = "Opportunities" Then
                    If TmpObj.userproperties("ContactID").value <> "" Then
                        Dim contactid As String = TmpObj.userproperties("ContactID").value

                        TmpObj = Nothing

                        ' The ContactID has its quotes doubled for the same reason as the template
                        ' subject.
                        TmpObj = SOFolder.folders("Account Contacts").items.find("[ContactID] = '" + Replace(contactid, "'", "''") + "'")
                    Else
                        GoTo blah
                    End If
                End If

                Dim Email As String = TmpObj.Email1Address
                Dim Email2 As String = TmpObj.Email2Address

                ' A contact with no primary address gets no mail and is not counted. Only
                ' Email1Address is used as the recipient.
                If Email = "" Then

                    GoTo blah
                End If

                ' ProcessCount starts at 1 and rises only for contacts that reach this point, so
                ' skipped contacts do not move the progress label on.
                myForm12.Label1.Text = ProcessCount & " of " & MaxCounter & " Creating email for " & TmpObj.subject
                myForm12.Show()
                myForm12.Refresh()

                ' DoEvents lets the wait form repaint while the loop runs.
                System.Windows.Forms.Application.DoEvents()

                myForm12.TopMost = False

                ProcessCount = ProcessCount + 1


                ' Contact placeholders are filled only when a contact object is present, that is,
                ' when the Opportunities lookup did not come back empty.
                If TypeName(TmpObj) <> "Nothing" Then
                    ' Each placeholder is replaced only when it appears. Contact tokens take the
                    ' contact's job title, business address parts, phones, names, e-mail, company
                    ' and title. Example: Hello %FIRSTNAME% with FirstName Ann becomes Hello Ann.
                    If InStr(blastEmail.HTMLBody, "%JOBTITLE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%JOBTITLE%", TmpObj.JobTitle)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ADDRESS%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ADDRESS%", TmpObj.BusinessAddress)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%STREET%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%STREET%", TmpObj.BusinessAddressStreet)
                        blastEmail.HTMLBody = newstr
                    End If
                    If InStr(blastEmail.HTMLBody, "%CITY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%CITY%", TmpObj.BusinessAddressCity)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%STATE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%STATE%", TmpObj.BusinessAddressState)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%POSTALCODE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%POSTALCODE%", TmpObj.BusinessAddressPostalCode)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%PHONE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%PHONE%", TmpObj.BusinessTelephoneNumber)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MOBILE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MOBILE%", TmpObj.MobileTelephoneNumber)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%FIRSTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%FIRSTNAME%", TmpObj.FirstName)
                        blastEmail.HTMLBody = newstr
                    End If

                    ' The subject is a separate field from HTMLBody. Only %FIRSTNAME%, %LASTNAME%
                    ' and %COMPANY% are replaced there, so any other token in the subject stays as
                    ' typed.
                    If InStr(blastEmail.Subject, "%FIRSTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.Subject, "%FIRSTNAME%", TmpObj.FirstName)
                        blastEmail.Subject = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%EMAIL%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%EMAIL%", TmpObj.Email1Address)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%LASTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%LASTNAME%", TmpObj.LastName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.Subject, "%LASTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.Subject, "%LASTNAME%", TmpObj.LastName)
                        blastEmail.Subject = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ACCOUNTNAME%") > 0 Then

                        ' Account Name and Account Manager come from the contact's user
                        ' properties, not from built-in contact fields.
                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ACCOUNTNAME%", TmpObj.UserProperties("Account Name").Value)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ACCOUNTMANAGER%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ACCOUNTMANAGER%", TmpObj.UserProperties("Account Manager").Value)
                        blastEmail.HTMLBody = newstr
                    End If


                    If InStr(blastEmail.HTMLBody, "%COMPANY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%COMPANY%", TmpObj.CompanyName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.Subject, "%COMPANY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.Subject, "%COMPANY%", TmpObj.CompanyName)
                        blastEmail.Subject = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%TITLE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%TITLE%", TmpObj.Title)
                        blastEmail.HTMLBody = newstr
                    End If

                    ' The %MY...% tokens describe the sender. They are read from the settings key,
                    ' so they are the same for every contact, and a value that is not set becomes
                    ' an empty string.
                    If InStr(blastEmail.HTMLBody, "%MYPHONE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYPHONE%", Convert.ToString(JalviLin.GetValue("UserPhoneOffice")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYMOBILE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYMOBILE%", Convert.ToString(JalviLin.GetValue("UserPhoneCell")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYEMAIL%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYEMAIL%", Convert.ToString(JalviLin.GetValue("UserEmail1")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYSALUTATION%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYSALUTATION%", Convert.ToString(JalviLin.GetValue("UserSalutation")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYCLOSING%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYCLOSING%", Convert.ToString(JalviLin.GetValue("UserClosing")))
                        blastEmail.HTMLBody = newstr

                    End If

                    If InStr(blastEmail.HTMLBody, "%MYNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYNAME%", Convert.ToString(JalviLin.GetValue("UserName")))
                        blastEmail.HTMLBody = newstr

                    End If

                    If InStr(blastEmail.HTMLBody, "%MYCOMPANY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYCOMPANY%", Convert.ToString(JalviLin.GetValue("UserCompanyName")))
                        blastEmail.HTMLBody = newstr

                    End If
                End If

                ' The signature is built outside the contact check, so %ME% is filled even when
                ' the contact lookup gave nothing. Each profile field gets a line break only when
                ' it is not empty, so missing fields leave no blank lines. With closing "Regards",
                ' name "X" and the rest empty, the result is "Regards<br>X<br>".
                If InStr(blastEmail.HTMLBody, "%ME%") > 0 Then
                    Dim newsig As String = Convert.ToString(JalviLin.GetValue("UserClosing"))

                    If newsig <> "" Then
                        newsig = newsig & "<br>"
                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserName"))

                    If Convert.ToString(JalviLin.GetValue("UserName")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress2"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress2")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress3"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress3")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserPhoneOffice"))

                    If Convert.ToString(JalviLin.GetValue("UserPhoneOffice")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserPhoneCell"))

                    If Convert.ToString(JalviLin.GetValue("UserPhoneCell")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserEmail1"))

                    If Convert.ToString(JalviLin.GetValue("UserEmail1")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    Dim newstr As String = Replace(blastEmail.HTMLBody, "%ME%", newsig)
                    blastEmail.HTMLBody = newstr
                End If

                ' Read and delivery receipts are requested on each mail according to the two
                ' checkboxes.
                If ReadReceipt.Checked = True Then
                    blastEmail.ReadReceiptRequested = True
                End If

                If DeliveryRequest.Checked = True Then
                    blastEmail.OriginatorDeliveryReportRequested = True
                End If


                ' Each mail is held until its own deferred time, and the time then moves 3 seconds
                ' later for the next contact. Example: a start of 09:30:00 gives 09:30:00,
                ' 09:30:03, 09:30:06. Skipped contacts do not advance the time.
                blastEmail.DeferredDeliveryTime = DeliveryDate

                DeliveryDate = DateAdd("s", 3, DeliveryDate)

                ' The recipient is added only now, after the carried-over recipients were cleared.
                blastEmail.Recipients.Add(Email)
                ' A line with the current time and the subject, after placeholder replacement, is
                ' put in front of the contact's notes. The contact is then saved before the mail
                ' is sent.
                TmpObj.Body = Now & " Email " & blastEmail.Subject & " Sent." + Chr(13) & TmpObj.Body
                TmpObj.Save()
                blastEmail.Save()
                ' Clearing the error here means the Err.Number test after the send reflects only
                ' the send step, not failures skipped earlier in the loop.
                Err.Clear()

                'Check if we should send the email as yourself or someone else. This only works for sending as a sub mailbox account
                If CurrentEmail.Text <> "Current User" Then
                    ' A new session is logged on, and the store found under the key
                    ' Mapping.SelectedEmailProfile is opened. A new IPM.Note is created in that
                    ' store's Inbox, and the finished blast mail is copied into it.
                    Dim rdoSession2 As Redemption.IRDOSession
                    rdoSession2 = CreateObject("QuanoBexOMG.RDOSession")
                    rdoSession2.Logon()
                    Dim getstore As Object = rdoSession2.Stores(Mapping.SelectedEmailProfile)
                    Dim rdoInbox2 As Redemption.RDOFolder

                    rdoInbox2 = getstore.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)

                    'Create an RDO user folder for the copy
                    Dim rdoUserFolder As Redemption.RDOFolder
                    rdoUserFolder = rdoSession2.GetFolderFromID(rdoInbox2.EntryID, rdoInbox2.StoreID)
                    Dim rdoSendMail As Redemption.RDOMail = rdoUserFolder.Items.Add("IPM.Note")

                    'Copy the email to the user folder
                    rdoInbox2.Items.Add("IPM.Note")
                    ' The copy carries the filled body, the recipient, the receipt flags and the
                    ' deferred time set above.
                    rdoSession2.GetRDOObjectFromOutlookObject(blastEmail).CopyTo(rdoSendMail)

                    rdoSendMail.Send()

                Else
                    ' With Current User selected, the mail goes out from the default account.
                    blastEmail.Send()

                End If

                ' A failed send jumps past the counter, so the summary counts only successful
                ' sends.
                If Err.Number <> 0 Then
                    GoTo blah
                End If

                ' Only emails that were sent without an error are counted. This number feeds the
                ' summary below.
                counter = counter + 1

                blastEmail = Nothing

' Every skip path lands here and moves on to the next selected item.
blah:

            Next

            Me.Hide()

            ' The summary compares sent mails with the whole selection. The difference is made up
            ' of skipped and failed contacts.
            MsgBox(counter & " Emails Sent out of " & mySelections.Count & "." + Chr(13) + " Please Note: Contacts with no email address were skipped.", MsgBoxStyle.OkOnly, "JalviLin")

        End If

' Reached on every path: an empty or unknown template, an answer other than Yes, or a finished
' run.
Oops:
        ' Writes back the value read at the start, undoing the temporary switch made when AutoFile
        ' was ticked.
        JalviLin.SetValue("AutoFileSentEmails", AutoFileSentEmails)

        ' TypeName returns "Nothing" when the wait form was never created because an early GoTo
        ' jumped past its creation.
        If TypeName(myForm12) <> "Nothing" Then
            myForm12.Hide()
        End If
        If TypeName(myForm12) <> "Nothing" Then
            myForm12.Close()
        End If

        ' The COM references this handler holds are cleared before the form closes.
        aFolder = Nothing

        SafeItem = Nothing

        rdoMail = Nothing
        mySelections = Nothing
        thisEmail = Nothing
        DropDownFolder = Nothing

        aItem = Nothing

        anEmail = Nothing


        Me.Hide()
        Close()
    End Sub

    ''' <summary>
    ''' Rebuilds TemplatesView with one row per step of the chosen campaign. The columns are
    ''' Subject, planned date, the Other property and RecordType. Button3_Click_1 reads columns 0, 1
    ''' and 3 by index, so the column order must stay as it is.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        On Error Resume Next

        ' Clearing first means a new campaign choice replaces the grid instead of adding to it.
        TemplatesView.Rows.Clear()


        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))


        Dim SOFolder As Outlook.MAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)


        Dim myItems As Outlook.Items
        ' Campaign steps are Email Blast, Task and Appointment records whose Product Group equals
        ' the chosen campaign. Quotes in the campaign name are doubled for the filter.
        myItems = SOFolder.Folders("Drop Downs").Items.Restrict("([RecordType] = 'Email Blast' Or [RecordType] = 'Task' Or [RecordType] = 'Appointment') AND [Product Group] ='" + Replace(ComboBox2.Text, "'", "''") + "'")

        ' Sorting by the Other property sets the order of the steps, and therefore the order in
        ' which interval dates are given out.
        myItems.Sort("Other")
        Dim LastSchedule As String = ""

        ' A For Each loop is used here instead of a Do Until Loop as the Find Method works most of the time and the Find First, Find Next method stops working after you do a find next by querying the Next record when doing subsequent find method


        Dim ProcessCount As Integer

        ProcessCount = 1

        TemplatesView.ClearSelection()


        Dim Days As Integer = 0
        Dim Email As String = ""
        ' The date starts at the current time. Steps without a holiday date get the current time
        ' plus the running day count.
        Dim DeliveryDate As Date = DateAdd(DateInterval.Day, Days, Now)
        Dim strDayOf As String
        Dim strMonthOf As String


        ' The year is kept as a string. In Year + 1 the string is converted to a number, so the
        ' result is the following year, and that number is then joined into the date text.
        Dim Year As String = DateAndTime.Year(Now)
        For Each item As Outlook.PostItem In myItems

            ' A subject that contains a holiday name fixes the step to a set month and day at 8:00
            ' AM. When several names match, the last matching test wins. The date parsed in these
            ' blocks is replaced by the block after the list.
            If InStr(item.Subject, "July 4th") <> 0 Then

                strDayOf = "01"
                strMonthOf = "07"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "4th of July") <> 0 Then

                strDayOf = "01"
                strMonthOf = "07"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Independence Day") <> 0 Then

                strDayOf = "01"
                strMonthOf = "07"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Thanksgiving") <> 0 Then

                strDayOf = "20"
                strMonthOf = "11"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Christmas") <> 0 Then

                strDayOf = "20"
                strMonthOf = "12"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Hanukka") <> 0 Then

                strDayOf = "01"
                strMonthOf = "12"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If
            If InStr(item.Subject, "Memorial Day") <> 0 Then

                strDayOf = "23"
                strMonthOf = "05"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Labor Day") <> 0 Then

                strDayOf = "01"
                strMonthOf = "09"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "New Year's") <> 0 Then

                strDayOf = "27"
                strMonthOf = "12"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Halloween") <> 0 Then

                strDayOf = "25"
                strMonthOf = "10"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Columbus Day") <> 0 Then

                strDayOf = "05"
                strMonthOf = "10"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Veterans Day") <> 0 Then

                strDayOf = "06"
                strMonthOf = "11"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "President’s Day") <> 0 Then

                strDayOf = "18"
                strMonthOf = "02"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Martin Luther King") <> 0 Then

                strDayOf = "14"
                strMonthOf = "01"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Juneteenth") <> 0 Then

                strDayOf = "14"
                strMonthOf = "06"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            ' For holiday steps, the date goes into the current year unless that month and day
            ' have already passed, and otherwise into the next year. The same day counts as not
            ' passed. Example: on 10 March, Christmas (12/20) gives 20 December this year, and
            ' Martin Luther King (01/14) gives 14 January next year.
            If strMonthOf <> "" Then
                ' The month and day strings are converted to numbers for the comparison with
                ' Now.Month and Now.Day.
                If strMonthOf < Now.Month Or (strMonthOf = Now.Month And strDayOf < Now.Day) Then
                    ' The invariant culture makes the month/day/year text parse the same way on
                    ' any system locale.
                    DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year & " " & "8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If

            ProcessCount = ProcessCount + 1


            ' Days grows before the row is added, so here the first interval step already lies one
            ' step ahead. Example with Weekly: the steps Intro, Christmas, Follow-up get now + 7,
            ' 20 December and now + 21. Holiday steps still advance the count, and any other
            ' spacing text leaves Days at 0.
            Select Case cbSpacing.Text
                Case Is = "Weekly"
                    Days = Days + 7
                Case Is = "Monthly"
                    Days = Days + 30
                Case Is = "Quarterly"
                    Days = Days + 90
            End Select

            If strMonthOf = "" Then
                DeliveryDate = DateAdd(DateInterval.Day, Days, Now)
            End If

            TemplatesView.Rows.Add(item.Subject, DeliveryDate, item.UserProperties("Other").Value, item.UserProperties("RecordType").Value)
            ' Cleared after each row because the variable lives outside the loop. Without this,
            ' the next step would inherit the holiday date.
            strMonthOf = ""
        Next
        ' Under Mono the editor (EditOnEnter) reopens on row 0 empty after the refill; it takes the cell's text.
        TemplatesView.RefreshEdit()

    End Sub

    ''' <summary>
    ''' Closes the form without sending or creating anything.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        Close()
    End Sub

    ''' <summary>
    ''' Sends each campaign step in TemplatesView to the selected items, one mail per item per step,
    ''' each deferred to the date shown in the step's second column. Like CreateEmailBlast it turns
    ''' the stored post item into the temporary .oft file. It also asks for confirmation per step,
    ''' builds the To line from both contact addresses, and deletes the file at QuitSub.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Result As Integer
        Dim aFolder As Object
        Dim contact As Object
        Dim TmpObj As Object
        Dim rdoMail As Object
        Dim Name As String = ""
        On Error Resume Next

        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))
        Dim UserName As String = Convert.ToString(JalviLin.GetValue("UserName"))

        Dim TempLatePath As String
        Dim TempLateDir As String
        TempLatePath = Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        TempLateDir = Environment.GetEnvironmentVariable("APPDATA") + "\S"

        ' Without a campaign there are no steps to send, so the handler goes straight to the
        ' cleanup.
        If ComboBox2.SelectedItem = "" Then
            MsgBox("An invalid Campaign was selected.  Please select a valid Campaign and try again.", MsgBoxStyle.Information, "JalviLin")
            GoTo QuitSub
        End If


        Dim SOFolder As Outlook.MAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)
        Dim DropDownFolder As Outlook.MAPIFolder
        Dim TaskFolder As Outlook.Folder
        Dim thisForm As Object

        DropDownFolder = SOFolder.Folders("Drop Downs")
        TaskFolder = DropDownFolder.Parent

        Dim Counter As Integer = 0

        Dim MyEntryID As String
        Dim MyStoreID As String

        Dim anEmail As Outlook.PostItem
        Dim thisEmail As Outlook.PostItem

        Dim SafeItem

        Dim email1 As Object
        Dim email2 As Object

        Dim UserNamev As String


        ' The loop stops one row short of RowCount, so the grid's last row is left out.
        For Counter = 0 To TemplatesView.RowCount - 2


            ' Each step's template is found by the subject in the grid's first column, with quotes
            ' doubled for the filter.
            anEmail = DropDownFolder.Items.Find("[Subject] = '" & Replace(TemplatesView.Rows(Counter).Cells(0).Value, "'", "''") & "'")

            Dim myForm12 As New frmWait

            myForm12.Label1.Text = "Loading email template " & TemplatesView.Rows(Counter).Cells(0).Value
            myForm12.Show()
            myForm12.Refresh()
            ' An unknown step subject ends the whole run at QuitSub. Steps already sent stay sent.
            If anEmail Is Nothing Then
                MsgBox("The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
                GoTo QuitSub
            End If

            SafeItem = CreateObject("JalviLinOMG.SafePostItem")
            SafeItem.Item = anEmail
            thisEmail = Globals.JalviLin_AddIn.Application.CreateItem(OlItemType.olPostItem)

            SafeItem.CopyTo(thisEmail)

            thisEmail.Save()
            MyEntryID = thisEmail.EntryID
            thisEmail = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(MyEntryID)
            rdoMail = CreateObject("JalviLinOMG.SafeMailItem")
            rdoMail.Item = thisEmail
            rdoMail.MessageClass = "IPM.Note"
            rdoMail.Save()
            ' Every step overwrites the same template file before its mails are created.
            rdoMail.SaveAs(TempLatePath + "\MyEmailTemplate.oft", OlSaveAsType.olTemplate)
            thisEmail.Delete()
            Dim mySelections As Outlook.Selection = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection

            ' The prompt is repeated for every step, and any answer other than Yes ends the whole
            ' run at QuitSub.
            Result = MsgBox("You have selected " & mySelections.Count & " Contacts . Do You want to continue?", MsgBoxStyle.YesNo, "JalviLin")

            If Result <> vbYes Then
                GoTo QuitSub
            End If

            For Each TmpObj In mySelections
                Dim blastEmail As Outlook.MailItem
                ' A fresh mail is made from the template file for each selected item, and its
                ' subject is copied from the stored step.
                blastEmail = Globals.JalviLin_AddIn.Application.CreateItemFromTemplate(TempLatePath + "\MyEmailTemplate.oft")
                blastEmail.Subject = anEmail.Subject
                anEmail.Close(Outlook.OlInspectorClose.olDiscard)

                Name = ""
                MyEntryID = TmpObj.entryid
                MyStoreID = DropDownFolder.StoreID

                ' Only contact items, whose message class starts with IPM.Contact, supply
                ' addresses here.
                If Mid(TmpObj.MessageClass, 1, 11) = "IPM.Contact" Then
                    email1 = TmpObj.Email1Address
                    email2 = TmpObj.Email2Address

                End If

                UserNamev = Mapping.GetUserName

                If TmpObj.MessageClass = "IPM.Note" Then
                    TmpObj.Recipients.ResolveAll()
                    TmpObj.Mileage = TmpObj.Mileage
                End If


                Name = Name & ";" & email1 & ";" & email2


                blastEmail.To = Name

                Dim cnt As ContactItem

                ' TryCast gives Nothing for items that are not ContactItem, so contact
                ' placeholders are filled only for real contacts. %ME% below is filled for every
                ' item.
                cnt = TryCast(TmpObj, ContactItem)

                If TypeName(cnt) <> "Nothing" Then
                    If InStr(blastEmail.HTMLBody, "%JOBTITLE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%JOBTITLE%", cnt.JobTitle)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ADDRESS%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ADDRESS%", cnt.BusinessAddress)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%STREET%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%STREET%", cnt.BusinessAddressStreet)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%CITY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%CITY%", cnt.BusinessAddressCity)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%STATE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%STATE%", cnt.BusinessAddressState)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%POSTALCODE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%POSTALCODE%", cnt.BusinessAddressPostalCode)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%PHONE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%PHONE%", cnt.BusinessTelephoneNumber)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MOBILE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MOBILE%", cnt.MobileTelephoneNumber)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%FIRSTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%FIRSTNAME%", cnt.FirstName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%EMAIL%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%EMAIL%", cnt.Email1Address)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%LASTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%LASTNAME%", cnt.LastName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ACCOUNTMANAGER%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ACCOUNTMANAGER%", cnt.UserProperties("Account Manager").Value)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%COMPANY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%COMPANY%", cnt.CompanyName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%TITLE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%TITLE%", cnt.Title)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYPHONE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYPHONE%", Convert.ToString(JalviLin.GetValue("UserPhoneOffice")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYMOBILE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYMOBILE%", Convert.ToString(JalviLin.GetValue("UserPhoneCell")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYEMAIL%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYEMAIL%", Convert.ToString(JalviLin.GetValue("UserEmail1")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYSALUTATION%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYSALUTATION%", Convert.ToString(JalviLin.GetValue("UserSalutation")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYCLOSING%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYCLOSING%", Convert.ToString(JalviLin.GetValue("UserName")))
                        blastEmail.HTMLBody = newstr

                    End If

                    If InStr(blastEmail.HTMLBody, "%MYNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYCOMPANY%", Convert.ToString(JalviLin.GetValue("UserCompanyName")))
                        blastEmail.HTMLBody = newstr

                    End If
                End If

                ' The signature is built the same way as in CreateEmailBlast, with a line break
                ' after each profile field that is not empty.
                If InStr(blastEmail.HTMLBody, "%ME%") > 0 Then
                    Dim newsig As String = Convert.ToString(JalviLin.GetValue("UserClosing"))

                    If newsig <> "" Then
                        newsig = newsig & "<br>"
                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserName"))

                    If Convert.ToString(JalviLin.GetValue("UserName")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress2"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress2")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress3"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress3")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserPhoneOffice"))

                    If Convert.ToString(JalviLin.GetValue("UserPhoneOffice")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserPhoneCell"))

                    If Convert.ToString(JalviLin.GetValue("UserPhoneCell")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserEmail1"))

                    If Convert.ToString(JalviLin.GetValue("UserEmail1")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    Dim newstr As String = Replace(blastEmail.HTMLBody, "%ME%", newsig)
                    blastEmail.HTMLBody = newstr
                End If

                If ReadReceipt.Checked = True Then
                    blastEmail.ReadReceiptRequested = True
                End If

                If DeliveryReceipt.Checked = True Then
                    blastEmail.OriginatorDeliveryReportRequested = True
                End If
                ' The deferred time is the step's date as shown in the grid's second column, so
                ' each step goes out on its own planned day.
                blastEmail.DeferredDeliveryTime = TemplatesView.Rows(Counter).Cells(1).FormattedValue

                myForm12.Hide()
                myForm12.Close()
                myForm12.Dispose()

                ' With OpenEmails ticked, each mail is opened for review instead of being sent.
                If OpenEmails.Checked = True Then
                    blastEmail.Display()
                Else
                    blastEmail.Send()
                End If

            Next

        Next

        Me.Hide()

QuitSub:
        ' The temporary template file is deleted on the way out, whichever path led here.
        Kill(TempLatePath + "\MyEmailTemplate.oft")

        aFolder = Nothing
        anEmail = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(anEmail)
        SafeItem = Nothing
        DropDownFolder = Nothing
        contact = Nothing
        TmpObj = Nothing
        rdoMail = Nothing
        thisEmail = Nothing
        thisForm = Nothing

        Close()
        Me.Dispose()

        Exit Sub
Oops:
        MsgBox("Error: " & Err.Number & " - " & Err.Description & Chr(13) & "The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
        Resume QuitSub

    End Sub

    ''' <summary>
    ''' Sends each campaign step to the selected contacts like Button3_Click. It also applies the
    ''' auto-file switch and puts a log line in each contact's notes after the mail is sent or
    ''' displayed.
    ''' </summary>
    Private Sub bUTTON_CLICKold()


        Dim aFolder As Object
        Dim aItem As Object
        Dim thisForm As Object
        Dim rdoMail As Object
        Dim ResearchHandle As New Microsoft.Office.Interop.Word.Document

        On Error Resume Next

        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))
        Dim AutoFileSentEmails As String = Convert.ToString(JalviLin.GetValue("AutoFileSentEmails"))
        Dim UserName As String = Convert.ToString(JalviLin.GetValue("UserName"))


        Dim TempLatePath As String
        Dim TempLateDir As String
        TempLatePath = Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        TempLateDir = Environment.GetEnvironmentVariable("APPDATA") + "\S"

        If ComboBox2.SelectedItem = "" Then
            MsgBox("An invalid Campaign was selected.  Please select a valid Campaign and try again.", MsgBoxStyle.Information, "JalviLin")
            GoTo QuitSub
        End If


        Dim SOFolder As Outlook.MAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)
        Dim DropDownFolder As Outlook.MAPIFolder
        Dim TaskFolder As Outlook.Folder

        DropDownFolder = SOFolder.Folders("Drop Downs")
        TaskFolder = DropDownFolder.Parent

        Dim Counter As Integer = 0

        Dim MyEntryID As String
        Dim MyStoreID As String

        Dim contact As Outlook.ContactItem
        Dim anEmail As Outlook.PostItem
        Dim thisEmail As Outlook.PostItem

        Dim SafeItem

        Dim Name As String = ""
        Dim email1 As Object
        Dim email2 As Object

        Dim UserNamev As String

        ' Steps are taken in grid order and stop one row short of RowCount, as in Button3_Click.
        For Counter = 0 To TemplatesView.RowCount - 2
            Dim modTemplate As String = Replace(TemplatesView.Rows(Counter).Cells(0).Value, "'", "''")

            anEmail = DropDownFolder.Items.Find("[Subject] = '" + modTemplate + "'")

            Me.Hide()

            Dim myForm12 As New frmWait

            myForm12.Label1.Text = "Loading email template " & TemplatesView.Rows(Counter).Cells(0).Value
            myForm12.Show()
            myForm12.Refresh()
            ' The wait form is closed before the message, so the error box is not hidden behind
            ' it.
            If anEmail Is Nothing Then
                myForm12.Hide()
                myForm12.Close()
                MsgBox("The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
                GoTo QuitSub
            End If

            SafeItem = CreateObject("JalviLinOMG.SafePostItem")
            SafeItem.Item = anEmail
            thisEmail = Globals.JalviLin_AddIn.Application.CreateItem(OlItemType.olPostItem)

            SafeItem.CopyTo(thisEmail)

            thisEmail.Save()
            MyEntryID = thisEmail.EntryID
            thisEmail = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(MyEntryID)
            rdoMail = CreateObject("JalviLinOMG.SafeMailItem")
            rdoMail.Item = thisEmail
            rdoMail.MessageClass = "IPM.Note"
            rdoMail.Save()
            rdoMail.SaveAs(TempLatePath + "\MyEmailTemplate.oft", OlSaveAsType.olTemplate)
            thisEmail.Delete()

            ' When the setting is "1" and AutoFile is ticked, the setting is switched off for each
            ' step and written back at QuitSub.
            If AutoFileSentEmails = "1" Then
                If AutoFile.Checked = True Then
                    JalviLin.SetValue("AutoFileSentEmails", "0")
                End If
            End If

            Dim mySelections As Outlook.Selection = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection

            For Each contact In mySelections

                Dim blastEmail As Outlook.MailItem
                blastEmail = Globals.JalviLin_AddIn.Application.CreateItemFromTemplate(TempLatePath + "\MyEmailTemplate.oft")
                blastEmail.Subject = anEmail.Subject
                anEmail.Close(Outlook.OlInspectorClose.olDiscard)

                Name = ""
                MyEntryID = contact.EntryID
                MyStoreID = DropDownFolder.StoreID

                If Mid(contact.MessageClass, 1, 11) = "IPM.Contact" Then
                    email1 = contact.Email1Address
                    email2 = contact.Email2Address

                End If

                UserNamev = Mapping.GetUserName

                ' The To line gets the same leading empty entry as in Button3_Click.
                Name = Name & ";" & email1 & ";" & email2

                blastEmail.To = Name

                Dim cnt As ContactItem

                cnt = TryCast(contact, ContactItem)

                If TypeName(cnt) <> "Nothing" Then
                    If InStr(blastEmail.HTMLBody, "%JOBTITLE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%JOBTITLE%", cnt.JobTitle)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ADDRESS%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ADDRESS%", cnt.BusinessAddress)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%PHONE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%PHONE%", cnt.BusinessTelephoneNumber)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MOBILE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MOBILE%", cnt.MobileTelephoneNumber)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%FIRSTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%FIRSTNAME%", cnt.FirstName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%EMAIL%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%EMAIL%", cnt.Email1Address)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%LASTNAME%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%LASTNAME%", cnt.LastName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%ACCOUNTMANAGER%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%ACCOUNTMANAGER%", cnt.UserProperties("Account Manager").Value)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%COMPANY%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%COMPANY%", cnt.CompanyName)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%TITLE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%TITLE%", cnt.Title)
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYPHONE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYPHONE%", Convert.ToString(JalviLin.GetValue("UserPhoneOffice")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYMOBILE%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYMOBILE%", Convert.ToString(JalviLin.GetValue("UserPhoneCell")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYEMAIL%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYEMAIL%", Convert.ToString(JalviLin.GetValue("UserEmail1")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYSALUTATION%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYSALUTATION%", Convert.ToString(JalviLin.GetValue("UserSalutation")))
                        blastEmail.HTMLBody = newstr
                    End If

                    If InStr(blastEmail.HTMLBody, "%MYCLOSING%") > 0 Then

                        Dim newstr As String = Replace(blastEmail.HTMLBody, "%MYCLOSING%", Convert.ToString(JalviLin.GetValue("UserClosing")))
                        blastEmail.HTMLBody = newstr

                    End If
                End If

                If InStr(blastEmail.HTMLBody, "%ME%") > 0 Then
                    Dim newsig As String = Convert.ToString(JalviLin.GetValue("UserClosing"))

                    If newsig <> "" Then
                        newsig = newsig & "<br>"
                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserName"))

                    If Convert.ToString(JalviLin.GetValue("UserName")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress2"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress2")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserCompanyAddress3"))

                    If Convert.ToString(JalviLin.GetValue("UserCompanyAddress3")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserPhoneOffice"))

                    If Convert.ToString(JalviLin.GetValue("UserPhoneOffice")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserPhoneCell"))

                    If Convert.ToString(JalviLin.GetValue("UserPhoneCell")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    newsig = newsig & Convert.ToString(JalviLin.GetValue("UserEmail1"))

                    If Convert.ToString(JalviLin.GetValue("UserEmail1")) <> "" Then
                        newsig = newsig & "<br>"

                    End If
                    Dim newstr As String = Replace(blastEmail.HTMLBody, "%ME%", newsig)
                    blastEmail.HTMLBody = newstr
                End If

                If ReadReceipt.Checked = True Then
                    blastEmail.ReadReceiptRequested = True
                End If

                If DeliveryReceipt.Checked = True Then
                    blastEmail.OriginatorDeliveryReportRequested = True
                End If

                blastEmail.DeferredDeliveryTime = TemplatesView.Rows(Counter).Cells(1).FormattedValue


                myForm12.Hide()
                myForm12.Close()
                myForm12.Dispose()

                If OpenEmails.Checked = True Then
                    blastEmail.Display()
                Else
                    blastEmail.Send()
                End If

                'Insert log of email sent  into company name

                contact.Body = Now & "Campaign " & blastEmail.Subject & " Sent." + Chr(13) + contact.Body
                contact.Save()


                blastEmail = Nothing

            Next

        Next

        Me.Hide()

QuitSub:
        ' Restores the auto-file value read at the start, on every path that reaches QuitSub.
        JalviLin.SetValue("AutoFileSentEmails", AutoFileSentEmails)

        ' The temporary template file is removed here, as in Button3_Click.
        Kill(TempLatePath + "\MyEmailTemplate.oft")

        aFolder = Nothing
        anEmail = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(anEmail)
        SafeItem = Nothing
        DropDownFolder = Nothing
        aItem = Nothing
        contact = Nothing
        rdoMail = Nothing
        thisEmail = Nothing
        thisForm = Nothing

        Close()
        Me.Dispose()

        Exit Sub

Oops:
        MsgBox("Error: " & Err.Number & " - " & Err.Description & Chr(13) & "The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
        Resume QuitSub
    End Sub

    ''' <summary>
    ''' Handles Button3. It creates one task per campaign step for every selected contact that has
    ''' an e-mail address and a ContactID. Account fields are copied from the contact, and subject,
    ''' due date and type are taken from TemplatesView. Selected items are first reduced to entry
    ''' IDs, then each contact is reopened by ID while its tasks are added.
    ''' </summary>
    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim anEmail As Outlook.PostItem
        Dim SafeItem As Object
        Dim SOFolder As Outlook.Folder
        Dim rdoContact As Object
        Dim TmpObj As Object
        Dim aItem As Object
        Dim aFolder As Object
        Dim thisEmail As Outlook.PostItem
        Dim Name As String = ""
        Dim thisForm As Object
        Dim ResearchHandle As Microsoft.Office.Interop.Word.Document
        On Error Resume Next

        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))
        Dim AutoFileSentEmails As String = Convert.ToString(JalviLin.GetValue("AutoFileSentEmails"))
        Dim UserName As String = Convert.ToString(JalviLin.GetValue("UserName"))

        Dim TempLatePath As String
        TempLatePath = Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"

        ' Without a campaign the grid holds no steps, so the handler ends at QuitSub.
        If ComboBox2.SelectedItem = "" Then
            MsgBox("An invalid Campaign was selected.  Please select a valid Campaign and try again.", MsgBoxStyle.Information, "JalviLin")
            GoTo QuitSub
        End If

        Dim Counter As Integer = 0
        Dim myForm12 As New frmWait

        ' The wait form first shows the first step's subject and then switches to contact progress
        ' in the loop below.
        myForm12.Label1.Text = "Loading email template " & TemplatesView.Rows(Counter).Cells(0).Value
        myForm12.Show()
        myForm12.Refresh()

        SOFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)
        ' Tasks go into the Global Tasks folder, which sits under the same parent as the
        ' configured folder.
        Dim TaskFolder As Outlook.Folder = SOFolder.Parent
        TaskFolder = TaskFolder.Folders("Global Tasks")

        Dim mySelections As Outlook.Selection = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection
        Dim rdoSession As Redemption.RDOSession
        rdoSession = CreateObject("JalviLinOMG.RDOSession")
        ' One session is logged on here and reused for every contact below.
        rdoSession.Logon(, , , , , True)

        Dim ContactIDs As New List(Of String)
        Dim i As Integer

        ' Opportunity rows are swapped for their contact, as in CreateEmailBlast. Any item that is
        ' not a ContactItem after that is left out.
        For Each TmpObj In mySelections
            If Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder.Name = "Opportunities" Then
                If TmpObj.userproperties("ContactID").value <> "" Then
                    Dim contactid As String = TmpObj.userproperties("ContactID").value

                    TmpObj = Nothing

                    TmpObj = SOFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" + Replace(contactid, "'", "''") + "'")
                End If
            End If

            If TypeName(TmpObj) <> "ContactItem" Then
                Continue For
            End If

            ' Only entry IDs are kept, so the Outlook selection can be released before the long
            ' task loop starts.
            ContactIDs.Add(TmpObj.entryid)
        Next

        mySelections = Nothing

        i = 1
        For i = 0 To ContactIDs.Count - 1

            ' Each contact is reopened by its entry ID in the configured store, and items that do
            ' not reopen as contacts are skipped.
            TmpObj = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(ContactIDs(i), SOStoreid)

            If TypeName(TmpObj) <> "ContactItem" Then
                Continue For
            End If

            ' The progress label shows the loop index, the number of contacts and the contact's
            ' subject.
            myForm12.Label1.Text = i & " of " & ContactIDs.Count & " " & TmpObj.Subject
            myForm12.Show()
            myForm12.Refresh()
            System.Windows.Forms.Application.DoEvents()

            ' The contact is wrapped through the session, and its e-mail address is read from that
            ' wrapper rather than from the Outlook item.
            rdoContact = rdoSession.GetRDOObjectFromOutlookObject(TmpObj)
            rdoContact.UserProperties.AddDefaultFormProperties()

            ' Contacts with no e-mail address or no ContactID get no tasks.
            If TypeName(rdoContact.Email1Address) = "Nothing" Then
                Continue For
            End If

            If rdoContact.Email1Address = "" Then
                Continue For
            End If

            If TmpObj.UserProperties("ContactID").Value = "" Then
                Continue For
            End If

            ' Same step range as the send handlers: every grid row except the last.
            For Counter = 0 To TemplatesView.RowCount - 2

                ' Each step becomes an IPM.Task.JalviLinTask. The contact's account fields are
                ' copied onto it. Mileage holds the campaign name and BillingInformation holds the
                ' step's Type column.
                Dim newTask As Outlook.TaskItem = TaskFolder.Items.Add("IPM.Task.JalviLinTask")
                newTask.UserProperties("Account Name").Value = TmpObj.CompanyName
                newTask.UserProperties("AccountID").Value = TmpObj.UserProperties("AccountID").Value
                ' The contact name joins FirstName from the Outlook item with LastName from the
                ' wrapped contact, separated by a space.
                newTask.UserProperties("Contact Name").Value = TmpObj.FirstName & " " & rdoContact.LastName
                newTask.UserProperties("ContactID").Value = TmpObj.UserProperties("ContactID").Value
                newTask.UserProperties("Alignment").Value = TmpObj.UserProperties("Alignment").Value
                newTask.UserProperties("Account Manager").Value = TmpObj.UserProperties("Account Manager").Value
                newTask.UserProperties("Team").Value = TmpObj.UserProperties("Team").Value
                ' The subject and due date come from columns 0 and 1 of the step's grid row.
                newTask.Subject = TemplatesView.Rows(Counter).Cells(0).Value
                newTask.DueDate = TemplatesView.Rows(Counter).Cells(1).Value
                newTask.Mileage = ComboBox2.SelectedItem
                newTask.BillingInformation = TemplatesView.Rows(Counter).Cells(3).Value

                ' The two checkboxes are stored on the task as the text True in Inquiry ID and
                ' Inquiry Name. An unticked box leaves the property unset.
                If ReadReceipt.Checked = True Then
                    newTask.UserProperties("Inquiry ID").Value = "True"
                End If

                If DeliveryReceipt.Checked = True Then
                    newTask.UserProperties("Inquiry Name").Value = "True"
                End If

                Dim birthday As String
                Dim birthmonth As String
                ' The step date is kept as text. The birthday branch may replace it, and the
                ' recurrence start also uses it.
                Dim duedate As String = CDate(TemplatesView.Rows(Counter).Cells(1).Value)

                ' A step whose subject contains Birthday is due on the contact's birthday at 8:00
                ' AM. It goes into next year if the birth month is already past, and into the
                ' current year otherwise, including when the birth month is the current month.
                ' Example: a birthday of 5 March gives 3/5 of next year when run in June, and 3/5
                ' of this year when run in March.
                If InStr(newTask.Subject, "Birthday") <> 0 Then
                    birthday = TmpObj.Birthday.Day
                    birthmonth = TmpObj.Birthday.Month

                    If Now.Month > TmpObj.birthday.month Then
                        duedate = birthmonth & "/" & birthday & "/" & Now.Year + 1 & " 8:00 AM"
                    Else
                        duedate = birthmonth & "/" & birthday & "/" & Now.Year & " 8:00 AM"
                    End If

                    newTask.DueDate = duedate
                End If

                ' With RecurringCampaign ticked, the task repeats from its due date with no end
                ' date. The interval comes from RecurringType, and any other text leaves the
                ' pattern's type as Outlook created it.
                If RecurringCampaign.Checked = True Then
                    Dim myPattern As Outlook.RecurrencePattern = newTask.GetRecurrencePattern

                    Select Case RecurringType.Text
                        Case Is = "Daily"
                            myPattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursDaily
                        Case Is = "Weekly"
                            myPattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursWeekly
                        Case Is = "Monthly"
                            myPattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursMonthly
                        Case Is = "Yearly"
                            myPattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursYearly
                    End Select

                    myPattern.PatternStartDate = duedate
                    myPattern.NoEndDate = True
                End If

                ' Each task is saved as soon as it is filled in, so tasks made before a later
                ' failure remain in the folder.
                newTask.Save()
                newTask = Nothing
            Next

            TmpObj = Nothing
            rdoContact = Nothing
            ' DoEvents between contacts keeps the wait form painted.
            System.Windows.Forms.Application.DoEvents()
        Next

        myForm12.Hide()
        myForm12.Close()
        myForm12.Dispose()

        Me.Hide()

QuitSub:
        ' Any error still set at the end is shown to the user. Err holds the last error that On
        ' Error Resume Next skipped.
        If Err.Number <> 0 Then
            MsgBox(Err.Description)
        End If

        aItem = Nothing
        anEmail = Nothing
        SafeItem = Nothing
        SOFolder = Nothing
        rdoContact = Nothing
        TmpObj = Nothing
        aFolder = Nothing
        thisEmail = Nothing
        thisForm = Nothing

        Close()
        Me.Dispose()

        Exit Sub
Oops:
        Resume QuitSub

    End Sub

    ''' <summary>
    ''' Ticking the box selects every item in the active explorer view, so the send and task buttons
    ''' act on all of them. Unticking changes nothing.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectEmailAll.CheckedChanged
        On Error Resume Next

        If SelectEmailAll.Checked = True Then
            Globals.JalviLin_AddIn.Application.ActiveExplorer.SelectAllItems()

        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Same as SelectEmailAll: ticking selects every item in the current view, and unticking leaves
    ''' the selection as it is.
    ''' </summary>
    Private Sub SelectAlliteminCurrentView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectAlliteminCurrentView.CheckedChanged
        On Error Resume Next

        If SelectAlliteminCurrentView.Checked = True Then
            Globals.JalviLin_AddIn.Application.ActiveExplorer.SelectAllItems()

        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' RecurringType is visible only while RecurringCampaign is ticked. Button3_Click_1 reads it
    ''' only in that case.
    ''' </summary>
    Private Sub RecurringCampaign_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecurringCampaign.CheckedChanged
        On Error Resume Next

        If RecurringCampaign.Checked = True Then
            RecurringType.Visible = True
        Else
            RecurringType.Visible = False

        End If
    End Sub

    Private Sub RecurringType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecurringType.SelectedIndexChanged

    End Sub

    Private Sub ComboBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.MouseHover

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

    End Sub

    Private Sub ComboBox1_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectionChangeCommitted

    End Sub

    Private Sub ComboBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.MouseLeave

    End Sub


    ''' <summary>
    ''' Selects every item in the active explorer view.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next

        Globals.JalviLin_AddIn.Application.ActiveExplorer.SelectAllItems()

    End Sub

    ''' <summary>
    ''' Clicking the label selects every item in the active explorer view, like the select-all
    ''' boxes.
    ''' </summary>
    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

        On Error Resume Next

        Globals.JalviLin_AddIn.Application.ActiveExplorer.SelectAllItems()

    End Sub

    ''' <summary>
    ''' Lets the user pick a send-on-behalf user from the address book. The choice is kept in
    ''' SendAsName and SendAsEmail for CreateEmailBlast and shown in Label5.
    ''' </summary>
    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim callerNumber As String = ""
        Dim oRecipients As Object
        Dim MapiUtil As Object
        MapiUtil = CreateObject("JalviLinOMG.MAPIUtils")
        ' A failure to hand the session's MAPI object to the helper is ignored, and the address
        ' book call below then decides the outcome.
        Try
            MapiUtil.MAPIOBJECT = Globals.JalviLin_AddIn.Application.Session.MAPIOBJECT
        Catch
        End Try

        oRecipients = MapiUtil.AddressBook(, "Choose JalviLin User", True, True, 1, "User", , False)
        Try
            ' Only a Yes answer stores the first chosen recipient. No, Cancel or an empty choice
            ' keep the earlier values, and any error while reading the result is ignored.
            If oRecipients.Count > 0 Then
                Dim Result As Integer = MsgBox("You must have Send on Behalf of Rights for this user - " & oRecipients(1).Name & vbCr & "Do you want to continue?", MsgBoxStyle.YesNoCancel, "JalviLin")
                If Result = vbYes Then

                    SendAsName = oRecipients(1).Name
                    SendAsEmail = oRecipients(1).Address
                    Label5.Text = oRecipients(1).Name

                End If

            End If

        Catch

        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds TemplatesView the same way as the ComboBox2 handler, but adds the interval after
    ''' each row, so the first non-holiday step is dated now. Example with Weekly: the steps Intro,
    ''' Christmas, Follow-up get now, 20 December and now + 14. The interval is taken from
    ''' cbSpacing.Text.
    ''' </summary>
    Public Sub setdates(ByVal spacing As String)
        On Error Resume Next

        TemplatesView.Rows.Clear()


        Dim JalviLin As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey( _
        "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim EmailFolderID As String = Convert.ToString(JalviLin.GetValue("AccountProfileFolderID"))
        Dim SOStoreid As String = Convert.ToString(JalviLin.GetValue("JalviLinStoreID"))


        Dim SOFolder As Outlook.MAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(EmailFolderID, SOStoreid)


        Dim myItems As Outlook.Items
        ' Same step filter as the ComboBox2 handler: Email Blast, Task and Appointment records of
        ' the chosen campaign.
        myItems = SOFolder.Folders("Drop Downs").Items.Restrict("([RecordType] = 'Email Blast' Or [RecordType] = 'Task' Or [RecordType] = 'Appointment') AND [Product Group] ='" + Replace(ComboBox2.Text, "'", "''") + "'")

        myItems.Sort("Other")
        Dim LastSchedule As String = ""

        ' A For Each loop is used here instead of a Do Until Loop as the Find Method works most of the time and the Find First, Find Next method stops working after you do a find next by querying the Next record when doing subsequent find method


        Dim ProcessCount As Integer

        ProcessCount = 1

        TemplatesView.ClearSelection()


        Dim Days As Integer = 0
        Dim Email As String = ""
        Dim DeliveryDate As Date = DateAdd(DateInterval.Day, Days, Now)
        Dim strDayOf As String
        Dim strMonthOf As String


        Dim Year As String = DateAndTime.Year(Now)
        For Each item As Outlook.PostItem In myItems

            If InStr(item.Subject, "July 4th") <> 0 Then

                strDayOf = "01"
                strMonthOf = "07"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "4th of July") <> 0 Then

                strDayOf = "01"
                strMonthOf = "07"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Independence Day") <> 0 Then

                strDayOf = "01"
                strMonthOf = "07"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Thanksgiving") <> 0 Then

                strDayOf = "20"
                strMonthOf = "11"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Christmas") <> 0 Then

                strDayOf = "20"
                strMonthOf = "12"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Hanukka") <> 0 Then

                strDayOf = "01"
                strMonthOf = "12"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If
            If InStr(item.Subject, "Memorial Day") <> 0 Then

                strDayOf = "23"
                strMonthOf = "05"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Labor Day") <> 0 Then

                strDayOf = "01"
                strMonthOf = "09"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "New Year's") <> 0 Then

                strDayOf = "27"
                strMonthOf = "12"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Halloween") <> 0 Then

                strDayOf = "25"
                strMonthOf = "10"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Columbus Day") <> 0 Then

                strDayOf = "05"
                strMonthOf = "10"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Veterans Day") <> 0 Then

                strDayOf = "06"
                strMonthOf = "11"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "President’s Day") <> 0 Then

                strDayOf = "18"
                strMonthOf = "02"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Martin Luther King") <> 0 Then

                strDayOf = "14"
                strMonthOf = "01"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            If InStr(item.Subject, "Juneteenth") <> 0 Then

                strDayOf = "14"
                strMonthOf = "06"
                DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM")
            End If

            ' Holiday steps go into this year or the next, exactly as in the ComboBox2 handler.
            ' Example: on 1 July, Independence Day (07/01) stays in this year.
            If strMonthOf <> "" Then
                If strMonthOf < Now.Month Or (strMonthOf = Now.Month And strDayOf < Now.Day) Then
                    DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year + 1 & " " & "8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    DeliveryDate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & Year & " " & "8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If

            ProcessCount = ProcessCount + 1

            If strMonthOf = "" Then
                DeliveryDate = DateAdd(DateInterval.Day, Days, Now)
            End If

            TemplatesView.Rows.Add(item.Subject, DeliveryDate, item.UserProperties("Other").Value, item.UserProperties("RecordType").Value)
            ' Reset so the next step is not treated as a holiday.
            strMonthOf = ""

            ' The count grows after the row is added, and holiday steps still advance it. Example:
            ' with Monthly, a step following one holiday step is dated now + 60.
            Select Case cbSpacing.Text
                Case Is = "Weekly"
                    Days = Days + 7
                Case Is = "Monthly"
                    Days = Days + 30
                Case Is = "Quarterly"
                    Days = Days + 90
            End Select


        Next
        ' Under Mono the editor (EditOnEnter) reopens on row 0 empty after the refill; it takes the cell's text.
        TemplatesView.RefreshEdit()

    End Sub

    ''' <summary>
    ''' Without a chosen campaign there is nothing to reschedule, so the grid is left unchanged.
    ''' </summary>
    Private Sub cbSpacing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSpacing.SelectedIndexChanged

        On Error Resume Next

        If ComboBox2.Text = "" Then
            Exit Sub
        End If

        ' Rebuilds the grid so the planned dates follow the new spacing.
        setdates(cbSpacing.Text)
    End Sub

    ''' <summary>
    ''' Shows SelectStore modally and then copies Mapping.SelectedEmailProfile into CurrentEmail.
    ''' CreateEmailBlast sends through another store whenever that text is not Current User.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim myform As New SelectStore
        myform.ShowDialog()
        CurrentEmail.Text = Mapping.SelectedEmailProfile
        myform.Hide()
        myform.Close()

    End Sub
End Class
