' Rewrites column definitions in the schema.ini file under the user's APPDATA Access folder, with
' one section for each Outlook subfolder, so that each folder's fields appear as numbered columns.
' For each subfolder of the given folder, it loads the file fresh and finds the section named
' after the folder. It then renames the fixed leading columns, writes one column per user-defined
' property, and appends item-type columns with property tags, some of which are resolved at run
' time through a wrapper object. Each pass adds an Index1 key, logs every section, saves the file,
' and then hands any subfolders to UpdateSchemaINI. Progress goes to a label on MyMessage, and
' details go to a log file under gAppPath.
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports MadMilkman.Ini
Partial Module Mapping

    ''' <summary>
    ''' mFolder is late-bound, and only its Folders collection is walked, so mFolder itself gets no
    ''' section here. myprofile is only passed on to the recursive call for subfolders.
    ''' </summary>
    Public Sub UpdateSchemaINIold1(ByRef mFolder As Object, ByVal myprofile As String)

        Dim OLSection As IniSection
        Dim colnum As Integer = 8
        Dim sql2 As String

        Dim documentsPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"
        Dim t As IniKey

        Dim outlookFolder As Outlook.MAPIFolder
        Dim i As Integer
        Dim j As Integer
        Dim userProperties As Outlook.UserDefinedProperties
        Dim uDef1 As Outlook.UserDefinedProperty
        ' Covers the whole body: any statement that raises, such as a key write when no section
        ' matched or a key index that does not exist, is skipped and the next statement runs, so
        ' errors never reach the caller.
        On Error Resume Next
        Dim logFile As String

        logFile = String.Format(gAppPath & "\SalesOutlook-CustomFields.log")
        ' AppendAllText adds to the log rather than replacing it, so each run adds a timestamped
        ' start marker after earlier output.
        File.AppendAllText(logFile, String.Format("Log Started-- {0}{1}", Date.Now, Environment.NewLine))


        For Each outlookFolder In mFolder.Folders

            Dim oName As String
            File.AppendAllText(logFile, outlookFolder.Name & vbCrLf)


            ' A new IniFile is created and loaded from disk on every pass, so it sees what the
            ' previous folder's save and the recursive call wrote to the file.
            Dim ini As MadMilkman.Ini.IniFile = New MadMilkman.Ini.IniFile
            ini.Load(documentsPath & "\schema.ini")

            ' The loop exits on the first section whose name matches. If none matches, the loop
            ' variable is left holding the last section it visited, which is why the name is
            ' checked again below.
            For Each OLSection In ini.Sections
                If OLSection.Name = "1 - 1033 - Outlook - " & outlookFolder.Name Then Exit For
            Next
            ' Clears the leftover last section when it is not this folder's, so the writes below
            ' hit Nothing instead of altering another folder's section.
            If OLSection IsNot Nothing AndAlso OLSection.Name <> "1 - 1033 - Outlook - " & outlookFolder.Name Then OLSection = Nothing
            MyMessage.Label1.Text = "Adding Custom Fields for " & outlookFolder.Name
            ' Refresh repaints the label at once, so the text shows while this loop keeps the
            ' thread busy.
            MyMessage.Label1.Refresh()

            oName = outlookFolder.Name
            Select Case oName
                ' These folders keep their existing leading columns untouched.
                Case "Sticky Notes", "Global Calendar", "Global Tasks", "Alerts"
                Case Else
                    ' Keys are addressed by position: keys 2 through 9 become Col1 through Col8,
                    ' so a key's position is its column number plus one, and the first two keys of
                    ' the section are left as they are.
                    OLSection.Keys(2).Name = "Col1"
                    OLSection.Keys(2).Value = "Importance Integer"

                    OLSection.Keys(3).Name = "Col2"
                    OLSection.Keys(3).Value = """MESSAGE CLASS"" Char Width 510 Tag 1703966"

                    OLSection.Keys(4).Name = "Col3"
                    OLSection.Keys(4).Value = "From Char Width 510 Tag 4325406"

                    OLSection.Keys(5).Name = "Col4"
                    OLSection.Keys(5).Value = "SUBJECT Char Width 510 Tag 3604510"

                    OLSection.Keys(6).Name = "Col5"
                    OLSection.Keys(6).Value = "RECEIVED DateTime Tag 235274304"

                    OLSection.Keys(7).Name = "Col6"
                    OLSection.Keys(7).Value = "CREATED DateTime Tag 805765184"

                    OLSection.Keys(8).Name = "Col7"
                    OLSection.Keys(8).Value = "MODIFIED DateTime Tag 805830720"

                    OLSection.Keys(9).Name = "Col8"
                    OLSection.Keys(9).Value = "BODY Memo Tag 268435486"

            End Select


            ' The type name and count are logged before the properties are turned into columns.
            userProperties = outlookFolder.UserDefinedProperties
            File.AppendAllText(logFile, TypeName(userProperties) & vbCrLf)
            File.AppendAllText(logFile, userProperties.Count & vbCrLf)
            Dim fieldtype As String
            ' Column numbering is reset on every pass. User columns start at Col9, right after the
            ' fixed eight. Appointment, task and note folders start them at Col21 instead, which
            ' leaves Col9 through Col20 as the file already has them.
            colnum = 9

            Select Case outlookFolder.DefaultItemType


                Case Outlook.OlItemType.olAppointmentItem, Outlook.OlItemType.olTaskItem, Outlook.OlItemType.olNoteItem
                    colnum = 21

            End Select

            For Each uDef1 In userProperties
                File.AppendAllText(logFile, CType(uDef1.Type, Integer) & vbCrLf)
                File.AppendAllText(logFile, uDef1.Type.ToString & vbCrLf)
                ' Matches on the enum's name string. Any type not listed falls back to text, so a
                ' yes/no property named Done becomes `"Done" Bit ` and an unlisted type becomes
                ' `"Name" Char Width 510 `. The surrounding spaces let the text be joined straight
                ' after the quoted name.
                Select Case uDef1.Type.ToString
                    Case "olText" : fieldtype = " Char Width 510 "
                    Case "olYesNo" : fieldtype = " Bit "
                    Case "olNumber" : fieldtype = " Float "
                    Case "olPercent" : fieldtype = " Float "
                    Case "olDateTime" : fieldtype = " DateTime "
                    Case "olFormula" : fieldtype = " Char Width 510 "
                    Case "olCurrency" : fieldtype = " Currency "
                    Case Else : fieldtype = " Char Width 510 "
                End Select
                Dim sql As String = ""

                MyMessage.Label1.Text = "Adding  " & outlookFolder.Name & " - " & uDef1.Name
                MyMessage.Label1.Refresh()

                ' The log line has no separators between its parts; for example, folder Contacts,
                ' column 9, property Region gives "ContactsCol9Region Char Width 510 ".
                File.AppendAllText(logFile, outlookFolder.Name & "Col" & colnum & uDef1.Name & fieldtype & vbCrLf)
                ' Up to Col20, the existing key at position colnum + 1 is renamed and overwritten;
                ' for example, Col9 goes to Keys(10). From Col21 on, a new key is appended to the
                ' end of the section.
                If colnum <= 20 Then
                    OLSection.Keys(colnum + 1).Name = "Col" & colnum
                    ' The property name is wrapped in double quotes so that names containing
                    ' spaces stay a single column name.
                    OLSection.Keys(colnum + 1).Value = """" & uDef1.Name & """" & fieldtype
                Else
                    t = OLSection.Keys.Add("Col" & colnum, """" & uDef1.Name & """" & fieldtype)
                End If


                colnum = colnum + 1
                ' colnum has already been advanced, so the loop stops once Col253 has been
                ' written. The item-type columns below keep counting from 254.
                If colnum > 253 Then Exit For


            Next

            ' Combined by bitwise Or into every tag resolved at run time below.
            Dim property_dispatch_id As Integer = 30
            Select Case outlookFolder.DefaultItemType

                ' Contact columns mix literal tags with tags obtained from the wrapper's
                ' GetIDsFromNames. Each column takes the current colnum and then advances it, so
                ' column numbers follow the order of these lines.
                Case Outlook.OlItemType.olContactItem
                    Dim sItem, safeitem, SafeTask, safeContact
                    Dim cItem As Outlook.ContactItem
                    ' Resolving the named IDs goes through the SafeContactItem wrapper. The
                    ' wrapper needs a real item, taken from the first item in the folder, or a new
                    ' unsaved contact when that first item is missing or not a contact.
                    safeContact = CreateObject("SalesOutlookOMG.SafeContactItem")
                    ' TryCast yields Nothing when the folder is empty or its first item is not a
                    ' contact. In that case a new, unsaved contact is created in its place.
                    cItem = TryCast(outlookFolder.Items.GetFirst, Outlook.ContactItem)
                    If cItem Is Nothing Then cItem = outlookFolder.Items.Add(Outlook.OlItemType.olContactItem)
                    File.AppendAllText(logFile, "Default Contact " & cItem.Subject & vbCrLf)
                    ' The wrapper must hold an item before any GetIDsFromNames call below.
                    safeContact.item = cItem
                    File.AppendAllText(logFile, TypeName(safeContact) & vbCrLf)

                    ' Numbering continues after the user properties; for example, with three user
                    ' properties, GIVEN_NAME lands in Col12 and SURNAME in Col13.
                    t = OLSection.Keys.Add("Col" & colnum, "GIVEN_NAME Char Width 510 Tag 973471774")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "SURNAME Char Width 510 Tag 974192670")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, """JOB TITLE"" Char Width 510 Tag 974585886")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, """DEPARTMENT_NAME"" Char Width 510 Tag 974651422")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, """FULL NAME"" Char Width 510 Tag 805371934")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, """TITLE"" Char Width 510 Tag -3317366753")
                    colnum = colnum + 1
                    Dim sLongID As Integer
                    ' The reset matters under On Error Resume Next: if the lookup raises, the
                    ' assignment is skipped, and the column gets tag 0 rather than the previous
                    ' column's tag. Each resolved ID is then Or'ed with 30; for example, an ID of
                    ' 65536 becomes 65566.
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32773) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """FILE AS"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "WEB_PAGE Char Width 510 Tag -2143158242")
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32898) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, "EMAIL1ADDRESSTYPE Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32896) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, "EMAIL1DISPLAYNAME Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32899) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, "EMAIL1 Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32915) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, "EMAIL2 Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32931) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, "EMAIL3 Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "ASSISTANT Char Width 510 Tag 976224286")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "ASSISTANT_TELEPHONE_NUMBER Char Width 510 Tag 976093214")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "BIRTHDAY Char Width 510 Tag 977403968")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "COMPANY Char Width 510 Tag 974520350")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "ANNIVERSARY Char Width 510 Tag -3317628864")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "PROFESSION Char Width 510 Tag -3317301217")
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32795) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """BUSINESSADDRESS"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32837) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """BUSINESSADDRESSSTREET"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32838) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """BUSINESSADDRESSCITY"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32839) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """BUSINESSADDRESSSTATE"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32840) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """BUSINESSADDRESSPOSTALCODE"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "STREET_ADDRESS Char Width 510 Tag -3319201761")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "LOCALITY Char Width 510 Tag -3319332833")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "STATE_OR_PROVINCE Char Width 510 Tag -3319267297")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "POSTAL_CODE Char Width 510 Tag -3319136225")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "BUSINESSADDRESSPOSTOFFICEBOX Char Width 510 Tag -3319070689")

                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "BUSINESSADDRESSCOUNTRY Char Width 510 Tag -3319398369")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "BUSINESS_TELEPHONE_NUMBER Char Width 510 Tag 973602846")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "BUSINESS2_TELEPHONE_NUMBER Char Width 510 Tag 974848030")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "BUSINESS_FAX_NUMBER Char Width 510 Tag 975437854")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "MOBILE_TELEPHONE_NUMBER Char Width 510 Tag 974913566")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "PRIMARY_TELEPHONE_NUMBER Char Width 510 Tag -3320184801")
                    colnum = colnum + 1
                    'change home address
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32794) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """HOMEADDRESS"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_ADDRESS_STREET Char Width 510 Tag -3315793889")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_ADDRESS_CITY Char Width 510 Tag -3316056033")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315859425")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315924961")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_TELEPHONE_NUMBER Char Width 510 Tag 973668382")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_FAX_NUMBER Char Width 510 Tag 975503390")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "HOME_ADDRESS_COUNTRY Char Width 510 Tag -3315990497")
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32796) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """OTHERADDRESS"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "OTHER_ADDRESS_STREET Char Width 510 Tag 979566622")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "OTHER_ADDRESS_CITY Char Width 510 Tag -3315662817")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "OTHER_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315466209")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "OTHER_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315531745")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "OTHER_TELEPHONE_NUMBER Char Width 510 Tag 975110174")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "MIDDLE_NAME Char Width 510 Tag 977535006")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "INITIALS Char Width 510 Tag 973733918")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "SPOUSE_NAME Char Width 510 Tag 977797150")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "OFFICE_LOCATION Char Width 510 Tag 974716958")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "WEDDING_ANNIVERSARY Char Width 510 Tag 977338398")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "NICKNAME Char Width 510 Tag 978255902")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, """MODIFIED BY"" Char Width 510 Tag 1073348638")
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32847) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """USER1"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32848) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """USER2"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32849) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """USER3"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    sLongID = 0
                    sLongID = safeContact.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32850) Or property_dispatch_id
                    t = OLSection.Keys.Add("Col" & colnum, """USER4"" Char Width 510 Tag " & sLongID)
                    colnum = colnum + 1
                    ' Closes the contact with olDiscard, so the placeholder created when no
                    ' contact was found is thrown away, not saved. The COM reference is then
                    ' released and a collection forced, so the item does not linger in the
                    ' folder's process.
                    cItem.Close(Outlook.OlInspectorClose.olDiscard)
                    Marshal.ReleaseComObject(cItem)
                    GC.Collect()
                    cItem = Nothing
                    ' The wrapper is closed the same way and then dropped.
                    safeContact.close(Outlook.OlInspectorClose.olDiscard)
                    safeContact = Nothing

                ' Post and note folders get no item-type columns; only the Index1 key follows.
                Case Outlook.OlItemType.olPostItem

                Case Outlook.OlItemType.olTaskItem

                    ' Task columns all use literal tags. They start at Col21 plus the number of
                    ' user properties, because task folders begin numbering user columns at 21.
                    t = OLSection.Keys.Add("Col" & colnum, "OWNER Char Width 510 Tag -2108293090")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "STARTDATE DateTime Tag -2145517504")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "DUEDATE DateTime Tag -2145648576")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "STATUS Float Tag -2108293090")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, """% Complete"" Float Tag -2110193659")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "COMPLETE Bit Tag -2145124341")
                    colnum = colnum + 1

                Case Outlook.OlItemType.olAppointmentItem

                    ' The appointment wrapper is given a new, unsaved appointment from the folder.
                    ' LOCATION's tag is resolved through it using a different property-set string
                    ' from the contact lookups.
                    Dim safeAppt = CreateObject("SalesOutlookOMG.SafeAppointmentItem")
                    safeAppt.item = outlookFolder.Items.Add(Outlook.OlItemType.olAppointmentItem)
                    t = OLSection.Keys.Add("Col" & colnum, "Start_Date DateTime Tag -2147155904")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "End_Date DateTime Tag -2147090368")
                    colnum = colnum + 1
                    t = OLSection.Keys.Add("Col" & colnum, "LOCATION Char Width 510 Tag " & (safeAppt.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33288) Or property_dispatch_id))
                    colnum = colnum + 1
                Case Outlook.OlItemType.olNoteItem
            End Select
            ' Added after every column for each folder, including the folders whose leading
            ' columns were skipped above.
            t = OLSection.Keys.Add("Index1", "Primary +Subject` 10")

            ' Logs every section in the file, not only this folder's, reusing OLSection and t.
            ' OLSection is no longer needed for this folder by this point.
            For Each OLSection In ini.Sections
                File.AppendAllText(logFile, OLSection.Name & vbCrLf)
                For Each t In OLSection.Keys
                    File.AppendAllText(logFile, " " & t.Name & " = " & t.Value & vbCrLf)
                Next
            Next


            ' Saved before recursing, so the file on disk already holds this folder's section when
            ' UpdateSchemaINI runs for its subfolders.
            ini.Save(documentsPath & "\schema.ini")

            ' Recursion happens only for folders that have subfolders, and the same profile is
            ' passed along.
            If outlookFolder.Folders.Count > 0 Then UpdateSchemaINI(outlookFolder, myprofile)


            colnum = 21


            ' Drops this pass's copy of the file; the next folder loads its own from disk.
            ini = Nothing
        Next
    End Sub

End Module
