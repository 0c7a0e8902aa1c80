' Builds column definitions for Outlook folders into a file named schema.SalesOutlook in the
' user's Access application-data folder, logging what it maps to SalesOutlook-CustomFields.log
' under gAppPath. UpdateSchemaINI walks the subfolders of the folder it is given. For each
' subfolder that already has a section in schema.ini, it copies that section's first two key
' values into a new section of schema.SalesOutlook. It then adds one Col key per mappable
' user-defined property, a fixed set of columns chosen by the folder's default item type, columns
' shared by all item types and, for a few folder names, an Index1 key. The file is saved once per
' folder, and the method then recurses into that folder's own subfolders.
Imports MiveDex.Module1
Imports MiveDex.FilterWords
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Interop.Outlook
Imports System.Data.OleDb
Imports System.Net.Mail
Imports MadMilkman.Ini
Partial Module Mapping

    ''' <summary>
    ''' mFolder is late bound and only its Folders collection is read, while myprofile is only
    ''' passed on to the recursive call. Because of On Error Resume Next below, no error leaves this
    ''' method: a failing statement is skipped and the next one runs.
    ''' </summary>
    Sub UpdateSchemaINI(ByRef mFolder As Object, ByVal myprofile As String)
        Dim UserDefProp As UserDefinedProperty
        Dim iniSect As IniSection
        Dim UserProps As UserDefinedProperties
        Dim dBType As String
        ' Counter for the ColN key names, shared by the custom, type-specific and common columns
        ' of one folder's section.
        Dim intCol As Integer = 8
        Dim myKey As IniKey
        Dim appPath As String
        ' The source schema.ini and the generated schema.SalesOutlook both live in this folder
        ' under the user's roaming application data.
        Dim msaccountsdir As String = Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"
        Dim IniSCH As IniFile
        Dim iniNewSCH As IniFile
        ' From here on, failed COM calls and failed collection adds are passed over rather than
        ' raised, so any step that must succeed needs its result checked explicitly.
        On Error Resume Next
        Dim mF As MAPIFolder

        ' The log is only ever appended to, never truncated, so entries from earlier runs remain.
        appPath = String.Format(gAppPath & "\" & "SalesOutlook-CustomFields.log")
        For Each mF In mFolder.Folders
            ' Both files are reloaded for every subfolder, so each pass starts from whatever the
            ' previous pass, or the caller's pass, last saved to schema.SalesOutlook.
            IniSCH = New MadMilkman.Ini.IniFile
            iniNewSCH = New MadMilkman.Ini.IniFile
            iniNewSCH.Load(msaccountsdir & "\schema.SalesOutlook")
            ' schema.ini is only read; nothing in this method writes it back.
            IniSCH.Load(msaccountsdir & "\schema.ini")
            Dim isSectionfound As Boolean = False
            ' Either section-name form in schema.ini matches the folder, but the new file always
            ' uses the form that contains 1033.
            For Each s In IniSCH.Sections
                If s.Name = "1 - 1033 - Outlook - " & mF.Name Or
                        s.Name = "1 - Outlook - " & mF.Name Then
                    appPath = String.Format(gAppPath & "\" & "SalesOutlook-CustomFields.log")
                    ' The log header uses the 1033 form even when schema.ini matched the shorter
                    ' form.
                    System.IO.File.AppendAllText(appPath, "[1 - 1033 - Outlook - " & mF.Name & "]" & vbCrLf)
                    ' Keys are read by position: the section's first key is taken as IdSize and
                    ' its second as IdBytes, whatever they are named, so key order in schema.ini
                    ' matters.
                    System.IO.File.AppendAllText(appPath, "IdSize=" & s.Keys(0).Value & vbCrLf)
                    System.IO.File.AppendAllText(appPath, "IdBytes=" & s.Keys(1).Value & vbCrLf)

                    isSectionfound = True
                    ' Removing before adding replaces a section left by an earlier run, so its old
                    ' Col keys are dropped instead of being added to again; on a first run there
                    ' is nothing to remove.
                    iniNewSCH.Sections.Remove("1 - 1033 - Outlook - " & mF.Name)
                    iniNewSCH.Sections.Add("1 - 1033 - Outlook - " & mF.Name)
                    ' The loop ends with Exit For on the new section, which leaves iniSect
                    ' pointing at it. Every later Keys.Add for this folder writes through iniSect,
                    ' so this must remain its last assignment before those adds.
                    For Each iniSect In iniNewSCH.Sections

                        If iniSect.Name = ("1 - 1033 - Outlook - " & mF.Name) Then
                            iniSect.Keys.Add("IdSize", s.Keys(0).Value)
                            iniSect.Keys.Add("IdBytes", s.Keys(1).Value)
                            Exit For
                        End If

                    Next
                    ' Only the first matching section in schema.ini is used.
                    Exit For
                End If

            Next
            ' A folder with no section in schema.ini is skipped entirely, including the recursion
            ' into its own subfolders at the end of the loop.
            If isSectionfound = False Then Continue For

            ' Refresh repaints the label at once, since this loop runs without returning to the
            ' form's message loop.
            MyMessage.Label1.Text = "Adding Custom Fields for " & mF.Name
            MyMessage.Label1.Refresh()
            UserProps = mF.UserDefinedProperties
            ' Custom-field columns start at Col1, and the type-specific and common columns
            ' continue from where they stop. For example, three mappable custom fields take Col1
            ' to Col3, so a contact folder's GIVEN_NAME becomes Col4.
            intCol = 1
            Select Case mF.DefaultItemType

                Case OlItemType.olTaskItem, OlItemType.olNoteItem, OlItemType.olAppointmentItem
                Case OlItemType.olContactItem
            End Select
            ' The list is sorted by property name, so custom columns are written alphabetically
            ' rather than in the folder's property order. A second Add with the same name would
            ' raise, and On Error Resume Next passes over it, keeping the first type.
            Dim colE As SortedList(Of String, String) = New SortedList(Of String, String)
            For Each UserDefProp In UserProps
                ' Names longer than 32 characters are left out of the schema and are not logged.
                If Len(UserDefProp.Name) > 32 Then GoTo cNext
                appPath = String.Format(gAppPath & "\" & "SalesOutlook-CustomFields.log")
                ' Each property's type name is logged before mapping, and its name with the mapped
                ' type is logged after.
                System.IO.File.AppendAllText(appPath, UserDefProp.Type.ToString & vbCrLf)
                ' The type is matched by its enum member name. Any type not listed maps to an
                ' empty string and is not added unless the -MEMO rule below applies.
                Select Case UserDefProp.Type.ToString
                    Case "olText"
                        dBType = " Char Width 510 "
                    Case "olYesNo"
                        dBType = " Bit "
                    Case "olNumber"
                        dBType = " Float "
                    Case "olPercent"
                        dBType = " Float "
                    Case "olDateTime"
                        dBType = " DateTime "
                    Case "olInteger"
                        dBType = " Integer "
                    Case "olCurrency"
                        dBType = " Currency "
                    Case Else
                        dBType = ""
                End Select
                ' A name containing -MEMO in any letter case overrides the mapped type, even an
                ' unlisted one. For example, a text property named Notes-Memo first maps to Char
                ' Width 510, then to Memo.
                If InStr(UCase(UserDefProp.Name), "-MEMO") > 0 Then
                    dBType = " Memo "
                End If
                ' Unmapped properties are not added, but they are still logged below with an empty
                ' type.
                If dBType <> "" Then colE.Add(UserDefProp.Name, dBType)
                appPath = String.Format(gAppPath & "\" & "SalesOutlook-CustomFields.log")
                System.IO.File.AppendAllText(appPath, UserDefProp.Name & " " & dBType & vbCrLf)

cNext:
            Next

            Dim s1 As Integer = 0
            ' Keys and Values share index s1, so each name is paired with its own type. If colE is
            ' empty the body never runs and intCol stays 1. Otherwise the loop stops once Col255
            ' is written, because intCol then becomes 256 and Exit For runs.
            For s1 = 0 To colE.Count - 1
                MyMessage.Label1.Text = "Adding  " & mF.Name & " - " & colE.Keys(s1)
                MyMessage.Label1.Refresh()
                ' The value is the quoted name followed directly by its type string, whose leading
                ' space separates the two, as in "Notes-Memo" Memo with the spaces kept.
                myKey = iniSect.Keys.Add("Col" & intCol, """" & colE.Keys(s1) & """" & colE.Values(s1))
                intCol = intCol + 1
                If intCol > 255 Then
                    Exit For
                End If
            Next

            ' PT_STRING8 is combined by bitwise Or with the lookups for text columns, and
            ' PT_SYSTIME with the task date lookups, giving the Tag number written after each
            ' column.
            Dim PT_STRING8 As Integer = &H1E
            Dim PT_SYSTIME As Integer = &H40
            Dim PT_R4 As Integer = 4
            Dim PT_DOUBLE As Integer = 5
            Dim PT_FLOAT As Integer = 4
            Dim PT_LONG As Integer = 3
            Select Case mF.DefaultItemType
                Case OlItemType.olContactItem
                    ' Lookups go through this late-bound wrapper, with the folder's first contact
                    ' (or a new unsaved one when the folder has no contact first) set as its item.
                    ' The fixed contact columns follow, one key each. Every added
                    ' column must advance intCol, or the next Add reuses the same Col key.
                    Dim oSC = CreateObject("SalesOutlookOMG.SafeContactItem")
                    ' TryCast gives Nothing when the folder has no first item or that item is not
                    ' a contact, which sends control to the Add on the next line.
                    Dim oContact As ContactItem = TryCast(mF.Items.GetFirst, ContactItem)
                    ' The added contact is never saved; the Close with olDiscard further down
                    ' drops it.
                    If oContact Is Nothing Then oContact = mF.Items.Add(OlItemType.olContactItem)
                    oSC.item = oContact
                    ' Columns with a literal Tag do not use the wrapper; only the columns built
                    ' from propId depend on its lookups.
                    myKey = iniSect.Keys.Add("Col" & intCol, "GIVEN_NAME Char Width 510 Tag 973471774")
                    intCol = intCol + 1
                    myKey = iniSect.Keys.Add("Col" & intCol, "SURNAME Char Width 510 Tag 974192670")
                    intCol = intCol + 1
                    ' Names with spaces are wrapped in doubled quotes so the value reads "JOB
                    ' TITLE" Char Width 510 Tag and so on; some single-word names are quoted the
                    ' same way.
                    myKey = iniSect.Keys.Add("Col" & intCol, """JOB TITLE"" Char Width 510 Tag 974585886")
                    intCol = intCol + 1
                    myKey = iniSect.Keys.Add("Col" & intCol, """DEPARTMENT_NAME"" Char Width 510 Tag 974651422")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """FULL NAME"" Char Width 510 Tag 805371934")

                    intCol = intCol + 1
                    myKey = iniSect.Keys.Add("Col" & intCol, """PREFIX"" Char Width 510 Tag -3317366753")
                    intCol = intCol + 1

                    Dim propId As Integer = 0
                    ' The lookup takes the property-set GUID and a numeric id, and its result is
                    ' combined by Or with PT_STRING8 and narrowed with CInt before being written
                    ' as the Tag.
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8005) Or PT_STRING8)

                    ' The key is written even when the lookup raised, so every column still gets
                    ' its Col number.
                    myKey = iniSect.Keys.Add("Col" & intCol, """FILE AS"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    myKey = iniSect.Keys.Add("Col" & intCol, "WEB_PAGE Char Width 510 Tag -2143158242")
                    intCol = intCol + 1

                    ' Resetting propId before each lookup means a lookup that raises leaves Tag 0
                    ' for this column, instead of repeating the previous column's tag, because the
                    ' skipped assignment never overwrites it.
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8082) Or PT_STRING8)

                    myKey = iniSect.Keys.Add("Col" & intCol, "EMAIL1ADDRESSTYPE Char Width 510 Tag " & propId)
                    intCol = intCol + 1


                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8080) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, "EMAIL1DISPLAYNAME Char Width 510 Tag " & propId)
                    intCol = intCol + 1


                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8083) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, "EMAIL1 Char Width 510 Tag " & propId)
                    intCol = intCol + 1


                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8093) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, "EMAIL2 Char Width 510 Tag " & propId)
                    intCol = intCol + 1

                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H80A3) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, "EMAIL3 Char Width 510 Tag " & propId)
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "ASSISTANT Char Width 510 Tag 976224286")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "ASSISTANT_TELEPHONE_NUMBER Char Width 510 Tag 976093214")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "BIRTHDAY Char Width 510 Tag 977403968")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "COMPANY Char Width 510 Tag 974520350")
                    intCol = intCol + 1


                    myKey = iniSect.Keys.Add("Col" & intCol, "ANNIVERSARY Char Width 510 Tag -3317628864")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "PROFESSION Char Width 510 Tag -3317301217")
                    intCol = intCol + 1


                    ' These address columns carry no Tag at all, unlike the columns around them.
                    myKey = iniSect.Keys.Add("Col" & intCol, """Email Address"" Char Width 510")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Business Address Street"" Char Width 510")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Business Address City"" Char Width 510")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Business Address State"" Char Width 510")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Business Address Postal Code"" Char Width 510")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Business Address Country/Region"" Char Width 510")
                    intCol = intCol + 1


                    propId = 0
                    ' Each business-address part uses its own lookup id under the same GUID, with
                    ' the same reset-then-lookup pattern.
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H801B) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """BUSINESSADDRESS"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8045) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """BUSINESSADDRESSSTREET"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8046) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """BUSINESSADDRESSCITY"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8047) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """BUSINESSADDRESSSTATE"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8048) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """BUSINESSADDRESSPOSTALCODE"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    ' Literal tags, negative ones included, are written into the value as text
                    ' exactly as given.
                    myKey = iniSect.Keys.Add("Col" & intCol, "STREET_ADDRESS Char Width 510 Tag -3319201761")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "LOCALITY Char Width 510 Tag -3319332833")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "STATE_OR_PROVINCE Char Width 510 Tag -3319267297")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "POSTAL_CODE Char Width 510 Tag -3319136225")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "BUSINESSADDRESSPOSTOFFICEBOX Char Width 510 Tag -3319070689")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "BUSINESSADDRESSCOUNTRY Char Width 510 Tag -3319398369")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "BUSINESS_TELEPHONE_NUMBER Char Width 510 Tag 973602846")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "BUSINESS2_TELEPHONE_NUMBER Char Width 510 Tag 974848030")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "BUSINESS_FAX_NUMBER Char Width 510 Tag 975437854")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "MOBILE_TELEPHONE_NUMBER Char Width 510 Tag 974913566")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "PRIMARY_TELEPHONE_NUMBER Char Width 510 Tag -3320184801")
                    intCol = intCol + 1

                    propId = 0
                    ' The home-address column uses a lookup, while the home-address parts that
                    ' follow use literal tags.
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H801A) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """HOMEADDRESS"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_ADDRESS_STREET Char Width 510 Tag -3315793889")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_ADDRESS_CITY Char Width 510 Tag -3316056033")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315859425")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315924961")
                    intCol = intCol + 1


                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_TELEPHONE_NUMBER Char Width 510 Tag 973668382")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_FAX_NUMBER Char Width 510 Tag 975503390")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "HOME_ADDRESS_COUNTRY Char Width 510 Tag -3315990497")
                    intCol = intCol + 1

                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H801C) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """OTHERADDRESS"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "OTHER_ADDRESS_STREET Char Width 510 Tag 979566622")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "OTHER_ADDRESS_CITY Char Width 510 Tag -3315662817")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "OTHER_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315466209")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "OTHER_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315531745")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "OTHER_TELEPHONE_NUMBER Char Width 510 Tag 975110174")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "MIDDLE_NAME Char Width 510 Tag 977535006")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "INITIALS Char Width 510 Tag 973733918")
                    intCol = intCol + 1


                    myKey = iniSect.Keys.Add("Col" & intCol, "SPOUSE_NAME Char Width 510 Tag 977797150")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "OFFICE_LOCATION Char Width 510 Tag 974716958")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "WEDDING_ANNIVERSARY Char Width 510 Tag 977338398")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, "NICKNAME Char Width 510 Tag 978255902")
                    intCol = intCol + 1

                    ' MODIFIED BY uses the same literal tag in the contact, task, appointment and
                    ' post cases.
                    myKey = iniSect.Keys.Add("Col" & intCol, """MODIFIED BY"" Char Width 510 Tag 1073348638")
                    intCol = intCol + 1

                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H804F) Or PT_STRING8)
                    ' USER1 to USER4 and IM Address follow the same lookup pattern, each with its
                    ' own id.
                    myKey = iniSect.Keys.Add("Col" & intCol, """USER1"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8050) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """USER2"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8051) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """USER3"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8052) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """USER4"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1
                    propId = 0
                    propId = CInt(oSC.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8062) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """IM Address"" Char Width 510 Tag " & propId)
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Account"" Char Width 510 Tag 973078558")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Hobbies"" Char Width 510 Tag 977469470")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Location"" Char Width 510 Tag 973930526")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """Referred By"" Char Width 510 Tag 977731614")
                    intCol = intCol + 1

                    ' Closing with olDiscard drops unsaved changes, so a placeholder contact added
                    ' for an empty folder is not kept. The COM reference is then released and a
                    ' collection forced, so the item is freed before the next folder is processed.
                    oContact.Close(OlInspectorClose.olDiscard)
                    If TypeName(oContact) <> "Nothing" Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(oContact)
                        GC.Collect()
                    End If
                    oContact = Nothing
                    ' The wrapper is closed and dropped the same way; a new one is created for the
                    ' next contact folder.
                    oSC.close(OlInspectorClose.olDiscard)
                    oSC = Nothing
                Case OlItemType.olTaskItem
                    ' The task wrapper is given the folder's first task (or a new unsaved one when
                    ' the folder has no task first). Its lookups use their own property-set GUID,
                    ' and the results are kept as strings.
                    Dim oST = CreateObject("SalesOutlookOMG.SafeTaskItem")
                    Dim otask As TaskItem = TryCast(mF.Items.GetFirst, TaskItem)
                    If otask Is Nothing Then otask = mF.Items.Add(OlItemType.olTaskItem)
                    oST.item = otask
                    myKey = iniSect.Keys.Add("Col" & intCol, """MODIFIED BY"" Char Width 510 Tag 1073348638")
                    intCol = intCol + 1

                    Dim mKey As String = ""
                    ' Here the result is converted to text with CStr, so no Integer narrowing
                    ' happens. If the lookup raises, mKey keeps the empty string set just before
                    ' it, and the value ends with Tag followed by nothing.
                    mKey = CStr(oST.GetIDsFromNames("{00062003-0000-0000-C000-000000000046}", &H811F) Or PT_STRING8)
                    myKey = iniSect.Keys.Add("Col" & intCol, """OWNER"" Char Width 510 Tag " & mKey)
                    intCol = intCol + 1

                    mKey = ""
                    ' Date columns combine their lookup with PT_SYSTIME instead of PT_STRING8 and
                    ' are declared DateTime rather than Char Width 510.
                    mKey = CStr(oST.GetIDsFromNames("{00062003-0000-0000-C000-000000000046}", &H8104) Or PT_SYSTIME)
                    myKey = iniSect.Keys.Add("Col" & intCol, """StartDate"" DateTime Tag " & mKey)
                    intCol = intCol + 1

                    mKey = ""
                    mKey = CStr(oST.GetIDsFromNames("{00062003-0000-0000-C000-000000000046}", &H8105) Or PT_SYSTIME)
                    myKey = iniSect.Keys.Add("Col" & intCol, """DueDate"" DateTime Tag " & mKey)
                    intCol = intCol + 1

                    mKey = ""
                    ' % Complete has no Tag and is typed Float.
                    myKey = iniSect.Keys.Add("Col" & intCol, """% Complete"" Float")
                    intCol = intCol + 1
                    ' otask is Nothing here only if the Add above failed, so this check guards
                    ' only that case.
                    If otask IsNot Nothing Then
                        otask.Close(OlInspectorClose.olDiscard)
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(otask)
                    End If
                    otask = Nothing
                    oST.close(OlInspectorClose.olDiscard)
                    oST = Nothing
                Case OlItemType.olAppointmentItem
                    ' The appointment wrapper is given the folder's first appointment (or a new
                    ' unsaved one when the folder has no appointment first). Only LOCATION needs
                    ' a lookup; the date columns use fixed tags.
                    Dim oSA = CreateObject("SalesOutlookOMG.SafeAppointmentItem")
                    Dim oappt As AppointmentItem = TryCast(mF.Items.GetFirst, AppointmentItem)
                    If oappt Is Nothing Then oappt = mF.Items.Add(OlItemType.olAppointmentItem)
                    oSA.item = oappt

                    myKey = iniSect.Keys.Add("Col" & intCol, """Start_Date"" DateTime Tag -2147155904")
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """End_Date"" DateTime Tag -2147090368")
                    intCol = intCol + 1

                    ' lKey keeps whatever type the late-bound Or produces and is concatenated
                    ' directly, without CInt or CStr.
                    Dim lKey = oSA.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", &H8208) Or PT_STRING8
                    myKey = iniSect.Keys.Add("Col" & intCol, """LOCATION"" Char Width 510 Tag " & lKey)
                    intCol = intCol + 1

                    myKey = iniSect.Keys.Add("Col" & intCol, """MODIFIED BY"" Char Width 510 Tag 1073348638")
                    intCol = intCol + 1

                    If oappt IsNot Nothing Then
                        oappt.Close(OlInspectorClose.olDiscard)
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(oappt)
                    End If
                    oappt = Nothing
                    oSA.close(OlInspectorClose.olDiscard)
                    oSA = Nothing
                ' Post folders get only MODIFIED BY before the common columns, while note folders
                ' and any other item type add nothing in this block.
                Case OlItemType.olPostItem

                    myKey = iniSect.Keys.Add("Col" & intCol, """MODIFIED BY"" Char Width 510 Tag 1073348638")
                    intCol = intCol + 1

                Case OlItemType.olNoteItem


            End Select
            ' Every folder that reaches this point ends with these common columns, numbered on
            ' from the last type-specific one. For example, a post folder with two custom fields
            ' has MODIFIED BY as Col3 and this column as Col4.
            myKey = iniSect.Keys.Add("Col" & intCol, """MESSAGE ClASS"" Char Width 510 Tag 1703966")
            intCol = intCol + 1


            myKey = iniSect.Keys.Add("Col" & intCol, "FROM Char Width 510 Tag 4325406")
            intCol = intCol + 1


            myKey = iniSect.Keys.Add("Col" & intCol, "SUBJECT Char Width 510 Tag 3604510")
            intCol = intCol + 1

            myKey = iniSect.Keys.Add("Col" & intCol, "RECEIVED DateTime Tag 235274304")
            intCol = intCol + 1

            myKey = iniSect.Keys.Add("Col" & intCol, "CREATED DateTime Tag 805765184")
            intCol = intCol + 1

            myKey = iniSect.Keys.Add("Col" & intCol, "MODIFIED DateTime Tag 805830720")
            intCol = intCol + 1

            ' BODY is the only common column declared Memo.
            myKey = iniSect.Keys.Add("Col" & intCol, "BODY Memo Tag 268435486")
            intCol = intCol + 1


            ' The flag and reminder columns end the list; REMINDERSET and TASKCOMPLETE are
            ' declared Bit.
            myKey = iniSect.Keys.Add("Col" & intCol, "FLAGREQUEST Char Width 510 Tag 2148728862")
            intCol = intCol + 1
            myKey = iniSect.Keys.Add("Col" & intCol, "REMINDERTIME DateTime Tag 2149384256")
            intCol = intCol + 1

            myKey = iniSect.Keys.Add("Col" & intCol, "REMINDERSET Bit Tag 2149580811")
            intCol = intCol + 1

            myKey = iniSect.Keys.Add("Col" & intCol, "TASKCOMPLETE Bit Tag 2149842955")
            intCol = intCol + 1

            ' Only these exact folder names get an Index1 key; every other folder gets no index.
            Select Case mF.Name
                Case "Account Profiles"
                    myKey = iniSect.Keys.Add("Index1", "Primary +AccountID` 10")
                Case "Account Contacts", "Leads", "Dead Leads"
                    myKey = iniSect.Keys.Add("Index1", "Primary +ContactID` 10")
                Case "Opportunities"
                    myKey = iniSect.Keys.Add("Index1", "Primary +OppID` 10")
                Case Else
            End Select


            ' The file is saved once per folder, after all of its keys are added. The next
            ' iteration and the recursive call below both reload it, so they see this folder's
            ' section.
            iniNewSCH.Save(msaccountsdir & "\schema.SalesOutlook")


            ' Recursion runs after the save, so the nested call, which reloads both files for each
            ' child, starts from a file that already holds this folder's section.
            If mF.Folders.Count > 0 Then
                UpdateSchemaINI(mF, myprofile)
            End If
            intCol = 21
        Next
    End Sub

End Module
