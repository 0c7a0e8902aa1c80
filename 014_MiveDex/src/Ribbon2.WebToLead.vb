' Turns the email open in the active Outlook inspector into a new lead contact. The account folder
' ID, store ID and user name come from the registry. A new "IPM.Contact.Lead" item is added to the
' Leads folder beside that account folder. When the "Drop Downs" folder holds records of type
' Web2Lead, each record's Web2Lead1 to Web2Lead14 user properties give the labels to search the
' body for. Otherwise a fixed set of label texts is searched. Option Strict Off lets the
' late-bound calls on Object values, such as folders, items and UserProperties, compile.
Option Strict Off
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon
Imports MiveDex.RibbonHelper
Imports Microsoft.Win32

Partial Public Class Ribbon2

    ''' <summary>
    ''' Builds one contact item, t, fills it from the email body, derives missing name, web page and
    ''' company values, and displays it for the user. The item is not saved here.
    ''' </summary>
    Private Sub ConvertEmail2LeadButton()
        ' Any runtime error skips to the next statement, so a missing folder, property or label
        ' leaves the affected fields unset instead of stopping the conversion.
        On Error Resume Next
        Dim evt As Outlook.MailItem
        Dim lookupRecord As Object, myFolder As Object, o As Object, evtItem As Object
        Dim recordExists As Boolean, done As Boolean
        Dim evtBody As String, lstring As String
        Dim leadSourceHolder, leadSourceEnd As Integer
        Dim fieldHolder1, fieldHolder2, fieldHolder3, fieldHolder4, fieldHolder5, fieldHolder6, fieldHolder7, fieldHolder8, fieldHolder9, fieldHolder10, fieldHolder11, fieldHolder12, fieldHolder13, fieldHolder14, fieldHolder15 As Integer
        Dim endHolder1, endHolder2, endHolder3, endHolder4, endHolder5, endHolder6, endHolder7, endHolder8, endHolder9, endHolder10, endHolder11, endHolder12, endHolder13, endHolder14, endHolder15 As Integer
        Dim fullName, firstName, lastName, title, email, phone, Company, street, city, State, Zip, country, website As String

        Dim waitstring As String
        waitstring = "Creating Lead... Please Wait:"

        ' The wait form is shown first, and DoEvents lets it paint, because the parsing that
        ' follows runs on the UI thread and would otherwise block the repaint.
        Dim frm As New frmWait
        frm.Label1.Text = waitstring
        frm.Label1.Refresh()
        frm.Show()
        Application.DoEvents()

        Dim AccountProfileFolderID As String
        Dim JalviLinStoreID As String
        Dim UserName As String
        Dim reg As RegistryKey
        ' Requires an inspector window to be open; its current item is the email that gets parsed.
        evt = Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem
        ' CreateSubKey opens the key under HKCU, or creates it when absent. A missing value then
        ' comes back as Nothing, which Convert.ToString turns into an empty string.
        reg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        AccountProfileFolderID = Convert.ToString(reg.GetValue("AccountProfileFolderID"))
        JalviLinStoreID = Convert.ToString(reg.GetValue("JalviLinStoreID"))
        UserName = Convert.ToString(reg.GetValue("UserName"))

        myFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileFolderID, JalviLinStoreID)

        Dim t As Outlook.ContactItem
        ' The lead is created before any parsing, in the "Leads" folder that shares a parent with
        ' the account profile folder, so every later branch writes into this one item.
        t = myFolder.parent.folders("Leads").Items.Add("IPM.Contact.Lead")

        ' Restrict keeps only the Drop Downs items whose RecordType property equals 'Web2Lead'.
        ' Each kept record is a template whose user properties name the labels expected in the
        ' email.
        o = myFolder.folders("Drop Downs").Items.Restrict("[RecordType] = 'Web2Lead'")
        myFolder.sort("Subject")

        ' OrElse short-circuits, so Count is read only when the Restrict result is an object.
        If TypeName(o) = "Nothing" OrElse o.Count = 0 Then
            recordExists = False
        Else
            recordExists = True
        End If

        If (recordExists) Then
            Dim i As Integer, p As Object, propSub As Object, propValue As String, propLabel As String, labelPos As Object
            Dim n As Integer
            Dim bodyOffset As Object

            n = o.Count
            ' Every template parses the same email into the same contact, so a field matched by a
            ' later template overwrites the value an earlier one set.
            For i = 1 To n
                lookupRecord = o(i)
                evtItem = evt

                If (recordExists) Then
                    p = o(i).Subject 'for web2leads
                    evtBody = lookupRecord.Body 'for web2leads
                    propValue = evtItem.Body
                    ' Puts a "%%" marker before each non-empty label so the label can start a line
                    ' of its own once the markers become line breaks.
                    For idx As Integer = 1 To 14
                        propLabel = ""

                        propLabel = o(i).UserProperties("Web2Lead" & idx).Value
                        If (propLabel <> "") Then
                            propValue = Replace(propValue, propLabel, "%%" & propLabel)
                        End If

                    Next
                    propValue = Replace(propValue, vbCrLf, " ")
                    propValue = Replace(propValue, "%%", vbCrLf)

                    done = False
                    bodyOffset = 1
                    For i2 As Integer = 1 To 14
                        propLabel = o(i).UserProperties("Web2Lead" & i2).Value


                        ' Runs on each of the 14 passes but always writes the same value. An empty
                        ' "Other" value matches any subject, because InStr returns 1 for an empty
                        ' search string.
                        If (InStr(evtItem.Subject, o(i).UserProperties("Other").Value) > 0) Then
                            t.UserProperties("Lead Source").Value = o(i).UserProperties("Other").Value
                        End If

                        'ignore blank fields
                        If ((propLabel <> "")) Then


                            ' Only the first occurrence of the label in the reformatted body is
                            ' used.
                            labelPos = InStr(1, propValue, propLabel)
                            If (labelPos > 0) Then
                                propSub = ""

                                ' The value starts one character past the label, or two for rich
                                ' text, and ends before the next Chr(13). Example, plain text:
                                ' CRLF "Name: Ann " CRLF with label "Name:" at 3 (length 5). The
                                ' start is 9, the Chr(13) is at 13, and the length is 13-5-3-1=4,
                                ' which gives "Ann ". The Trim at assignment removes the space.
                                If (evtItem.BodyFormat = Outlook.OlBodyFormat.olFormatRichText) Then
                                    propSub = Mid(propValue, labelPos + Len(propLabel) + 2, InStr(labelPos + Len(propLabel) + 1, propValue, Chr(13), vbBinaryCompare) - Len(propLabel) - labelPos - 2)
                                Else
                                    propSub = Mid(propValue, labelPos + Len(propLabel) + 1, InStr(labelPos + Len(propLabel) + 1, propValue, Chr(13), vbBinaryCompare) - Len(propLabel) - labelPos - 1)
                                End If

                                ' Tabs are dropped so tab-aligned form layouts don't leave padding
                                ' in the value. Spaces are handled by the Trim at each assignment.
                                propSub = Replace(propSub, vbTab, "")

                                If (propSub <> "") Then
                                    Select Case ("Web2Lead" & i2)
                                        Case "Web2Lead1" 'full name
                                            t.FullName = Trim(propSub)
                                        Case "Web2Lead2" 'Email Address
                                            t.Email1AddressType = "SMTP"
                                            t.Email1Address = Trim(propSub)
                                            If (t.FullName <> "" And t.Email1Address <> "") Then
                                                t.Email1DisplayName = t.FullName & " (" & t.Email1Address & ")"
                                            End If
                                        Case "Web2Lead3" 'Account Name
                                            t.CompanyName = Trim(propSub)
                                            t.UserProperties("Account Name").Value = Trim(propSub)
                                        Case "Web2Lead4" 'Phone
                                            t.BusinessTelephoneNumber = Trim(propSub)
                                        Case "Web2Lead5" 'Business Street
                                            t.BusinessAddressStreet = Trim(propSub)
                                        Case "Web2Lead6" 'City
                                            t.BusinessAddressCity = Trim(propSub)
                                        Case "Web2Lead7" 'State
                                            t.BusinessAddressState = Trim(propSub)
                                        Case "Web2Lead8" 'Zip Code
                                            t.BusinessAddressPostalCode = Trim(propSub)
                                        Case "Web2Lead9" 'Country
                                            t.BusinessAddressCountry = Trim(propSub)
                                        Case "Web2Lead10" 'Web Page
                                            t.WebPage = Trim(propSub)
                                        Case "Web2Lead11" 'Job Title
                                            t.JobTitle = Trim(propSub)
                                        Case "Web2Lead12" 'First Name
                                            t.FirstName = Trim(propSub)
                                        Case "Web2Lead13" 'Last Name
                                            t.LastName = Trim(propSub)
                                        Case "Web2Lead14" 'Lead Source

                                            ' A "Lead Source" label in the body overrides the
                                            ' value that the subject match set.
                                            t.UserProperties("Lead Source").Value = Trim(propSub)

                                    End Select
                                End If
                            End If


                        End If

                    Next

                Else
                    'for all others besides web leads
                    p = o(i).Subject
                    ' Every line break (CRLF, CR or LF) becomes a token first. A double token,
                    ' meaning a blank line, collapses to a single CR, and the rest become CR, so
                    ' each value ends at one Chr(13).
                    evtBody = lookupRecord.Body 'for web2leads
                    propValue = evtItem.body
                    Dim htmlbody As String
                    Dim rtfbody As String

                    rtfbody = evtItem.rtfbody
                    htmlbody = evtItem.htmlbody
                    propValue = Replace(propValue, vbCrLf, "***NEWLINE***")
                    propValue = Replace(propValue, vbCr, "***NEWLINE***")
                    propValue = Replace(propValue, vbLf, "***NEWLINE***")
                    propValue = Replace(propValue, vbCr, "***NEWLINE***")
                    propValue = Replace(propValue, "***NEWLINE******NEWLINE***", vbCr)
                    propValue = Replace(propValue, "***NEWLINE***", vbCr)

                    ' The trailing "[" makes sure the value after the last label has a terminator
                    ' for the search on "[" below.
                    propValue = propValue & "["

                    done = False
                    bodyOffset = 1


                    For i2 As Integer = 1 To 14
                        propLabel = o(i).UserProperties("Web2Lead" & i2).Value

                        If (propLabel <> "") Then

                            labelPos = InStr(1, propValue, propLabel)
                            ' Every occurrence of each label is wrapped as "[label]". A value then
                            ' runs from just past a label to the next "[", whatever line breaks
                            ' lie between.
                            propValue = propValue.Replace(propLabel, "[" & propLabel & "]")

                        End If
                    Next

                    For i2 As Integer = 1 To 14
                        propLabel = o(i).UserProperties("Web2Lead" & i2).Value


                        'ignore blank fields
                        If ((propLabel <> "")) Then


                            labelPos = InStr(1, propValue, propLabel)
                            If (labelPos > 0) Then
                                propSub = ""
                                If (evtItem.BodyFormat = Outlook.OlBodyFormat.olFormatRichText) Then
                                    propSub = Mid(propValue, labelPos + Len(propLabel) + 2, InStr(labelPos + Len(propLabel) + 1, propValue, Chr(13), vbBinaryCompare) - Len(propLabel) - labelPos - 2)
                                Else
                                    propSub = Mid(propValue, labelPos + Len(propLabel) + 1, InStr(labelPos + Len(propLabel) + 1, propValue, Chr(13), vbBinaryCompare) - Len(propLabel) - labelPos - 1)
                                End If
                                Dim PropMyValue As String
                                ' labelPos points at the label inside the brackets, so
                                ' labelPos+Len lands on "]". Adding 2 skips the "]" and one more
                                ' character, usually a space.
                                PropMyValue = Mid(propValue, labelPos + Len(propLabel) + 2)
                                Dim tmp As Integer
                                ' tmp is never 0 here, because the "[" appended above always
                                ' follows the label.
                                tmp = InStr(PropMyValue, "[", vbBinaryCompare)

                                propSub = Mid(PropMyValue, 1, tmp - 1)
                                propSub = Replace(propSub, vbTab, "")
                                propSub = Replace(propSub, vbCrLf, "")
                                propSub = Replace(propSub, vbCr, "")
                                propSub = Replace(propSub, vbCr, "")
                                propSub = Replace(propSub, vbLf, "")
                                propSub = Trim(propSub)
                                If (InStr(propSub, "@", vbBinaryCompare) > 0) Then
                                    tmp = InStr(propSub, "<", vbBinaryCompare)

                                    If (tmp > 0) Then
                                        propSub = Mid(propSub, 1, tmp - 1)
                                    End If
                                End If


                                ' The lead source falls back to the email subject when the
                                ' template's own subject is empty. Otherwise the template subject
                                ' is used, but only if no lead source has been set yet.
                                If (p = "") Then
                                    t.UserProperties("Lead Source").Value = evt.Subject
                                Else
                                    If (t.UserProperties("Lead Source").Value = "") Then
                                        t.UserProperties("Lead Source").Value = p
                                    End If
                                End If

                                If (propSub <> "") Then

                                    Select Case ("Web2Lead" & i2)
                                        Case "Web2Lead1" 'full name
                                            t.FullName = Trim(propSub)
                                        Case "Web2Lead2" 'Email Address
                                            t.Email1AddressType = "SMTP"
                                            t.Email1Address = Trim(propSub)
                                            If (t.FullName <> "" And t.Email1Address <> "") Then
                                                t.Email1DisplayName = t.FullName & " (" & t.Email1Address & ")"
                                            End If
                                        Case "Web2Lead3" 'Account Name
                                            t.CompanyName = Trim(propSub)
                                            t.UserProperties("Account Name").Value = Trim(propSub)
                                        Case "Web2Lead4" 'Phone
                                            t.BusinessTelephoneNumber = Trim(propSub)
                                        Case "Web2Lead5" 'Business Street
                                            t.BusinessAddressStreet = Trim(propSub)
                                        Case "Web2Lead6" 'City
                                            t.BusinessAddressCity = Trim(propSub)
                                        Case "Web2Lead7" 'State
                                            t.BusinessAddressState = Trim(propSub)
                                        Case "Web2Lead8" 'Zip Code
                                            t.BusinessAddressPostalCode = Trim(propSub)
                                        Case "Web2Lead9" 'Country
                                            t.BusinessAddressCountry = Trim(propSub)
                                        Case "Web2Lead10" 'Web Page
                                            t.WebPage = Trim(propSub)
                                        Case "Web2Lead11" 'Job Title
                                            t.JobTitle = Trim(propSub)
                                        Case "Web2Lead12" 'First Name
                                            t.FirstName = Trim(propSub)
                                        Case "Web2Lead13" 'Last Name
                                            t.LastName = Trim(propSub)
                                        Case "Web2Lead14" 'Lead Source
                                            If (propSub <> "") Then
                                                t.UserProperties("Lead Source").Value = Trim(propSub)
                                            End If

                                    End Select


                                End If

                            End If
                        End If

                    Next

                End If
            Next

            ' The account manager is the user name read from the registry.
            t.UserProperties("Account Manager").Value = UserName

            ' propValue holds the body as reformatted by the last template processed, not the
            ' original text.
            t.Body = propValue
            If (t.FirstName = "") Then
                ' The first name is the text before the first space of the full name, e.g. "Ann
                ' Lee" gives Mid(…,1,4)="Ann ", which trims to "Ann". With no space the length is
                ' 0 and the result is empty.
                t.FirstName = Trim(Mid(t.FullName, 1, InStr(1, t.FullName, " ")))
            End If
            If (t.LastName = "") Then
                ' The last name is the text from the first space to the end, e.g. Mid("Ann
                ' Lee",4,7)=" Lee", which trims to "Lee". This needs a space in the full name.
                t.LastName = Trim(Mid(t.FullName, InStr(1, t.FullName, " "), Len(t.FullName)))
            End If


            ' This runs after the name split above, so it fills the full name only when none was
            ' parsed but first or last names were.
            If (t.FullName = "") Then
                t.FullName = t.FirstName & " " & t.LastName
            End If
            If (t.WebPage = "") Then
                fieldHolder2 = InStr(1, t.Email1Address, "@")
                t.WebPage = "www." & Mid(t.Email1Address, fieldHolder2 + 1, Len(t.Email1Address) - fieldHolder2)
            End If
            If (t.CompanyName = "") Then
                fieldHolder2 = InStr(1, t.Email1Address, "@")
                t.CompanyName = Mid(t.Email1Address, fieldHolder2 + 1, Len(t.Email1Address) - fieldHolder2 - 4)
            End If
        Else
            'convert email to lead w/o using drop down
            evtItem = evt
            fieldHolder1 = 0
            evtBody = evtItem.Body
            ' With no templates, a fixed list of label texts is searched, with a second spelling
            ' tried where the first isn't found.
            leadSourceHolder = InStr(1, evtBody, "Lead Source:") 'web2lead only
            fieldHolder1 = InStr(1, evtBody, "Full Name:") ' from SalesForce email template
            If (fieldHolder1 = 0) Then
                fieldHolder1 = InStr(1, evtBody, "Contact name:") 'from Web2Lead email template
            End If

            fieldHolder3 = InStr(1, evtBody, "First Name:")
            fieldHolder4 = InStr(1, evtBody, "Last Name:")
            fieldHolder5 = InStr(1, evtBody, "Job Title:")
            fieldHolder6 = InStr(1, evtBody, "Email Address:") 'from SalesForce email template
            If (fieldHolder6 = 0) Then
                fieldHolder6 = InStr(1, evtBody, "Email:") 'from Web2Lead email template
            End If

            fieldHolder7 = InStr(1, evtBody, "Phone:")
            If (fieldHolder7 = 0) Then
                fieldHolder7 = InStr(1, evtBody, "Office:")
            End If

            fieldHolder8 = InStr(1, evtBody, "Organization:") 'from SalesForce email template
            If (fieldHolder8 = 0) Then
                fieldHolder8 = InStr(1, evtBody, "Company name:") 'from Web2Lead email template
            End If

            fieldHolder9 = InStr(1, evtBody, "Street:") 'from SalesForce email template
            If (fieldHolder9 = 0) Then
                fieldHolder9 = InStr(1, evtBody, "Address:") 'from Web2Lead email template
            End If

            fieldHolder10 = InStr(1, evtBody, "State:")
            fieldHolder11 = InStr(1, evtBody, "Zip:") 'from SalesForce email template
            If (fieldHolder11 = 0) Then
                fieldHolder11 = InStr(1, evtBody, "Zip code:") 'from Web2Lead email template
            End If

            fieldHolder12 = InStr(1, evtBody, "City:")
            fieldHolder13 = InStr(1, evtBody, "Country:")
            fieldHolder2 = InStr(1, evtBody, "Web Site URL:")
            fieldHolder14 = InStr(1, evtBody, "Referred By:")
            fieldHolder15 = InStr(1, evtBody, "Employees:")

            If (leadSourceHolder > 0) Then
                ' The lead source value ends at the next Chr(13) after its label.
                leadSourceEnd = InStr(leadSourceHolder + 1, evtBody, vbCr)
                If (leadSourceEnd = 1) Then
                    leadSourceEnd = Len(lstring)
                End If
            End If

            If (fieldHolder1 > 0) Then
                ' Each end marker is the first Chr(13) after its label, so a value must sit on the
                ' same line as its label.
                endHolder1 = InStr(fieldHolder1 + 1, evtBody, vbCr)
            End If

            If (fieldHolder3 > 0) Then
                endHolder3 = InStr(fieldHolder3 + 1, evtBody, vbCr)
            End If
            If (fieldHolder4 > 0) Then
                endHolder4 = InStr(fieldHolder4 + 1, evtBody, vbCr)
            End If
            If (fieldHolder5 > 0) Then
                endHolder5 = InStr(fieldHolder5 + 1, evtBody, vbCr)
            End If

            If (fieldHolder6 > 0) Then
                endHolder6 = InStr(fieldHolder6 + 1, evtBody, vbCr)
            End If

            If (fieldHolder7 > 0) Then
                endHolder7 = InStr(fieldHolder7 + 1, evtBody, vbCr)
            End If

            If (fieldHolder8 > 0) Then
                endHolder8 = InStr(fieldHolder8 + 1, evtBody, vbCr)
            End If

            If (fieldHolder9 > 0) Then 'Street
                endHolder9 = InStr(fieldHolder9 + 1, evtBody, vbCr)
            End If

            If (fieldHolder10 > 0) Then
                endHolder10 = InStr(fieldHolder10 + 1, evtBody, vbCr)
            End If

            If (fieldHolder12 > 0) Then
                endHolder12 = InStr(fieldHolder12 + 1, evtBody, vbCr)
            End If

            If (fieldHolder11 > 0) Then
                endHolder11 = InStr(fieldHolder11 + 1, evtBody, vbCr)
            End If

            If (fieldHolder13 > 0) Then
                endHolder13 = InStr(fieldHolder13 + 1, evtBody, vbCr)
            End If

            If (fieldHolder2 > 0) Then
                endHolder2 = InStr(fieldHolder2 + 1, evtBody, vbCr)
            End If

            If (fieldHolder14 > 0) Then
                endHolder14 = InStr(fieldHolder14 + 1, evtBody, vbCr)
            End If

            endHolder15 = InStr(fieldHolder15 + 1, evtBody, vbCr)

            ' The resets matter because an extraction line raises an error for a label that wasn't
            ' found. On Error Resume Next then keeps the empty value set here.
            fullName = ""
            firstName = ""
            lastName = ""
            title = ""
            email = ""
            phone = ""
            Company = ""
            lstring = ""
            city = ""
            State = ""
            Zip = ""
            street = ""
            country = ""

            ' Each offset is the label length, or one more to also skip the following space, so
            ' the text starts after the colon. Example: "First Name: Ann" followed by Chr(13),
            ' with the label at 1. The start is 12, the Chr(13) is at 16, and the length is
            ' 16-1-11=4, which gives " Ann" and then "Ann" after Trim. Where the two labels of a
            ' field differ in length, the text starts after the colon of the label found.
            fullName = Trim(Mid(evtBody, InStr(fieldHolder1, evtBody, ":") + 1, endHolder1 - InStr(fieldHolder1, evtBody, ":") - 1))
            firstName = Trim(Mid(evtBody, fieldHolder3 + 11, endHolder3 - fieldHolder3 - 11))
            lastName = Trim(Mid(evtBody, fieldHolder4 + 10, endHolder4 - fieldHolder4 - 10))
            title = Trim(Mid(evtBody, fieldHolder5 + 10, endHolder5 - fieldHolder5 - 10))
            email = Trim(Mid(evtBody, InStr(fieldHolder6, evtBody, ":") + 1, endHolder6 - InStr(fieldHolder6, evtBody, ":") - 1))
            phone = Trim(Mid(evtBody, fieldHolder7 + 7, endHolder7 - fieldHolder7 - 7))
            ' The offset 8 skips "Street:" and a space, or exactly the 8 characters of "Address:".
            ' The Trim removes any leading space left.
            street = Trim(Mid(evtBody, fieldHolder9 + 8, endHolder9 - fieldHolder9 - 8))
            ' "Organization:" and "Company name:" are both 13 characters, so the one offset of 14
            ' fits either label.
            Company = Trim(Mid(evtBody, fieldHolder8 + 14, endHolder8 - fieldHolder8 - 14))
            city = Trim(Mid(evtBody, fieldHolder12 + 6, endHolder12 - fieldHolder12 - 6))
            State = Trim(Mid(evtBody, fieldHolder10 + 7, endHolder10 - fieldHolder10 - 7))
            Zip = Trim(Mid(evtBody, InStr(fieldHolder11, evtBody, ":") + 1, endHolder11 - InStr(fieldHolder11, evtBody, ":") - 1))
            country = Trim(Mid(evtBody, fieldHolder13 + 9, endHolder13 - fieldHolder13 - 9))
            website = Trim(Mid(evtBody, fieldHolder2 + 14, endHolder2 - fieldHolder2 - 14))
            ' "Lead Source:" is 12 characters, so the offset of 13 skips the label and one space.
            lstring = Trim(Mid(evtBody, leadSourceHolder + 13, leadSourceEnd - leadSourceHolder - 13))

            ' If neither name part was found, this gives " ", which the Trim below reduces to an
            ' empty full name.
            If (fullName = "") Then
                fullName = firstName & " " & lastName
            End If
            t.CompanyName = Trim(Company)
            t.UserProperties("Account Name").Value = Trim(Company)
            t.FirstName = Trim(firstName)
            t.LastName = Trim(lastName)
            ' Unlike the template path, the address type and display name are not set here, only
            ' the address.
            t.Email1Address = Trim(email)
            t.FullName = Trim(fullName)
            t.BusinessTelephoneNumber = Trim(phone)
            t.UserProperties("Lead Source").Value = Trim(lstring)
            t.UserProperties("Account Manager").Value = UserName
            t.BusinessAddressCity = Trim(city)
            t.BusinessAddressState = Trim(State)
            t.BusinessAddressStreet = Trim(street)
            t.BusinessAddressPostalCode = Trim(Zip)
            t.FullName = Trim(fullName)
            t.CompanyName = Trim(Company)
            ' The body is copied exactly as received, without the line-break reformatting of the
            ' template path.
            t.Body = evtBody
        End If

        ' The wait form is closed before the contact is displayed, so the two windows don't
        ' overlap.
        frm.Hide()
        frm.Close()
        frm.Dispose()

        ' The contact opens for review, and any saving is left to the user from that window.
        t.Display()

    End Sub

End Class
