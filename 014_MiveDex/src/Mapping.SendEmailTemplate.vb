' Builds and sends a personalised Outlook email from a stored campaign template for a single
' contact or lead. Settings are read from one per-user registry key. The contact is then located
' by its ContactID, and the template is found as a post whose subject is the campaign name. That
' post is turned into a mail item through a temporary .oft file, its placeholders are replaced
' with contact and sender values, and the mail is sent or displayed. Only after that succeeds is a
' note prepended to the contact's body.
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Data.SqlClient
Imports MetroFramework
Imports MadMilkman.Ini

Partial Module Mapping

    ''' <summary>
    ''' Sends the stored campaign template to one contact or lead and returns True once it is sent
    ''' or displayed. It returns False when the campaign name is empty, when the contact is in
    ''' neither folder, when no template has that name, or when the send or display fails.
    ''' </summary>
    Public Function SendEmailTemplate(ByVal mycampaign As String, ByVal contactid As String, ByVal Readrec As String, ByVal DeliveryRec As String, ByVal openme As Boolean) As Boolean
        Dim myfolder As Outlook.Folder
        Dim myPost As Outlook.PostItem
        Dim myPostItem As Object
        Dim var As Object
        Dim mycontact As Outlook.ContactItem
        Dim myNewPostitem As Outlook.PostItem
        Dim EntryID As Object
        Dim StoreID As Object
        Dim emailto As String
        Dim myMessage As Object

        ' The mail item produced from the temporary template; every placeholder replacement and
        ' the final send or display act on it.
        Dim MyEmailTemplate As Outlook.MailItem = Nothing
        Dim email As Object
        Dim email2 As Object
        emailto = ""



        ' From here on, a failing statement is skipped and execution continues with the next line.
        ' A failure of the final send or display step makes the function return False.
        On Error Resume Next
        Dim username As String
        ' CreateSubKey opens the key for writing and creates it when missing, so the reads below
        ' yield empty strings rather than failing on a first run. Convert.ToString turns a missing
        ' value (Nothing) into "".
        Dim Registrykey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profilekey As String = Convert.ToString(Registrykey.GetValue("AccountProfileFolderID"))
        Dim storekey As String = Convert.ToString(Registrykey.GetValue("SalesOutlookStoreID"))
        Dim myusername As String = Convert.ToString(Registrykey.GetValue("UserName"))
        ' The temporary .oft file is written to and deleted from this per-user folder; the name is
        ' fixed, so overlapping calls would share one file path.
        Dim myperm As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        ' Single quotes are doubled because both values are placed inside quoted Find filters
        ' below. The contact's note is written with the original, undoubled form.
        mycampaign = Replace(mycampaign, "'", "''")
        contactid = Replace(contactid, "'", "''")



        ' The empty check runs after quote doubling, which never turns a non-empty name into an
        ' empty one.
        If mycampaign = "" Then
            Registrykey.Close()
            Return False
        End If

        ' The profile folder is resolved from the stored folder and store IDs; the contact search
        ' and template search both hang off it.
        myfolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(profilekey, storekey)
        mycontact = myfolder.Folders("Account Contacts").Items.Find("[ContactID] ='" & contactid & "'")

        ' TypeName of a Nothing reference is the string "Nothing", so this detects a failed Find
        ' in the contacts folder and falls back to the Leads folder beside the profile folder.
        If TypeName(mycontact) = "Nothing" Then
            mycontact = myfolder.Parent.Folders("Leads").Items.Find("[ContactID] ='" & contactid & "'")
            ' Exit Function leaves the Boolean result at its default, False.
            If TypeName(mycontact) = "Nothing" Then Registrykey.Close() : Exit Function
        End If

        Dim firstcontact As Integer

        firstcontact = 0

        ' Templates are matched by exact subject, so the campaign name must equal the subject of a
        ' post in the Drop Downs folder.
        myPost = myfolder.Folders("Drop Downs").Items.Find("[Subject] = '" & mycampaign & "'")

        If myPost Is Nothing Then
            Registrykey.Close()
            Return False
        Else


            ' The stored post is wrapped in the COM object created from this ProgID, and its
            ' content is copied into a fresh post through that wrapper.
            myPostItem = CreateObject("SalesOutlookOMG.SafePostItem")
            myPostItem.Item = myPost


            myNewPostitem = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olPostItem)

            myPostItem.CopyTo(myNewPostitem)
            ' Saving gives the new post an EntryID; the item is then fetched again by that ID so
            ' the later steps work on the stored copy.
            myNewPostitem.Save()
            EntryID = myNewPostitem.EntryID
            myNewPostitem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(EntryID)

            myMessage = CreateObject("SalesOutlookOMG.SafeMailItem")
            myMessage.Item = myNewPostitem


            ' Changing the message class to IPM.Note and saving makes the copied post behave as a
            ' mail message, so it can be saved as a mail template.
            myMessage.MessageClass = "IPM.Note"
            myMessage.Save()


            ' The order matters: the template file is written, the temporary post is removed, the
            ' new mail is created from the file, and only then is the file deleted, because
            ' CreateItemFromTemplate needs the file to exist.
            myMessage.SaveAs(myperm & "\MyEmailTemplate.oft", Outlook.OlSaveAsType.olTemplate)
            myNewPostitem.Delete()

            MyEmailTemplate = Globals.SalesOutlook_AddIn.Application.CreateItemFromTemplate(myperm & "\MyEmailTemplate.oft")
            Kill(myperm & "\MyEmailTemplate.oft")
            ' The subject is taken from the stored post, which equals the campaign name, so
            ' subject placeholders below work on that text.
            MyEmailTemplate.Subject = myPost.Subject

            myPost.Close(Outlook.OlInspectorClose.olDiscard)
            emailto = ""
            EntryID = mycontact.EntryID
            StoreID = myfolder.StoreID

            ' Comparing the first 11 characters also accepts derived classes such as
            ' IPM.Contact.Something; for other classes email and email2 stay Nothing and
            ' concatenate as empty text.
            If Mid(mycontact.MessageClass, 1, 11) = "IPM.Contact" Then
                email = mycontact.Email1Address
                email2 = mycontact.Email2Address
            End If

            username = GetUserName()
            If mycontact.MessageClass = "IPM.Note" Then CObj(mycontact).Recipients.ResolveAll()

            emailto = emailto & ";" & email & ";" & email2
            MyEmailTemplate.To = emailto
            If TypeName(mycontact) <> "Nothing" Then

                ' Each placeholder is replaced everywhere it occurs only when present. The
                ' surrounding percent signs keep similar tokens apart, so %TITLE% never matches
                ' inside %JOBTITLE%, and %EMAIL% never matches inside %MYEMAIL%.
                If InStr(MyEmailTemplate.HTMLBody, "%JOBTITLE%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%JOBTITLE%", mycontact.JobTitle)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%ADDRESS%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%ADDRESS%", mycontact.BusinessAddress)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%STREET%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%STREET%", mycontact.BusinessAddressStreet)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%CITY%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%CITY%", mycontact.BusinessAddressCity)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%STATE%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%STATE%", mycontact.BusinessAddressState)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%POSTALCODE%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%POSTALCODE%", mycontact.BusinessAddressPostalCode)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%PHONE%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%PHONE%", mycontact.BusinessTelephoneNumber)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%MOBILE%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%MOBILE%", mycontact.MobileTelephoneNumber)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%FIRSTNAME%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%FIRSTNAME%", mycontact.FirstName)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%LASTNAME%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%LASTNAME%", mycontact.LastName)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                ' Only %FIRSTNAME%, %LASTNAME% and %COMPANY% are filled in the subject; other
                ' tokens there remain as written.
                If InStr(MyEmailTemplate.Subject, "%FIRSTNAME%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.Subject, "%FIRSTNAME%", mycontact.FirstName)
                    MyEmailTemplate.Subject = mystring
                End If
                If InStr(MyEmailTemplate.Subject, "%LASTNAME%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.Subject, "%LASTNAME%", mycontact.LastName)
                    MyEmailTemplate.Subject = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%EMAIL%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%EMAIL%", mycontact.Email1Address)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%ACCOUNTMANAGER%") > 0 Then
                    ' The value comes from the contact's user property named Account Manager and
                    ' is converted to text with CStr.
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%ACCOUNTMANAGER%", CStr(mycontact.UserProperties.Item("Account Manager").Value))
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%COMPANY%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%COMPANY%", mycontact.CompanyName)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.Subject, "%COMPANY%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.Subject, "%COMPANY%", mycontact.CompanyName)
                    MyEmailTemplate.Subject = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%TITLE%") > 0 Then
                    Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%TITLE%", mycontact.Title)
                    MyEmailTemplate.HTMLBody = mystring
                End If

            Else
                ' In this branch both name tokens are filled with the To line built above.
                If InStr(MyEmailTemplate.HTMLBody, "%LASTNAME%") > 0 Then
                    Dim mystring As String = Replace(MyEmailTemplate.HTMLBody, "%LASTNAME%", MyEmailTemplate.To)
                    MyEmailTemplate.HTMLBody = mystring
                End If
                If InStr(MyEmailTemplate.HTMLBody, "%FIRSTNAME%") > 0 Then
                    Dim mystring As String = Replace(MyEmailTemplate.HTMLBody, "%FIRSTNAME%", MyEmailTemplate.To)
                    MyEmailTemplate.HTMLBody = mystring
                End If
            End If

            ' The sender's own details come from the same registry key as the settings, so they
            ' apply to every recipient alike.
            If InStr(MyEmailTemplate.HTMLBody, "%MYPHONE%") > 0 Then
                Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%MYPHONE%", Convert.ToString(Registrykey.GetValue("UserPhoneOffice")))
                MyEmailTemplate.HTMLBody = mystring
            End If

            If InStr(MyEmailTemplate.HTMLBody, "%MYMOBILE%") > 0 Then
                Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%MYMOBILE%", Convert.ToString(Registrykey.GetValue("UserPhoneCell")))
                MyEmailTemplate.HTMLBody = mystring
            End If
            If InStr(MyEmailTemplate.HTMLBody, "%MYEMAIL%") > 0 Then
                Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%MYEMAIL%", Convert.ToString(Registrykey.GetValue("UserEmail1")))
                MyEmailTemplate.HTMLBody = mystring
            End If
            If InStr(MyEmailTemplate.HTMLBody, "%MYSALUTATION%") > 0 Then
                Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%MYSALUTATION%", Convert.ToString(Registrykey.GetValue("UserSalutation")))
                MyEmailTemplate.HTMLBody = mystring
            End If
            If InStr(MyEmailTemplate.HTMLBody, "%MYCLOSING%") > 0 Then
                Dim mystring = Replace(MyEmailTemplate.HTMLBody, "%MYCLOSING%", Convert.ToString(Registrykey.GetValue("UserClosing")))
                MyEmailTemplate.HTMLBody = mystring
            End If
            ' %ME% becomes a signature block. Each non-empty value is followed by an HTML line break,
            ' and empty values are skipped with no separator. For example, with only UserClosing
            ' and UserName set, the result is closing, break, name, break.
            If InStr(MyEmailTemplate.HTMLBody, "%ME%") > 0 Then

                ' The closing is placed before the name, and each later part follows in a fixed
                ' order: name, three address lines, office phone, cell phone, email.
                Dim mystring As String = Convert.ToString(Registrykey.GetValue("UserClosing"))
                If mystring <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserName"))
                If Convert.ToString(Registrykey.GetValue("UserName")) <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserCompanyAddress"))
                If Convert.ToString(Registrykey.GetValue("UserCompanyAddress")) <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserCompanyAddress2"))
                If Convert.ToString(Registrykey.GetValue("UserCompanyAddress2")) <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserCompanyAddress3"))
                If Convert.ToString(Registrykey.GetValue("UserCompanyAddress3")) <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserPhoneOffice"))
                If Convert.ToString(Registrykey.GetValue("UserPhoneOffice")) <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserPhoneCell"))
                If Convert.ToString(Registrykey.GetValue("UserPhoneCell")) <> "" Then mystring = mystring & "<br>"
                mystring = mystring & Convert.ToString(Registrykey.GetValue("UserEmail1"))
                If Convert.ToString(Registrykey.GetValue("UserEmail1")) <> "" Then mystring = mystring & "<br>"

                mystring = Replace(MyEmailTemplate.HTMLBody, "%ME%", mystring)
                MyEmailTemplate.HTMLBody = mystring
            End If
            ' Only the exact string "True" switches the receipt on; "true", "1" or "" leave it
            ' off.
            If Readrec = "True" Then
                MyEmailTemplate.ReadReceiptRequested = True
            End If
            If DeliveryRec = "True" Then
                MyEmailTemplate.OriginatorDeliveryReportRequested = True
            End If
            ' Errors skipped earlier under Resume Next are cleared here, so only a failure in
            ' Display or Send turns the result into False.
            Err.Clear()
            ' With openme True the mail is shown for editing instead of sent, and that still
            ' counts as success.
            If openme = True Then
                MyEmailTemplate.Display()

            Else
                MyEmailTemplate.Send()

            End If
            If Err.Number <> 0 Then
                Registrykey.Close()
                Return False
            End If
            ' The note is saved only once the email has been sent or displayed.
            If InStr(mycontact.MessageClass, "IPM.Contact") > 0 Then
                ' The doubled quotes are undone for the note, so a campaign named Bob's Sale is
                ' recorded as Bob's Sale and not Bob''s Sale. The timestamp appears twice and the
                ' user name is the registry value, not the one from GetUserName.
                mycontact.Body = Now & " Email Campaign '" & Replace(mycampaign, "''", "'") & "' was sent. " & Now & "-" & myusername & vbCr & mycontact.Body
                mycontact.Save()
            End If
            ' The COM references are released before returning, and the registry key is closed on
            ' this path as on every earlier return.
            MyEmailTemplate = Nothing
            var = Nothing
            myPost = Nothing
            myPostItem = Nothing
            myfolder = Nothing
            username = Nothing
            mycontact = Nothing
            myMessage = Nothing
            myNewPostitem = Nothing
            var = Nothing
            Registrykey.Close()
            Return True
        End If

    End Function


End Module
