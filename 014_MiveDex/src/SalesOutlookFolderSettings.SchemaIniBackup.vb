' Rewrites the Access text-driver schema.ini in the user's APPDATA Microsoft\Access folder so that
' each Outlook subfolder's section lists its columns: standard columns, the folder's user-defined
' fields, then item-type columns. UpdateSchemaINIBACKUP walks the subfolders of the folder it is
' given and reloads schema.ini for each one. It finds the section whose name ends with that
' subfolder's name and appends a record of its writes to a log file under gAppPath. Keys in a
' section are addressed by position, with the two leading keys at 0 and 1, and a single counter,
' mSingleDataField, carries the next column number through the standard, custom and type-specific
' stages in that order. Each matched subfolder is saved before the next one reloads the file, so
' changes pile up across the loop, and subfolders that have children of their own are passed on to
' UpdateSchemaINI.
Imports System.IO
Imports MadMilkman.Ini
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' mFolder is late bound, so any object whose Folders collection yields MAPIFolder items can be
    ''' passed; it is only read here and never reassigned, despite ByRef. myprofile is not used in
    ''' this method except to pass it on to UpdateSchemaINI for nested folders. A subfolder with no
    ''' matching section still has schema.ini loaded and the backup copy attempted before it is
    ''' skipped.
    ''' </summary>
    Public Shared Sub UpdateSchemaINIBACKUP(ByRef mFolder As Object, ByVal myprofile As String)
        Dim mapiFolder2 As Outlook.MAPIFolder
        Dim mUserFields As Outlook.UserDefinedProperties
        Dim mfield As Outlook.UserDefinedProperty
        ' Holds the column type text for the current user field; an empty value marks a field type
        ' this method does not map, and such a field gets no column.
        Dim mstring As String
        Dim mname As String
        Dim mSingleDataField As Integer = 8
        ' The folder that holds schema.ini; every load, backup and save in this method builds its
        ' path from this value.
        Dim oAppData As String = Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"
        ' From here on, a run-time error makes execution continue at the next statement, so a
        ' missing key, a failed COM call or a failed file copy does not stop the walk; an
        ' assignment whose right side fails leaves its target unchanged.
        On Error Resume Next
        ' String.Format is given no placeholders, so this is just the log path; File.AppendAllText
        ' below creates the file on the first write and appends on every later one.
        Dim myhelperlog As String = String.Format(gAppPath + "\SalesOutlook-CustomFields.log")
        ' Declared outside the section loop so that after Exit For it still refers to the matched
        ' section, which every later key write in this iteration targets.
        Dim objFile As IniSection
        ' Each direct subfolder is handled in turn; Folders is resolved at run time because
        ' mFolder is typed Object.
        For Each mapiFolder2 In mFolder.Folders
            ' A fresh IniFile for each subfolder, loaded from the file the previous iteration
            ' saved, so edits made for earlier folders are carried forward rather than lost.
            Dim objIniFile As New IniFile
            ' File.Copy without the overwrite flag raises an error once schema.bak exists; that
            ' error is passed over, so the backup keeps the content of the first successful copy
            ' and is not refreshed on later iterations or later calls.
            System.IO.File.Copy(oAppData & "\schema.ini", oAppData & "\schema.bak")
            objIniFile.Load(oAppData & "\schema.ini")
            ' Set only when a section for this subfolder is found; all writing, saving and
            ' recursion below depend on it.
            Dim indexfound As Boolean = False
            For Each objFile In objIniFile.Sections
                ' Both section naming forms are accepted, e.g. for a folder named Opportunities
                ' either [1 - 1033 - Outlook - Opportunities] or [1 - Outlook - Opportunities].
                ' VB's Or evaluates both comparisons, and the first section that matches wins.
                If objFile.Name = "1 - 1033 - Outlook - " & mapiFolder2.Name Or objFile.Name = "1 - Outlook - " & mapiFolder2.Name Then
                    ' The log header always uses the 1033 form, whichever name matched. The first
                    ' two keys are logged as IdSize and IdBytes purely by position, not looked up
                    ' by name.
                    File.AppendAllText(myhelperlog, "[1 - 1033 - Outlook - " & mapiFolder2.Name & "]" & vbCrLf)
                    File.AppendAllText(myhelperlog, "IdSize=" & objFile.Keys(0).Value & vbCrLf)
                    File.AppendAllText(myhelperlog, "IdBytes=" & objFile.Keys(1).Value & vbCrLf)
                    indexfound = True
                    Exit For
                End If
            Next
            ' Unmatched folders stop here: nothing is written or saved for them, and their nested
            ' folders are not visited.
            If indexfound = True Then
                ' Refresh repaints the label at once; the loop runs on the calling thread, so
                ' without it the new text would not show until the method returns.
                MyMessage.Label1.Text = "Adding Custom Fields for " & mapiFolder2.Name
                MyMessage.Label1.Refresh()
                ' The eight standard columns are written into positions 2 to 9 by renaming and
                ' rewriting whatever keys already sit there, so the section needs at least ten
                ' keys; writes past its end fail and are passed over.
                Select Case mapiFolder2.Name
                    Case "Sticky Notes"
                        ' Only for this folder name are the eight standard columns also written to
                        ' the log.
                        File.AppendAllText(myhelperlog, "Col1=Importance Integer" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col2=" & Chr(34) & "MESSAGE CLASS" & Chr(34) & " Char Width 510 Tag 1703966" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col3=From Char Width 510 Tag 4325406" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col4=SUBJECT Char Width 510 Tag 3604510" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col5=RECEIVED DateTime Tag 235274304" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col6=CREATED DateTime Tag 805765184" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col7=MODIFIED DateTime Tag 805830720" & vbCrLf)
                        File.AppendAllText(myhelperlog, "Col8=BODY Memo Tag 268435486" & vbCrLf)
                        ' Col1 to Col8 occupy Keys(2) to Keys(9); a key already at one of these
                        ' positions keeps its place in the section but takes the new name and
                        ' value.
                        objFile.Keys(2).Name = "Col1"
                        objFile.Keys(2).Value = "Importance Integer"
                        objFile.Keys(3).Name = "Col2"
                        objFile.Keys(3).Value = Chr(34) & "MESSAGE CLASS" & Chr(34) & " Char Width 510 Tag 1703966"
                        objFile.Keys(4).Name = "Col3"
                        objFile.Keys(4).Value = "From Char Width 510 Tag 4325406"
                        objFile.Keys(5).Name = "Col4"
                        objFile.Keys(5).Value = "SUBJECT Char Width 510 Tag 3604510"
                        objFile.Keys(6).Name = "Col5"
                        objFile.Keys(6).Value = "RECEIVED DateTime Tag 235274304"
                        objFile.Keys(7).Name = "Col6"
                        objFile.Keys(7).Value = "CREATED DateTime Tag 805765184"
                        objFile.Keys(8).Name = "Col7"
                        objFile.Keys(8).Value = "MODIFIED DateTime Tag 805830720"
                        objFile.Keys(9).Name = "Col8"
                        objFile.Keys(9).Value = "BODY Memo Tag 268435486"

                    ' These three folder names leave keys 2 to 9 as they are; the custom and
                    ' type-specific columns below are still written for them.
                    Case "Global Calendar"
                    Case "Global Tasks"
                    Case "Alerts"
                    ' Every other folder name gets the same eight standard columns as Sticky
                    ' Notes, without the log lines.
                    Case Else
                        objFile.Keys(2).Name = "Col1"
                        objFile.Keys(2).Value = "Importance Integer"
                        objFile.Keys(3).Name = "Col2"
                        objFile.Keys(3).Value = Chr(34) & "MESSAGE CLASS" & Chr(34) & " Char Width 510 Tag 1703966"
                        objFile.Keys(4).Name = "Col3"
                        objFile.Keys(4).Value = "From Char Width 510 Tag 4325406"
                        objFile.Keys(5).Name = "Col4"
                        objFile.Keys(5).Value = "SUBJECT Char Width 510 Tag 3604510"
                        objFile.Keys(6).Name = "Col5"
                        objFile.Keys(6).Value = "RECEIVED DateTime Tag 235274304"
                        objFile.Keys(7).Name = "Col6"
                        objFile.Keys(7).Value = "CREATED DateTime Tag 805765184"
                        objFile.Keys(8).Name = "Col7"
                        objFile.Keys(8).Value = "MODIFIED DateTime Tag 805830720"
                        objFile.Keys(9).Name = "Col8"
                        objFile.Keys(9).Value = "BODY Memo Tag 268435486"
                End Select
                ' The fields defined on the folder itself; these become the custom columns once
                ' they are sorted and filtered below.
                mUserFields = mapiFolder2.UserDefinedProperties
                ' Custom columns are numbered from 9, after the eight standard columns. Each one
                ' lands at Keys(mSingleDataField + 1) under the name Col & mSingleDataField.
                mSingleDataField = 9

                Select Case mapiFolder2.DefaultItemType
                    Case OlItemType.olAppointmentItem

                    Case OlItemType.olTaskItem
                    Case OlItemType.olContactItem

                    Case OlItemType.olNoteItem
                End Select
                ' SortedList keeps entries ordered by field name, so custom columns are numbered
                ' alphabetically rather than in Outlook's order. Add raises an error on a repeated
                ' name, which is passed over, leaving the first entry in place.
                Dim myCustomFields = New SortedList(Of String, String)()
                For Each mfield In mUserFields
                    ' Logs the raw type name of every field, including types that are skipped
                    ' later.
                    File.AppendAllText(myhelperlog, mfield.Type.ToString & vbCrLf)
                    ' Maps the Outlook field type name to the column type text written after the
                    ' quoted field name. olNumber and olPercent both map to Float; any other type,
                    ' such as olDuration or olKeywords, yields an empty string.
                    Select Case mfield.Type.ToString
                        Case "olText"
                            mstring = " Char Width 510 "
                        Case "olYesNo"
                            mstring = " Bit "
                        Case "olNumber"
                            mstring = " Float "
                        Case "olPercent"
                            mstring = " Float "
                        Case "olDateTime"
                            mstring = " DateTime "
                        Case "olCurrency"
                            mstring = " Currency "
                        Case Else
                            mstring = ""
                    End Select
                    ' Fields with an unmapped type are left out of the list, so they do not use up
                    ' a column number.
                    If mstring <> "" Then
                        myCustomFields.Add(mfield.Name, mstring)
                    End If
                    ' Written for every field, so a skipped field appears in the log with its name
                    ' and no type text.
                    File.AppendAllText(myhelperlog, mfield.Name & " " & mstring & vbCrLf)
                Next
                Dim path As String
                Dim index As Integer = 0
                ' With no usable custom fields this loop does not run, and the type-specific
                ' columns start at 9.
                For index = 0 To myCustomFields.Count - 1 Step 1
                    path = ""
                    ' Progress text shows the folder and the field name currently being placed;
                    ' the list is in sorted order, so fields appear alphabetically.
                    MyMessage.Label1.Text = "Adding  " & mapiFolder2.Name & " - " & myCustomFields.Keys(index)
                    MyMessage.Label1.Refresh()
                    ' For contacts, whether a key already exists at the position to be written
                    ' decides between overwriting in place and appending.
                    If mapiFolder2.DefaultItemType = OlItemType.olContactItem Then
                        ' Keys.Count greater than the target index means a key already exists
                        ' there. Example: for the first custom field the counter is 9, so Col9
                        ' goes to Keys(10), which exists only when the section holds at least 11
                        ' keys; otherwise a new Col9 key is appended at the end.
                        If objFile.Keys.Count > mSingleDataField + 1 Then
                            objFile.Keys(mSingleDataField + 1).Name = "Col" & mSingleDataField
                            ' The value is the quoted field name followed by its type text, e.g. a
                            ' text field named Region becomes "Region" Char Width 510 with the
                            ' trailing space kept.
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & myCustomFields.Keys(index) & Chr(34) & myCustomFields.Values(index)
                        Else
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & myCustomFields.Keys(index) & Chr(34) & myCustomFields.Values(index))
                        End If
                    Else
                        ' Other folder types overwrite in place for column numbers 9 to 19, that
                        ' is Keys(10) to Keys(20), without checking Keys.Count, and append from
                        ' column 20 on. If the section is shorter, the in-place writes fail and
                        ' are passed over while the counter still advances, so those column
                        ' numbers get no key.
                        If mSingleDataField < 20 Then
                            objFile.Keys(mSingleDataField + 1).Name = "Col" & mSingleDataField
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & myCustomFields.Keys(index) & Chr(34) & myCustomFields.Values(index)
                        Else
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & myCustomFields.Keys(index) & Chr(34) & myCustomFields.Values(index))
                        End If

                    End If
                    ' Advanced once per listed field, whether it was written in place or appended,
                    ' so the column numbers stay consecutive.
                    mSingleDataField += 1
                    ' Stops after column 250. With numbering from 9, at most 242 custom fields are
                    ' written, and any further fields are dropped without a log entry.
                    If mSingleDataField > 250 Then Exit For
                Next

                ' Bitwise-ORed into each id returned by GetIDsFromNames below to form the Tag
                ' written into the column text; e.g. a returned 65536 would give 65566.
                Dim objprops As Integer = 30

                ' Item-type columns continue the same numbering after the last custom column; e.g.
                ' three custom fields leave the counter at 12, so the first column added here is
                ' Col12.
                Select Case mapiFolder2.DefaultItemType

                    Case OlItemType.olContactItem

                        ' A late-bound wrapper created by ProgID; it needs a contact item assigned
                        ' before GetIDsFromNames is called on it. If it cannot be created, every
                        ' later call on it fails and is passed over, and the Tag values it would
                        ' supply stay at 0.
                        Dim oSafeContact = CreateObject("SalesOutlookOMG.SafeContactItem")
                        ' Uses the folder's first item when it is a contact. TryCast gives Nothing
                        ' for an empty folder or a first item of another type, and then a new
                        ' contact is added to the folder to supply the item.
                        Dim pContact As Outlook.ContactItem = TryCast(mapiFolder2.Items.GetFirst, Outlook.ContactItem)
                        If pContact Is Nothing Then pContact = mapiFolder2.Items.Add(Outlook.OlItemType.olContactItem)
                        oSafeContact.item = pContact
                        ' A non-empty key name at the next position means the section already has
                        ' a key there, so only values are rewritten in place; otherwise every
                        ' column is appended as a new ColN key. Both branches write mostly the
                        ' same columns in the same order, but only the append branch includes
                        ' MIDDLE_NAME and NICKNAME.
                        If objFile.Keys(mSingleDataField + 1).Name <> "" Then
                            ' In-place writes keep each existing key name and change only its
                            ' value, and the counter steps one index forward after each write.
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "GIVEN_NAME" & Chr(34) & " Char Width 510 Tag 973471774"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "SURNAME" & Chr(34) & " Char Width 510 Tag 974192670"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "JOB TITLE" & Chr(34) & " Char Width 510 Tag 974585886"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "DEPARTMENT_NAME" & Chr(34) & " Char Width 510 Tag 974651422"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "FULL NAME" & Chr(34) & " Char Width 510 Tag 805371934"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "TITLE" & Chr(34) & " Char Width 510 Tag -3317366753"
                            mSingleDataField += 1
                            Dim thisitems As Integer = 0
                            ' Asks the wrapper for the id of a named property in the given
                            ' property set, then ORs in objprops; the resulting integer is
                            ' appended as text after Tag.
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32773) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "FILE AS" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "WEB_PAGE" & Chr(34) & " Char Width 510 Tag -2143158242"
                            mSingleDataField += 1
                            ' Resetting thisitems to 0 before each lookup means a failed call
                            ' leaves 0 in the written Tag rather than the id from the previous
                            ' column.
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32898) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "EMAIL1ADDRESSTYPE" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32896) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "EMAIL1DISPLAYNAME" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32899) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "EMAIL1" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32915) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "EMAIL2" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32931) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "EMAIL3" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "ASSISTANT" & Chr(34) & " Char Width 510 Tag 976224286"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "ASSISTANT_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag 976093214"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BIRTHDAY" & Chr(34) & " Char Width 510 Tag 977403968"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "COMPANY" & Chr(34) & " Char Width 510 Tag 974520350"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "ANNIVERSARY" & Chr(34) & " Char Width 510 Tag -3317628864"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "PROFESSION" & Chr(34) & " Char Width 510 Tag -3317301217"
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32795) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESS" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32837) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESSSTREET" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32838) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESSCITY" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32839) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESSSTATE" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32840) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESSPOSTALCODE" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "STREET_ADDRESS" & Chr(34) & " Char Width 510 Tag -3319201761"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "LOCALITY" & Chr(34) & " Char Width 510 Tag -3319332833"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "STATE_OR_PROVINCE" & Chr(34) & " Char Width 510 Tag -3319267297"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "POSTAL_CODE" & Chr(34) & " Char Width 510 Tag -3319136225"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESSPOSTOFFICEBOX" & Chr(34) & " Char Width 510 Tag -3319070689"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESSADDRESSCOUNTRY" & Chr(34) & " Char Width 510 Tag -3319398369"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESS_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag 973602846"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESS2_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag 974848030"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "BUSINESS_FAX_NUMBER" & Chr(34) & " Char Width 510 Tag 975437854"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "MOBILE_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag 974913566"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "PRIMARY_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag -3320184801"
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32794) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOMEADDRESS" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_ADDRESS_STREET" & Chr(34) & " Char Width 510 Tag -3315793889"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_ADDRESS_CITY" & Chr(34) & " Char Width 510 Tag -3316056033"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_ADDRESS_STATE_OR_PROVINCE" & Chr(34) & " Char Width 510 Tag -3315859425"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_ADDRESS_POSTAL_CODE" & Chr(34) & " Char Width 510 Tag -3315924961"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag 973668382"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_FAX_NUMBER" & Chr(34) & " Char Width 510 Tag 975503390"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "HOME_ADDRESS_COUNTRY" & Chr(34) & " Char Width 510 Tag -3315990497"
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32796) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OTHERADDRESS" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OTHER_ADDRESS_STREET" & Chr(34) & " Char Width 510 Tag 979566622"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OTHER_ADDRESS_CITY" & Chr(34) & " Char Width 510 Tag -3315662817"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OTHER_ADDRESS_STATE_OR_PROVINCE" & Chr(34) & " Char Width 510 Tag -3315466209"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OTHER_ADDRESS_POSTAL_CODE" & Chr(34) & " Char Width 510 Tag -3315531745"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OTHER_TELEPHONE_NUMBER" & Chr(34) & " Char Width 510 Tag 975110174"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "INITIALS" & Chr(34) & " Char Width 510 Tag 973733918"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "SPOUSE_NAME" & Chr(34) & " Char Width 510 Tag 977797150"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "OFFICE_LOCATION" & Chr(34) & " Char Width 510 Tag 974716958"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "WEDDING_ANNIVERSARY" & Chr(34) & " Char Width 510 Tag 977338398"
                            mSingleDataField += 1
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638"
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32847) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "USER1" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32848) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "USER2" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32849) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "USER3" & Chr(34) & " Char Width 510 Tag " & thisitems
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32850) Or objprops
                            objFile.Keys(mSingleDataField + 1).Value = Chr(34) & "USER4" & Chr(34) & " Char Width 510 Tag " & thisitems
                        Else
                            ' Append path: each key is added at the end of the section under the
                            ' next ColN name. Names with spaces, such as JOB TITLE, are wrapped in
                            ' Chr(34) quotes, while several single-word names such as GIVEN_NAME
                            ' are written bare.
                            objFile.Keys.Add("Col" & mSingleDataField, "GIVEN_NAME Char Width 510 Tag 973471774")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "SURNAME Char Width 510 Tag 974192670")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "JOB TITLE" & Chr(34) & " Char Width 510 Tag 974585886")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "DEPARTMENT_NAME" & Chr(34) & " Char Width 510 Tag 974651422")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "FULL NAME" & Chr(34) & " Char Width 510 Tag 805371934")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "TITLE" & Chr(34) & " Char Width 510 Tag -3317366753")
                            mSingleDataField += 1
                            Dim thisitems As Integer = 0

                            ' Same named-property lookup as on the in-place path, producing the
                            ' same Tag for the same property.
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32773) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "FILE AS" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "WEB_PAGE Char Width 510 Tag -2143158242")
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32898) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, "EMAIL1ADDRESSTYPE Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32896) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, "EMAIL1DISPLAYNAME Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32899) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, "EMAIL1 Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32915) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, "EMAIL2 Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32931) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, "EMAIL3 Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "ASSISTANT Char Width 510 Tag 976224286")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "ASSISTANT_TELEPHONE_NUMBER Char Width 510 Tag 976093214")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "BIRTHDAY Char Width 510 Tag 977403968")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "COMPANY Char Width 510 Tag 974520350")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "ANNIVERSARY Char Width 510 Tag -3317628864")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "PROFESSION Char Width 510 Tag -3317301217")
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32795) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "BUSINESSADDRESS" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32837) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "BUSINESSADDRESSSTREET" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32838) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "BUSINESSADDRESSCITY" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32839) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "BUSINESSADDRESSSTATE" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32840) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "BUSINESSADDRESSPOSTALCODE" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "STREET_ADDRESS Char Width 510 Tag -3319201761")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "LOCALITY Char Width 510 Tag -3319332833")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "STATE_OR_PROVINCE Char Width 510 Tag -3319267297")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "POSTAL_CODE Char Width 510 Tag -3319136225")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "BUSINESSADDRESSPOSTOFFICEBOX Char Width 510 Tag -3319070689")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "BUSINESSADDRESSCOUNTRY Char Width 510 Tag -3319398369")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "BUSINESS_TELEPHONE_NUMBER Char Width 510 Tag 973602846")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "BUSINESS2_TELEPHONE_NUMBER Char Width 510 Tag 974848030")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "BUSINESS_FAX_NUMBER Char Width 510 Tag 975437854")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "MOBILE_TELEPHONE_NUMBER Char Width 510 Tag 974913566")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "PRIMARY_TELEPHONE_NUMBER Char Width 510 Tag -3320184801")
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32794) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "HOMEADDRESS" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_ADDRESS_STREET Char Width 510 Tag -3315793889")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_ADDRESS_CITY Char Width 510 Tag -3316056033")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315859425")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315924961")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_TELEPHONE_NUMBER Char Width 510 Tag 973668382")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_FAX_NUMBER Char Width 510 Tag 975503390")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "HOME_ADDRESS_COUNTRY Char Width 510 Tag -3315990497")
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32796) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "OTHERADDRESS" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "OTHER_ADDRESS_STREET Char Width 510 Tag 979566622")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "OTHER_ADDRESS_CITY Char Width 510 Tag -3315662817")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "OTHER_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315466209")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "OTHER_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315531745")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "OTHER_TELEPHONE_NUMBER Char Width 510 Tag 975110174")
                            mSingleDataField += 1
                            ' MIDDLE_NAME and NICKNAME are written only on this append path, so it
                            ' ends two columns further on than the in-place path.
                            objFile.Keys.Add("Col" & mSingleDataField, "MIDDLE_NAME Char Width 510 Tag 977535006")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "INITIALS Char Width 510 Tag 973733918")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "SPOUSE_NAME Char Width 510 Tag 977797150")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "OFFICE_LOCATION Char Width 510 Tag 974716958")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "WEDDING_ANNIVERSARY Char Width 510 Tag 977338398")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, "NICKNAME Char Width 510 Tag 978255902")
                            mSingleDataField += 1
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32847) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "USER1" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32848) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "USER2" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32849) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "USER3" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                            thisitems = 0
                            thisitems = oSafeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32850) Or objprops
                            objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "USER4" & Chr(34) & " Char Width 510 Tag " & thisitems)
                            mSingleDataField += 1
                        End If
                        ' Closing with olDiscard drops a contact added above instead of saving it,
                        ' and discards any changes to an existing one.
                        pContact.Close(OlInspectorClose.olDiscard)
                        ' Releases the COM reference and forces a collection so the Outlook item
                        ' is not held after its wrapper is closed.
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(pContact)
                        System.GC.Collect()
                        pContact = Nothing
                        oSafeContact.close(1)
                        oSafeContact = Nothing

                    ' Post folders get a single extra column after their custom fields.
                    Case OlItemType.olPostItem
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                        mSingleDataField += 1
                    ' Task folders get four appended columns: the modifier, start and due dates
                    ' typed DateTime, and a text STATUS column.
                    Case OlItemType.olTaskItem
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                        mSingleDataField += 1
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "STARTDATE" & Chr(34) & " DateTime Tag -2145517504")
                        mSingleDataField += 1
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "DUEDATE" & Chr(34) & " DateTime Tag -2145648576")
                        mSingleDataField += 1
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "STATUS" & Chr(34) & " Char Width 510 Tag -2108293090")
                        mSingleDataField += 1
                    ' The appointment wrapper is given a new item from Items.Add and is used only
                    ' to look up the LOCATION tag; the other three tags here are literal text.
                    Case OlItemType.olAppointmentItem
                        Dim oSafeAppt = CreateObject("SalesOutlookOMG.SafeAppointmentItem")
                        oSafeAppt.item = mapiFolder2.Items.Add(Outlook.OlItemType.olAppointmentItem)
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "Start_Date" & Chr(34) & " DateTime Tag -2147155904")
                        mSingleDataField += 1
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "End_Date" & Chr(34) & " DateTime Tag -2147090368")
                        mSingleDataField += 1
                        ' Uses a different property-set GUID from the contact lookups but the same
                        ' OR with objprops to build the Tag.
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "LOCATION" & Chr(34) & " Char Width 510 Tag " & (oSafeAppt.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33288) Or objprops))
                        mSingleDataField += 1
                        objFile.Keys.Add("Col" & mSingleDataField, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                    Case OlItemType.olNoteItem
                End Select

                ' Added for every matched folder after the type columns, always through Add; the
                ' folder names below add further Index1 keys in the same way.
                objFile.Keys.Add("Index1", "Primary +Subject` 8")

                ' Only these five folder names get the extra ID indexes; every other matched
                ' folder gets only the Subject index above.
                Select Case mapiFolder2.Name
                    Case "Account Profiles"
                        objFile.Keys.Add("Index1", "Primary +AccountID` 10")
                    Case "Account Contacts"
                        objFile.Keys.Add("Index1", "Primary +ContactID` 10")
                        objFile.Keys.Add("Index1", "Primary +AccountID` 8")
                    Case "Notes", "Opportunities", "Customer Service"
                        objFile.Keys.Add("Index1", "Primary +AccountID` 10")
                        objFile.Keys.Add("Index1", "Primary +ContactID` 8")
                        objFile.Keys.Add("Index1", "Primary +OppID` 8")
                End Select

                ' Saved after every matched folder so the next iteration's Load sees these
                ' changes; the second save writes the same content to a second file in the same
                ' folder.
                objIniFile.Save(oAppData & "\schema.ini")
                objIniFile.Save(oAppData & "\schema.SalesOutlook")
                ' Nested folders are handed to UpdateSchemaINI only after the save, so if that
                ' method reads schema.ini it sees this folder's section as just written.
                If mapiFolder2.Folders.Count > 0 Then
                    UpdateSchemaINI(mapiFolder2, myprofile)
                End If
                mSingleDataField = 21
            End If
        Next
    End Sub

End Class
