' Builds per-folder column definitions for schema.JalviLin from an Outlook folder tree. It walks
' the tree recursively and, for every subfolder whose name matches a section in the user's
' schema.ini, rewrites that folder's section in schema.JalviLin. Each rewritten section gets the
' user-defined properties as columns, sorted by name, then a fixed set of columns chosen by the
' folder's default item type, then columns every matched folder shares, then Index keys for a few
' exact folder names. Some column tags come from a late-bound COM helper created per item type.
' The shared depth counter makes sure the progress log is cleared only by the outermost call. Each
' folder's section is saved before recursing, because every iteration reloads both INI files from
' disk.
Imports System
Imports System.Collections
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Tools
Imports Microsoft.Win32

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports office = Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Windows.Forms

Imports MadMilkman.Ini
Imports System.IO

Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recursion depth of UpdateSchemaINI. It is 0 only during the outermost call, which is the
    ''' only point where the log file is deleted, so nested calls keep appending to one log.
    ''' </summary>
    Private Shared mSchemaDepth As Integer = 0


#Region "Installer/Upgrade - Use this code for next time"

''' <summary>
''' Writes one section to schema.JalviLin for each subfolder of mFolder that already has a matching
''' section in schema.ini, then recurses into that subfolder's own subfolders. Each section gets
''' IdSize and IdBytes copied from schema.ini, Col keys for custom and standard fields, and Index
''' keys for some folder names.
''' </summary>
Public Shared Sub UpdateSchemaINI(ByRef mFolder As Object, ByVal myprofile As String)
    ' This Sub will install information required for certain JalviLin features.

    ' Use everytime you add a field or index to the schema.ini

    Dim mIniKey As MadMilkman.Ini.IniKey, TmpUDP As Outlook.UserDefinedProperty
    Dim mUserProps As Outlook.UserDefinedProperties
    Dim mapiFolder As Outlook.MAPIFolder
    ' Numbers the Col keys. It is reset to 1 for each matched folder before any column is written,
    ' so the starting value here never reaches a key.
    Dim mcount As Integer = 8
    Dim TmpTypeString As String
    Dim MySection As MadMilkman.Ini.IniSection = Nothing
    ' APPDATA is the current user's roaming folder, so schema.ini and schema.JalviLin are both
    ' read from and written to that user's Microsoft\Access folder.
    Dim strALLUSERSAPPDATA As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"
    ' Every runtime error below is skipped and execution moves to the next statement. This covers
    ' Kill on a missing log, Keys.Item on a section with too few keys, a failed CreateObject or a
    ' failed property lookup. A failed statement therefore leaves its target variable unchanged
    ' and does not stop the walk.
    On Error Resume Next

    Dim LogFileName As String
    ' String.Format has no placeholders here, so the result is just the concatenated path of the
    ' log under gAppPath.
    LogFileName = String.Format(gAppPath & "\JalviLin-CustomFields.log")

    ' Only the top-level call starts a fresh log. Recursive calls see a depth of 1 or more and
    ' append to it.
    If mSchemaDepth = 0 Then
        Kill(LogFileName)
    End If


    ' mFolder is late-bound (Object), so Folders and the loop variable are resolved at run time.
    ' Only direct subfolders are visited here; deeper levels come from the recursive call below.
    For Each mapiFolder In mFolder.Folders
        ' Both files are reloaded for every folder, so this iteration starts from what the
        ' previous iteration saved to schema.JalviLin.
        Dim inifile2 As MadMilkman.Ini.IniFile = New MadMilkman.Ini.IniFile
        Dim inifile3 As MadMilkman.Ini.IniFile = New MadMilkman.Ini.IniFile
        inifile3.Load(strALLUSERSAPPDATA & "\schema.JalviLin")
        inifile2.Load(strALLUSERSAPPDATA & "\schema.ini")
        Dim msection As MadMilkman.Ini.IniSection
        ' Set when a schema.ini section for this folder is found. Without it the folder gets no
        ' columns and none of its subfolders are visited.
        Dim mfound As Boolean = False

        ' Sections are checked in file order and the first one matching either test wins because
        ' of the Exit For. If schema.ini has both an Outlook and an Exchange section for the same
        ' folder name, only the one that appears first is used.
        For Each msection In inifile2.Sections
            ' Accepts "1 - 1033 - Outlook - <name>" or "1 - Outlook - <name>". For a folder called
            ' Leads, either [1 - 1033 - Outlook - Leads] or [1 - Outlook - Leads] matches, and
            ' both cases write a section named [1 - 1033 - Outlook - Leads].
            If msection.Name = ("1 - 1033 - Outlook - " & mapiFolder.Name) Or msection.Name = ("1 - Outlook - " & mapiFolder.Name) Then
                System.IO.File.AppendAllText(LogFileName, "[1 - 1033 - Outlook - " & mapiFolder.Name & "]" & vbCrLf)
                ' The first and second keys of the schema.ini section are copied by position as
                ' IdSize and IdBytes, whatever their names are there.
                System.IO.File.AppendAllText(LogFileName, "IdSize=" & msection.Keys.Item(0).Value & vbCrLf)
                System.IO.File.AppendAllText(LogFileName, "IdBytes=" & msection.Keys.Item(1).Value & vbCrLf)
                mfound = True
                ' Removing before adding means a rerun replaces the folder's section instead of
                ' adding keys to an old copy.
                inifile3.Sections.Remove("1 - 1033 - Outlook - " & mapiFolder.Name)
                inifile3.Sections.Add("1 - 1033 - Outlook - " & mapiFolder.Name)
                ' Finds the newly added section object. MySection is left pointing at it, and the
                ' mySection references further down are the same variable because VB names are
                ' case-insensitive, so every Col and Index key lands in this section.
                For Each MySection In inifile3.Sections
                    If MySection.Name = ("1 - 1033 - Outlook - " & mapiFolder.Name) Then
                        MySection.Keys.Add("IdSize", msection.Keys.Item(0).Value)
                        MySection.Keys.Add("IdBytes", msection.Keys.Item(1).Value)
                        Exit For
                    End If
                Next
                Exit For
            End If
            ' Handles the "1 - 1033 - Exchange - <name>" variant. The section written to
            ' schema.JalviLin keeps the Exchange name rather than the Outlook one.
            If msection.Name = ("1 - 1033 - Exchange - " & mapiFolder.Name) Or msection.Name = ("1 - Outlook - " & mapiFolder.Name) Then
                System.IO.File.AppendAllText(LogFileName, "[1 - 1033 - Outlook - " & mapiFolder.Name & "]" & vbCrLf)
                System.IO.File.AppendAllText(LogFileName, "IdSize=" & msection.Keys.Item(0).Value & vbCrLf)
                System.IO.File.AppendAllText(LogFileName, "IdBytes=" & msection.Keys.Item(1).Value & vbCrLf)
                mfound = True
                inifile3.Sections.Remove("1 - 1033 - Exchange - " & mapiFolder.Name)
                inifile3.Sections.Add("1 - 1033 - Exchange - " & mapiFolder.Name)
                For Each MySection In inifile3.Sections
                    If MySection.Name = ("1 - 1033 - Exchange - " & mapiFolder.Name) Then
                        MySection.Keys.Add("IdSize", msection.Keys.Item(0).Value)
                        MySection.Keys.Add("IdBytes", msection.Keys.Item(1).Value)
                        Exit For
                    End If
                Next
                Exit For

            End If
        Next
        If mfound = True Then

            ' Refresh repaints the label at once, since this loop does not return to the message
            ' loop between folders.
            MyMessage.Label1.Text = "Adding Custom Fields for " & mapiFolder.Name
            MyMessage.Label1.Refresh()
            ' User-defined properties of the folder become the first columns, Col1 onward.
            mUserProps = mapiFolder.UserDefinedProperties
            mcount = 1
            Select Case mapiFolder.DefaultItemType
                Case Outlook.OlItemType.olTaskItem, Outlook.OlItemType.olNoteItem, Outlook.OlItemType.olAppointmentItem
                Case Outlook.OlItemType.olContactItem
            End Select

            ' Collects name to type-string pairs so the custom columns are numbered in key order
            ' rather than in the folder's property order. Adding a duplicate name raises an error,
            ' which On Error Resume Next skips, so the first entry stays.
            Dim msortedlist As SortedList(Of String, String) = New SortedList(Of String, String)

            For Each TmpUDP In mUserProps
                ' Property names longer than 32 characters are left out entirely and are not
                ' logged.
                If Len(TmpUDP.Name) > 32 Then
                    Continue For
                End If
                ' The raw property type is logged before mapping, so the log shows types that end
                ' up mapped to nothing.
                System.IO.File.AppendAllText(LogFileName, TmpUDP.Type.ToString & vbCrLf)
                ' The enum value's name selects the column type text. For example, olText becomes
                ' " Char Width 510 " and olPercent becomes " Float ". Any other type gives an
                ' empty string and is dropped unless the memo rule below applies.
                Select Case TmpUDP.Type.ToString
                    Case "olText"
                        TmpTypeString = " Char Width 510 "
                    Case "olYesNo"
                        TmpTypeString = " Bit "
                    Case "olNumber"
                        TmpTypeString = " Float "
                    Case "olPercent"
                        TmpTypeString = " Float "
                    Case "olDateTime"
                        TmpTypeString = " DateTime "
                    Case "olInteger"
                        TmpTypeString = " Integer "
                    Case "olCurrency"
                        TmpTypeString = " Currency "
                    Case Else
                        TmpTypeString = ""
                End Select

                ' A name containing "-MEMO" in any letter case is always typed Memo. This
                ' overrides the mapped type and also keeps properties whose type had no mapping.
                ' For example, "Call-Memo" of type olText becomes " Memo ".
                If InStr(UCase(TmpUDP.Name), "-MEMO") > 0 Then
                    TmpTypeString = " Memo "
                End If

                ' Only properties with a type string become columns. The log line after this
                ' records every property, including those skipped.
                If TmpTypeString <> "" Then
                    msortedlist.Add(TmpUDP.Name, TmpTypeString)
                End If
                System.IO.File.AppendAllText(LogFileName, TmpUDP.Name & " " & TmpTypeString & vbCrLf)
            Next

            Dim tmpmcount As Integer = 0
            ' Walks the sorted list by index so that Keys and Values stay paired.
            For tmpmcount = 0 To msortedlist.Count - 1
                MyMessage.Label1.Text = "Adding  " & mapiFolder.Name & " - " & msortedlist.Keys(tmpmcount)
                MyMessage.Label1.Refresh()
                ' The value is the quoted name followed by the type string. Property "Region" of
                ' type olText gives Col1="Region" Char Width 510, with a trailing space from the
                ' type text.
                mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & msortedlist.Keys(tmpmcount) & Chr(34) & msortedlist.Values(tmpmcount))
                mcount += 1
                ' The cap applies only to custom columns. Once mcount passes 255 no more custom
                ' fields are added, but the standard columns below keep numbering from there.
                If mcount > 255 Then
                    Exit For
                End If
            Next
            ' iwidth (30) is ORed into looked-up IDs for text columns and igreen (64) into the two
            ' task date IDs. In binary, 30 is 11110 and 64 is 1000000, so each OR sets only those
            ' bits of the returned ID.
            Dim iwidth = 30, igreen = 64, ilabel = 4, ilabel2 = 5, iformat = 4, itag = 3

            Select Case mapiFolder.DefaultItemType
                Case Outlook.OlItemType.olContactItem
                    Dim mySafeItem As Object
                    ' Late-bound COM object created by ProgID. Its GetIDsFromNames calls below
                    ' supply tags for columns whose tag is not written as a literal.
                    mySafeItem = CreateObject("JalviLinOMG.SafeContactItem")
                    System.IO.File.AppendAllText(LogFileName, " Safe Contact " & TypeName(mySafeItem) & vbCrLf)

                    ' Uses the folder's first item. If the folder is empty or its first item is
                    ' not a contact, TryCast gives Nothing and a new, unsaved contact is created
                    ' only so the helper has an item to work with.
                    Dim myitem As Outlook.ContactItem = TryCast(mapiFolder.Items.GetFirst, Outlook.ContactItem)
                    If myitem Is Nothing Then myitem = mapiFolder.Items.Add(Outlook.OlItemType.olContactItem)
                    mySafeItem.Item = myitem
                    ' Contact columns continue numbering after the custom ones. A contact folder
                    ' with three custom fields gets GIVEN_NAME as Col4 and SURNAME as Col5.
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "GIVEN_NAME Char Width 510 Tag 973471774")
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "SURNAME Char Width 510 Tag 974192670")
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "JOB TITLE" & Chr(34) & " Char Width 510 Tag 974585886")
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "DEPARTMENT_NAME" & Chr(34) & " Char Width 510 Tag 974651422")
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "FULL NAME" & Chr(34) & " Char Width 510 Tag 805371934")
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Prefix" & Chr(34) & " Char Width 510 Tag -3317366753")
                    mcount += 1
                    Dim intPropID As Integer = 0
                    'FILE AS
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32773) Or iwidth
                    ' The tag is the helper's ID ORed with 30. Because intPropID starts at 0, a
                    ' lookup error skipped by On Error Resume Next writes Tag 0 here.
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "FILE AS" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'WEB_PAGE
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "WEB_PAGE Char Width 510 Tag -2143158242")
                    mcount += 1

                    'EMAIL1ADDRESSTYPE
                    intPropID = 0
                    ' Resetting before each lookup means a lookup that fails writes Tag 0 rather
                    ' than the previous field's ID.
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32898) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "EMAIL1ADDRESSTYPE Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'EMAIL1DISPLAYNAME
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32896) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "EMAIL1DISPLAYNAME Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'EMAIL1
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32899) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "EMAIL1 Char Width 510 Tag " & intPropID)
                    ' Logs the Email1 tag so the looked-up value can be checked after a run.
                    System.IO.File.AppendAllText(LogFileName, " Safe Contact Email 1 " & intPropID & vbCrLf)
                    mcount += 1

                    'EMAIL2
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32915) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "EMAIL2 Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'EMAIL3
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32931) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "EMAIL3 Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'FIRST & LAST
                    'FIRST
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "First" & Chr(34) & " Char Width 510")
                    ' First, Last, Email Address and the Business Address columns that follow
                    ' carry no Tag, unlike the columns around them.
                    mcount += 1

                    'LAST
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Last" & Chr(34) & " Char Width 510")
                    mcount += 1

                    'EMAIL
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Email Address" & Chr(34) & " Char Width 510")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Business Address Street" & Chr(34) & " Char Width 510")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Business Address City" & Chr(34) & " Char Width 510")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Business Address State" & Chr(34) & " Char Width 510")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Business Address Postal Code" & Chr(34) & " Char Width 510")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Business Address Country/Region" & Chr(34) & " Char Width 510")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "ASSISTANT Char Width 510 Tag 976224286")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "ASSISTANT_TELEPHONE_NUMBER Char Width 510 Tag 976093214")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BIRTHDAY Char Width 510 Tag 977403968")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "COMPANY Char Width 510 Tag 974520350")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "ANNIVERSARY Char Width 510 Tag -3317628864")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "PROFESSION Char Width 510 Tag -3317301217")
                    mcount += 1
                    'ADDRESS
                    intPropID = 0
                    ' The business address and its parts get looked-up tags, each ORed with 30
                    ' like the other text columns. The STREET_ADDRESS group after them uses
                    ' literal tags.
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32795) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "BUSINESSADDRESS" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'ADDRESS1
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32837) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "BUSINESSADDRESSSTREET" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'CITY
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32838) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "BUSINESSADDRESSCITY" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'STATE
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32839) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "BUSINESSADDRESSSTATE" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'ZIP
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32840) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "BUSINESSADDRESSPOSTALCODE" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'STREET ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "STREET_ADDRESS Char Width 510 Tag -3319201761")
                    mcount += 1

                    'LOCALITY
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "LOCALITY Char Width 510 Tag -3319332833")
                    mcount += 1

                    'STATE_OR_PROVINCE
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "STATE_OR_PROVINCE Char Width 510 Tag -3319267297")
                    mcount += 1

                    'POSTAL_CODE
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "POSTAL_CODE Char Width 510 Tag -3319136225")
                    mcount += 1

                    'POST OFFICE BOX
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BUSINESSADDRESSPOSTOFFICEBOX Char Width 510 Tag -3319070689")
                    mcount += 1

                    'COUNTRY
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BUSINESSADDRESSCOUNTRY Char Width 510 Tag -3319398369")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BUSINESS_TELEPHONE_NUMBER Char Width 510 Tag 973602846")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BUSINESS2_TELEPHONE_NUMBER Char Width 510 Tag 974848030")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BUSINESS_FAX_NUMBER Char Width 510 Tag 975437854")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "MOBILE_TELEPHONE_NUMBER Char Width 510 Tag 974913566")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "PRIMARY_TELEPHONE_NUMBER Char Width 510 Tag -3320184801")
                    mcount += 1

                    'HOMEADDRESS
                    intPropID = 0
                    ' The home address block starts with a looked-up HOMEADDRESS tag. The
                    ' following HOME_ columns use literal tags.
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32794) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "HOMEADDRESS" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_ADDRESS_STREET Char Width 510 Tag -3315793889")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_ADDRESS_CITY Char Width 510 Tag -3316056033")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315859425")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315924961")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_TELEPHONE_NUMBER Char Width 510 Tag 973668382")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_FAX_NUMBER Char Width 510 Tag 975503390")
                    mcount += 1

                    'COUNTRY
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "HOME_ADDRESS_COUNTRY Char Width 510 Tag -3315990497")
                    mcount += 1
                    'OTHERADDRESS
                    intPropID = 0
                    ' Same pattern for the other address: one looked-up tag, then literal tags for
                    ' its parts.
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32796) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "OTHERADDRESS" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1
                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "OTHER_ADDRESS_STREET Char Width 510 Tag 979566622")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "OTHER_ADDRESS_CITY Char Width 510 Tag -3315662817")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "OTHER_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag -3315466209")
                    mcount += 1

                    'ADDRESS
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "OTHER_ADDRESS_POSTAL_CODE Char Width 510 Tag -3315531745")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "OTHER_TELEPHONE_NUMBER Char Width 510 Tag 975110174")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "MIDDLE_NAME Char Width 510 Tag 977535006")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "INITIALS Char Width 510 Tag 973733918")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "SPOUSE_NAME Char Width 510 Tag 977797150")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "OFFICE_LOCATION Char Width 510 Tag 974716958")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "WEDDING_ANNIVERSARY Char Width 510 Tag 977338398")
                    mcount += 1



                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "NICKNAME Char Width 510 Tag 978255902")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                    mcount += 1

                    'USER1 - User Selected
                    intPropID = 0
                    intPropID = 0
                    ' USER1 to USER4 all use the same property-set string with consecutive numeric
                    ' IDs, each result ORed with 30.
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32847) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "USER1" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'USER2 - User Selected
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32848) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "USER2" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'USER3 - User Selected
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32849) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "USER3" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1

                    'USER4 - User Selected
                    intPropID = 0
                    intPropID = mySafeItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", 32850) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "USER4" & Chr(34) & " Char Width 510 Tag " & intPropID)
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "IM Address" & Chr(34) & " Char Width 510 Tag 2153054238")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Account" & Chr(34) & " Char Width 510 Tag 973078558")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Hobbies" & Chr(34) & " Char Width 510 Tag 977469470")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Location" & Chr(34) & " Char Width 510 Tag 973930526")
                    mcount += 1

                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Referred By" & Chr(34) & " Char Width 510 Tag 977731614")
                    mcount += 1


                    ' Closing with olDiscard drops any changes, so a contact created only for the
                    ' lookups is not saved to the folder.
                    myitem.Close(Outlook.OlInspectorClose.olDiscard)
                    ' Releases the COM reference to the item and forces a collection, so Outlook
                    ' is not left holding the item.
                    If TypeName(myitem) <> "Nothing" Then
                        Call System.Runtime.InteropServices.Marshal.ReleaseComObject(myitem)
                        Call GC.Collect()
                    End If
                    myitem = Nothing
                    If TypeName(myitem) <> "Nothing" Then
                        Call System.Runtime.InteropServices.Marshal.ReleaseComObject(myitem)
                        Call GC.Collect()
                    End If

                    ' The helper is closed through late binding, then its reference is dropped.
                    mySafeItem.close(Outlook.OlInspectorClose.olDiscard)
                    mySafeItem = Nothing
                ' Post folders get only this one type-specific column before the common ones.
                Case Outlook.OlItemType.olPostItem
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                    mcount += 1

                Case Outlook.OlItemType.olTaskItem
                    Dim myitem As Outlook.TaskItem
                    Dim mySafeItem As Object
                    ' Task folders use a task helper and the same fallback, creating a new task
                    ' item when the first item is missing or is not a task.
                    mySafeItem = CreateObject("JalviLinOMG.SafeTaskItem")
                    myitem = TryCast(mapiFolder.Items.GetFirst, Outlook.TaskItem)
                    If myitem Is Nothing Then myitem = mapiFolder.Items.Add(Outlook.OlItemType.olTaskItem)
                    mySafeItem.Item = myitem
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                    mcount += 1
                    ' The lookup result is an Integer ORed with iwidth or igreen and is stored as
                    ' a String, so the tag is written as decimal text. A failed lookup leaves it
                    ' empty and writes "Tag " with no number.
                    Dim strPropID As String = ""

                    'OWNER
                    strPropID = mySafeItem.GetIDsFromNames("{00062003-0000-0000-C000-000000000046}", 33055) Or iwidth
                    ' The task lookups use a property-set string different from the contact one.
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "OWNER" & Chr(34) & " Char Width 510 Tag " & strPropID)
                    mcount += 1

                    'STARTDATE
                    strPropID = ""
                    ' Date columns are ORed with 64 instead of 30 and typed DateTime rather than
                    ' Char Width 510.
                    strPropID = mySafeItem.GetIDsFromNames("{00062003-0000-0000-C000-000000000046}", 33028) Or igreen
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "StartDate" & Chr(34) & " DateTime Tag " & strPropID)
                    mcount += 1
                    'DUE_DATE
                    strPropID = ""
                    strPropID = mySafeItem.GetIDsFromNames("{00062003-0000-0000-C000-000000000046}", 33029) Or igreen
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "DueDate" & Chr(34) & " DateTime Tag " & strPropID)
                    mcount += 1
                    strPropID = ""
                    'PERCENT_COMPLETE
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "% Complete" & Chr(34) & " Float")
                    ' % Complete is written as a Float with no Tag.
                    mcount += 1

                    ' The item is closed without saving and released only when one was obtained.
                    If myitem IsNot Nothing Then
                        myitem.Close(Outlook.OlInspectorClose.olDiscard)
                        Call System.Runtime.InteropServices.Marshal.ReleaseComObject(myitem)
                    End If
                    myitem = Nothing
                    mySafeItem.close(Outlook.OlInspectorClose.olDiscard)
                    mySafeItem = Nothing
                Case Outlook.OlItemType.olAppointmentItem
                    Dim myitem As Outlook.AppointmentItem
                    Dim mySafeItem As Object
                    ' Appointment folders follow the same helper and fallback pattern with an
                    ' appointment item.
                    mySafeItem = CreateObject("JalviLinOMG.SafeAppointmentItem")
                    myitem = TryCast(mapiFolder.Items.GetFirst, Outlook.AppointmentItem)
                    If myitem Is Nothing Then myitem = mapiFolder.Items.Add(Outlook.OlItemType.olAppointmentItem)
                    mySafeItem.item = myitem

                    'START DATE, END DATE, LOCATION
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "Start_Date" & Chr(34) & " DateTime Tag -2147155904")
                    ' Start and end dates use literal tags. Only LOCATION, next, is looked up and
                    ' ORed with 30.
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "End_Date" & Chr(34) & " DateTime Tag -2147090368")
                    mcount += 1
                    Dim stempPropID = mySafeItem.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33288) Or iwidth
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "LOCATION" & Chr(34) & " Char Width 510 Tag " & stempPropID)
                    mcount += 1
                    mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "MODIFIED BY" & Chr(34) & " Char Width 510 Tag 1073348638")
                    mcount += 1
                    If myitem IsNot Nothing Then
                        myitem.Close(Outlook.OlInspectorClose.olDiscard)
                        Call System.Runtime.InteropServices.Marshal.ReleaseComObject(myitem)
                    End If
                    myitem = Nothing
                    mySafeItem.close(Outlook.OlInspectorClose.olDiscard)
                    mySafeItem = Nothing
                Case Outlook.OlItemType.olNoteItem
            End Select

            ' Every matched folder gets these columns after its type-specific ones, whatever its
            ' item type. Note folders, and folders of any other type, therefore get only custom
            ' columns plus these.
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, Chr(34) & "MESSAGE CLASS" & Chr(34) & " Char Width 510 Tag 1703966")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "FROM Char Width 510 Tag 4325406")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "SUBJECT Char Width 510 Tag 3604510")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "RECEIVED DateTime Tag 235274304")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "CREATED DateTime Tag 805765184")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "MODIFIED DateTime Tag 805830720")
            mcount += 1
            ' BODY is the only common column typed Memo. The others are text, DateTime or Bit.
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "BODY Memo Tag 268435486")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "FLAGREQUEST Char Width 510 Tag 2148728862")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "REMINDERTIME DateTime Tag 2149384256")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "REMINDERSET Bit Tag 2149580811")
            mcount += 1
            mIniKey = mySection.Keys.Add("Col" & mcount.ToString, "TASKCOMPLETE Bit Tag 2149842955")
            mcount += 1

            ' Index keys depend on the exact, case-sensitive folder name. Any other name gets no
            ' Index key, and each Index key is added only once per section.
            Select Case mapiFolder.Name
                Case "Leads", "Dead Leads"
                    mIniKey = mySection.Keys.Add("Index1", "Primary +ContactID` 10")
                Case "Account Profiles"
                    mIniKey = mySection.Keys.Add("Index1", "Primary +AccountID` 10")
                Case "Account Contacts"
                    mIniKey = mySection.Keys.Add("Index1", "Primary +ContactID` 10")
                Case "Notes", "Opportunities", "Customer Service"
                    mIniKey = mySection.Keys.Add("Index1", "Primary +AccountID` 8")
                    mIniKey = mySection.Keys.Add("Index2", "Primary +ContactID` 8")
                    mIniKey = mySection.Keys.Add("Index3", "Primary +OppID` 8")
                Case Else
            End Select
            ' Saving before recursing lets the recursive call, which reloads schema.JalviLin, keep
            ' this folder's section. Saving again afterwards would otherwise overwrite it.
            inifile3.Save(strALLUSERSAPPDATA & "\schema.JalviLin")
            ' Recursion happens only for folders that matched a schema.ini section. Subfolders of
            ' an unmatched folder are never visited, even if they have sections of their own.
            If mapiFolder.Folders.Count > 0 Then
                ' The recursive call appends to the same log file.
                mSchemaDepth += 1
                ' Passes the subfolder as the new root. The recursive call reloads both INI files
                ' and so sees the section just saved.
                UpdateSchemaINI(mapiFolder, myprofile)
                mSchemaDepth -= 1
            End If
            mcount = 21
        End If
    Next
End Sub


#End Region

End Class
