Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.IO
Imports MetroFramework.Components
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports System.Runtime.InteropServices

Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' mFolder is late bound, so any object that exposes Folders works, and only its direct child
    ''' folders are walked here. myprofile is not read in this method; it is only passed on with
    ''' subfolders.
    ''' </summary>
    Shared Sub UpdateSchemaINIold(ByRef mFolder As Object, myprofile As String)
        ' x holds the number of the next ColN key in the current folder's section. The fixed Col1
        ' to Col8 writes use literal key names, and x is set again before its first use, so this
        ' initial 8 is never written as a column number.
        Dim x = 8
        Dim returnValue As Long

        ' If APPDATA is not set, the call returns Nothing and the concatenation yields just
        ' "\Microsoft\Access", so the INI path is resolved from the root of the current drive.
        Dim dirPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"
        ' From here on a failing statement is skipped and execution goes on with the next one, so
        ' a folder that fails part way still gets its remaining keys and the loop continues with
        ' the next folder.
        On Error Resume Next
        Dim tText As String
        Dim fldr As Outlook.MAPIFolder

        ' String.Format receives an already joined string with no placeholders, so it returns the
        ' path unchanged. The log is only appended to, so each run adds a new "Log Started" block
        ' after the earlier ones.
        Dim logFilePath As String = String.Format(gAppPath & "\SalesOutlook-CustomFields.log")
        File.AppendAllText(logFilePath, String.Format("Log Started-- {0}{1}", DateTime.Now, Environment.NewLine))


        For Each fldr In mFolder.Folders
            File.AppendAllText(logFilePath, fldr.Name & vbCrLf)
            ' Refresh repaints the label at once, because this loop keeps the UI thread busy and
            ' the new text would otherwise not be drawn until the method returns.
            MyMessage.Label1.Text = "Adding Custom Fields for " & fldr.Name
            MyMessage.Label1.Refresh()

            ' The four listed names only skip the fixed Col1 to Col8 entries; the user-property,
            ' item-type and index steps below still run for those folders.
            Select Case fldr.Name
                Case "Sticky Notes", "Global Calendar", "Global Tasks", "Alerts"
                    'do nothing 
                Case Else
                    ' The section name is built from the folder name alone, so two folders with
                    ' the same name anywhere in the tree write into one section, and the later one
                    ' replaces matching keys. WritePrivateProfileString creates a missing file,
                    ' section or key and replaces the value of an existing key.
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col1", """Importance"" " & "Integer", dirPath & "\Schema.ini")
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col2", """MESSAGE CLASS"" " & "Char Width 510 Tag 1703966", dirPath & "\Schema.ini")
                    ' Under On Error Resume Next these boxes show only when Err holds an error
                    ' at that moment, so a failed write does not interrupt the folder.
                    If Err.Number <> 0 Then MsgBox(fldr.Name & Err.Description) : Err.Clear()
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col3", """From"" " & "Char Width 510 Tag 4325406", dirPath & "\Schema.ini")
                    If Err.Number <> 0 Then MsgBox(Err.Description) : Err.Clear()
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col4", """SUBJECT"" " & "Char Width 510 Tag 3604510", dirPath & "\Schema.ini")
                    If Err.Number <> 0 Then MsgBox(Err.Description) : Err.Clear()
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col5", """RECEIVED"" " & "DateTime Tag 235274304", dirPath & "\Schema.ini")
                    If Err.Number <> 0 Then MsgBox(Err.Description) : Err.Clear()
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col6", """CREATED"" " & "DateTime Tag 805765184", dirPath & "\Schema.ini")
                    If Err.Number <> 0 Then MsgBox(Err.Description) : Err.Clear()
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col7", """MODIFIED"" " & "DateTime Tag 805830720", dirPath & "\Schema.ini")
                    If Err.Number <> 0 Then MsgBox(Err.Description) : Err.Clear()
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col8", """BODY"" " & "Memo Tag 268435486", dirPath & "\Schema.ini")
                    If Err.Number <> 0 Then MsgBox(Err.Description) : Err.Clear()

            End Select
            ' The folder's user-defined properties are read once. Their type name and count are
            ' logged before any columns are written, so the log shows how many property columns to
            ' expect.
            Dim u As UserDefinedProperties
            u = fldr.UserDefinedProperties
            File.AppendAllText(logFilePath, TypeName(u) & vbCrLf)
            File.AppendAllText(logFilePath, u.Count & vbCrLf)
            ' User properties start at Col9, directly after the eight fixed columns.
            x = 9
            ' Appointment, task and note folders start their user properties at Col21 instead, so
            ' this method writes no Col9 to Col20 keys in their sections.
            Select Case fldr.DefaultItemType
                Case Is = OlItemType.olAppointmentItem, Is = OlItemType.olTaskItem, Is = OlItemType.olNoteItem
                    x = 21
            End Select


            For Each d As UserDefinedProperty In u
                ' Concatenating d.Type logs its numeric enum value, while ToString on the next
                ' line logs the enum member name; the Select below matches on that name.
                File.AppendAllText(logFilePath, d.Type & vbCrLf)
                File.AppendAllText(logFilePath, d.Type.ToString & vbCrLf)
                ' Maps the Outlook property type to Schema.ini type text. olText, olFormula and
                ' any unlisted type become Char Width 510, olYesNo becomes Bit, olNumber and
                ' olPercent become Float, olDateTime becomes DateTime and olCurrency becomes
                ' Currency. The surrounding spaces keep the type apart from the quoted name.
                Select Case d.Type.ToString
                    Case "olText"
                        tText = " Char Width 510 "
                    Case "olYesNo"
                        tText = " Bit "
                    Case "olNumber"
                        tText = " Float "
                    Case "olPercent"
                        tText = " Float "
                    Case "olDateTime"
                        tText = " DateTime "
                    Case "olFormula"
                        tText = " Char Width 510 "
                    Case "olCurrency"
                        tText = " Currency "
                    Case Else
                        tText = " Char Width 510 "

                End Select
                Dim formType As String = ""

                MyMessage.Label1.Text = "Adding  " & fldr.Name & " - " & d.Name
                MyMessage.Label1.Refresh()
                ' The log line joins the folder name, "Col", the number and the property name
                ' without separators, so a property Region in folder Contacts at x = 9 logs as
                ' ContactsCol9Region followed by its type text.
                File.AppendAllText(logFilePath, fldr.Name & "Col" & x & d.Name & " " & tText & vbCrLf)


                ' The property name is wrapped in double quotes so names containing spaces stay
                ' one field. For a text property Region at x = 9, the key is Col9 and the value is
                ' "Region" Char Width 510 with a trailing space.
                returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """" & d.Name & """" & tText, dirPath & "\Schema.ini")
                x = x + 1
                ' Stops the property columns once x passes 253. Starting at 9, at most 245
                ' properties are written (Col9 to Col253), the rest are dropped, and the item-type
                ' step then continues from Col254.
                If x > 253 Then
                    Exit For
                End If
            Next

            ' sendx is ORed into each tag obtained from GetIDsFromNames, setting the bits of 30
            ' (binary 11110). An ID with those bits clear, such as 65536, becomes 65566.
            Dim sendx As Integer
            sendx = 30

            Select Case fldr.DefaultItemType
                ' Contact folders add 60 columns after the user properties, and each write is
                ' followed by x = x + 1. For a contact folder with three user properties, x runs
                ' from 9 to 12, this block fills Col12 to Col71 and x ends at 72.
                Case Is = OlItemType.olContactItem
                    Dim mSafeMapi As Object

                    ' The wrapper is a late-bound COM object created by ProgID. If creation fails,
                    ' the error is skipped, and each later lookup through it fails as well.
                    mSafeMapi = CreateObject("SalesOutlookOMG.SafeContactItem")

                    Dim mItem As ContactItem
                    ' An empty folder gives a new unsaved contact, so the lookups have an item.
                    mItem = TryCast(fldr.Items.GetFirst, ContactItem)
                    If mItem Is Nothing Then mItem = fldr.Items.Add(OlItemType.olContactItem)
                    File.AppendAllText(logFilePath, "Default Contact " & mItem.Subject & vbCrLf)
                    ' The wrapper is given the contact before any lookup, because GetIDsFromNames
                    ' is called on the wrapper rather than on the folder or item.
                    mSafeMapi.item = mItem
                    File.AppendAllText(logFilePath, TypeName(mSafeMapi) & vbCrLf)
                    ' From here on the order of the writes fixes the column numbers. Inserting or
                    ' removing one write shifts every later ColN in the section, and on a rerun
                    ' any old keys past the new last column remain in the file.
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "GIVEN_NAME Char Width 510 Tag 973471774", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "SURNAME Char Width 510 Tag 974192670", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """JOB TITLE"" Char Width 510 Tag 974585886", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """DEPARTMENT_NAME"" Char Width 510 Tag 974651422", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """FULL NAME"" Char Width 510 Tag 805371934", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """TITLE"" Char Width 510 Tag -3317366753", dirPath & "\Schema.ini")

                    x = x + 1
                    Dim myval As Integer = 0
                    ' Looks up a tag for the GUID and 32773 through the wrapper and ORs in sendx;
                    ' the number that results is written verbatim after Tag. myval starts at 0, so
                    ' if the lookup fails, the column is written with Tag 0.
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32773) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """FILE AS"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "WEB_PAGE Char Width 510 Tag -2143158242", dirPath & "\Schema.ini")
                    x = x + 1

                    ' myval is set back to 0 before each lookup. If a lookup fails under On Error
                    ' Resume Next, the assignment is skipped and the tag written is 0 rather than
                    ' the previous column's value.
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32898) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "EMAIL1ADDRESSTYPE Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32896) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "EMAIL1DISPLAYNAME Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32899) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "EMAIL1 Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32915) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "EMAIL2 Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32931) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "EMAIL3 Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "ASSISTANT Char Width 510 Tag 976224286", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "ASSISTANT_TELEPHONE_NUMBER Char Width 510 Tag 976093214", dirPath & "\Schema.ini")


                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "BIRTHDAY Char Width 510 Tag 977403968", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "COMPANY Char Width 510 Tag 974520350", dirPath & "\Schema.ini")


                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "ANNIVERSARY Char Width 510 Tag -3317628864", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "PROFESSION Char Width 510 Tag -3317301217", dirPath & "\Schema.ini")

                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32795) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """BUSINESSADDRESS"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32837) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """BUSINESSADDRESSSTREET"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32838) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """BUSINESSADDRESSCITY"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32839) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """BUSINESSADDRESSSTATE"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32840) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """BUSINESSADDRESSPOSTALCODE"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "STREET_ADDRESS Char Width 510 Tag -3319201761", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "LOCALITY Char Width 510 Tag -3319332833", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "STATE_OR_PROVINCE Char Width 510 Tag -3319267297", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "POSTAL_CODE Char Width 510 Tag -3319136225", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "BUSINESSADDRESSPOSTOFFICEBOX Char Width 510 Tag -3319070689", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "BUSINESSADDRESSCOUNTRY Char Width 510 Tag -3319398369", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "BUSINESS_TELEPHONE_NUMBER Char Width 510 Tag 973602846", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "BUSINESS2_TELEPHONE_NUMBER Char Width 510 Tag 974848030", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "BUSINESS_FAX_NUMBER Char Width 510 Tag 975437854", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "MOBILE_TELEPHONE_NUMBER Char Width 510 Tag 974913566", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "PRIMARY_TELEPHONE_NUMBER Char Width 510 Tag -3320184801", dirPath & "\Schema.ini")

                    x = x + 1
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32794) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """HOMEADDRESS"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_ADDRESS_STREET Char Width 510 Tag -3315793889", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_ADDRESS_CITY Char Width 510 Tag -3316056033", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315859425", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315924961", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_TELEPHONE_NUMBER Char Width 510 Tag 973668382", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_FAX_NUMBER Char Width 510 Tag 975503390", dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "HOME_ADDRESS_COUNTRY Char Width 510 Tag -3315990497", dirPath & "\Schema.ini")

                    x = x + 1
                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32796) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """OTHERADDRESS"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OTHER_ADDRESS_STREET Char Width 510 Tag 979566622", dirPath & "\Schema.ini")


                    x = x + 1
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OTHER_ADDRESS_CITY Char Width 510 Tag -3315662817", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OTHER_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315466209", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OTHER_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315531745", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OTHER_TELEPHONE_NUMBER Char Width 510 Tag 975110174", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "MIDDLE_NAME Char Width 510 Tag 977535006", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "INITIALS Char Width 510 Tag 973733918", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "SPOUSE_NAME Char Width 510 Tag 977797150", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OFFICE_LOCATION Char Width 510 Tag 974716958", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "WEDDING_ANNIVERSARY Char Width 510 Tag 977338398", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "NICKNAME Char Width 510 Tag 978255902", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """MODIFIED BY"" Char Width 510 Tag 1073348638", dirPath & "\Schema.ini")
                    x = x + 1


                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32847) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """USER1"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32848) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """USER2"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32849) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """USER3"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")
                    x = x + 1

                    myval = 0
                    myval = mSafeMapi.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32850) Or sendx
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """USER4"" Char Width 510 Tag " & myval, dirPath & "\Schema.ini")

                    x = x + 1

                    ' Closing with olDiscard drops unsaved changes, so the placeholder contact
                    ' added for an empty folder is not kept. ReleaseComObject and GC.Collect then
                    ' free the .NET references to the item before the next folder is processed.
                    mItem.Close(OlInspectorClose.olDiscard)
                    Runtime.InteropServices.Marshal.ReleaseComObject(mItem)
                    GC.Collect()
                    mItem = Nothing
                    ' The wrapper is closed only after the item it holds has been closed and
                    ' released.
                    mSafeMapi.close(1)
                    mSafeMapi = Nothing
                ' Post and note folders add no columns here, so x stays where the user-property
                ' step left it.
                Case Is = OlItemType.olPostItem

                Case Is = OlItemType.olTaskItem
                    ' Task folders add six columns. For a task folder with two user properties, x
                    ' goes from 21 to 23, this block fills Col23 to Col28 and x ends at 29.
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "OWNER Char Width 510 Tag -2108293090", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "STARTDATE DateTime Tag -2145517504", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "DUEDATE DateTime Tag -2145648576", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "STATUS Float Tag -2108293090", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, """% Complete"" Float Tag -2110193659", dirPath & "\Schema.ini")
                    x = x + 1

                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "COMPLETE Bit Tag -2145124341", dirPath & "\Schema.ini")
                    x = x + 1


                ' Appointment folders add three columns. The wrapper is given a newly added
                ' appointment so the LOCATION tag can be looked up through it, in the same way as
                ' the contact lookups but with a different GUID.
                Case Is = OlItemType.olAppointmentItem
                    Dim mSafeAppt As Object = CreateObject("SalesOutlookOMG.SafeAppointmentItem")
                    mSafeAppt.item = fldr.Items.Add(OlItemType.olAppointmentItem)
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "Start_Date DateTime Tag -2147155904", dirPath & "\Schema.ini")
                    x = x + 1


                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "End_Date DateTime Tag -2147090368", dirPath & "\Schema.ini")
                    x = x + 1

                    ' The parentheses are needed because & binds tighter than Or. Without them,
                    ' the text would be joined first and then ORed with sendx.
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & x, "LOCATION Char Width 510 Tag " & (mSafeAppt.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33288) Or sendx), dirPath & "\Schema.ini")
                    x = x + 1

                Case Is = OlItemType.olNoteItem

            End Select


            ' Index1 is written for each folder, including the four skipped names. The folder
            ' names below add Index2 to Index4, and writing a key with the same name on a later
            ' run replaces its value.
            returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index1", "Primary +Subject` 8", dirPath & "\Schema.ini")
            Select Case fldr.Name

                Case "Account Profiles"
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index2", "Primary +AccountID` 10", dirPath & "\Schema.ini")
                Case "Account Contacts"
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index2", "Primary +AccountID` 10", dirPath & "\Schema.ini")
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index3", "Primary +ContactID` 8", dirPath & "\Schema.ini")
                Case "Notes", "Opportunities", "Customer Service"
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index2", "Primary +AccountID` 10", dirPath & "\Schema.ini")
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index3", "Primary +ContactID` 8", dirPath & "\Schema.ini")
                    returnValue = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Index4", "Primary +OppID` 8", dirPath & "\Schema.ini")
            End Select
            ' Subfolders are passed to UpdateSchemaINI with the same profile, after this folder's
            ' own keys have been written.
            If fldr.Folders.Count > 0 Then UpdateSchemaINI(fldr, myprofile)
            x = 21
        Next
    End Sub

End Class
