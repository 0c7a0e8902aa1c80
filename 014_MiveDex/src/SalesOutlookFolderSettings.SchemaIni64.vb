' Writes column and index definitions in Schema.ini format for Outlook folders, one INI section
' per child folder of the folder passed in, into Schema.ini under the user's APPDATA
' Microsoft\Access directory. For each child folder it writes these parts in order: a fixed set of
' standard columns (skipped for a few named folders), one column per user-defined property,
' columns chosen by the folder's default item type, and index entries chosen by the folder's name.
' Column numbers come from a single running counter, so the custom properties and the
' type-specific columns share one numbering. A label on MyMessage shows progress as it goes. Child
' folders that have their own subfolders are then passed to UpdateSchemaINI with the same profile
' name.
Imports Microsoft.Office.Interop

Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' mFolder is late bound, so at run time it only needs a Folders collection that can be
    ''' enumerated. myprofile is not read here; it is only passed on to UpdateSchemaINI.
    ''' </summary>
    Public Shared Sub UpdateSchemaINI64(ByRef mFolder As Object, ByVal myprofile As String)

        Dim objMAPIFolder As Outlook.MAPIFolder
        Dim objUserDefinedPropertys As Outlook.UserDefinedProperties
        Dim objUserDefinedProperty As Outlook.UserDefinedProperty
        Dim objItemProps As Outlook.ItemProperties
        Dim objItemProp As Outlook.ItemProperty
        Dim l As Long
        Dim x, y, sFT As String
        Dim i, j As Integer
        Dim sJunk As String
        Dim sMyType As String

        ' If APPDATA is not set, GetEnvironmentVariable returns Nothing and the concatenation
        ' yields "\Microsoft\Access", a path rooted on the current drive. Every write below
        ' appends "\Schema.ini" to this directory.
        Dim mypath1 As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"

        i = 8

        ' Only the direct children of mFolder are enumerated here. Deeper levels are reached
        ' through the UpdateSchemaINI call at the bottom of the loop.
        For Each objMAPIFolder In mFolder.Folders

            ' Refresh forces the label to repaint at once, because this loop runs without
            ' returning to the message loop and a plain Text change would not appear until the
            ' loop ends.
            MyMessage.Label1.Text = "Adding Custom Fields for " & objMAPIFolder.Name
            MyMessage.Label1.Refresh()

            ' The two empty cases mean that these four folder names get none of the standard
            ' Col2–Col8 keys. They still get custom-property columns and Index1. Col1 is never
            ' written by this method.
            Select Case objMAPIFolder.Name
                Case "Sticky Notes"
                Case "Global Calendar", "Global Tasks", "Alerts"
                Case Else
                    ' Each call sets a single key in the folder's section. A key that is not
                    ' rewritten on a later run, such as a higher ColN left over when a folder has
                    ' lost properties, stays in the file.
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col8", """BODY"" Memo Tag 268435486", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col4", """SUBJECT"" Char Width 510 Tag 3604510", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col3", """From"" Char Width 510 Tag 4325406", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col5", """RECEIVED"" DateTime Tag 235274304", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col6", """CREATED"" DateTime Tag 805765184", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col7", """MODIFIED"" DateTime Tag 805830720", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col2", """MESSAGE CLASS"" Char Width 510 Tag 1703966", mypath1 & "\Schema.ini")
            End Select

            objUserDefinedPropertys = objMAPIFolder.UserDefinedProperties
            ' Numbering for the custom properties starts right after the fixed Col8. For
            ' appointment, task and note folders it starts at 21 instead, so this method writes no
            ' keys from Col9 to Col20 for those folders.
            j = 9
            Select Case objMAPIFolder.DefaultItemType

                Case Outlook.OlItemType.olAppointmentItem, Outlook.OlItemType.olTaskItem, Outlook.OlItemType.olNoteItem
                    j = 21
            End Select

            For Each objUserDefinedProperty In objUserDefinedPropertys
                ' ToString on the property-type enum gives the member name, such as "olText". The
                ' Select below therefore matches on names, and any type not listed falls through
                ' to the text definition.
                sMyType = objUserDefinedProperty.Type.ToString

                ' Each type maps to a type clause with spaces on both sides, so it can sit between
                ' the quoted property name and the end of the value. For example, olPercent and
                ' olNumber both become " Float ", while olFormula and any unlisted type become "
                ' Char Width 510 ".
                Select Case sMyType
                    Case "olText"
                        sFT = " Char Width 510 "
                    Case "olYesNo"
                        sFT = " Bit "
                    Case "olNumber"
                        sFT = " Float "
                    Case "olPercent"
                        sFT = " Float "
                    Case "olDateTime"
                        sFT = " DateTime "
                    Case "olFormula"
                        sFT = " Char Width 510 "
                    Case "olCurrency"
                        sFT = " Currency "
                    Case Else
                        sFT = " Char Width 510 "

                End Select
                sJunk = ""

                MyMessage.Label1.Text = "Adding  " & objMAPIFolder.Name & " - " & objUserDefinedProperty.Name
                MyMessage.Label1.Refresh()

                ' Worked example: in folder "Opportunities" with j = 9, a text property named
                ' Stage writes key Col9 with the value "Stage" Char Width 510 under section "1 -
                ' 1033 - Outlook - Opportunities". The quotes keep names that contain spaces in
                ' one piece.
                l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, """" & objUserDefinedProperty.Name & """" & sFT, mypath1 & "\Schema.ini")
                j = j + 1
                ' Because j is incremented before this test, the last key the loop can write is
                ' Col253, and any further custom properties are skipped. The type-specific columns
                ' below are not capped and carry on from the current j.
                If j > 253 Then
                    Exit For
                End If
            Next

            i = 30

            ' The type-specific columns are placed after the custom ones, so their column numbers
            ' depend on how many user-defined properties came before them.
            Select Case objMAPIFolder.DefaultItemType
                Case Outlook.OlItemType.olContactItem
                    ' Worked example for a contact folder with three custom properties: j arrives
                    ' as 12, so GIVEN_NAME becomes Col12, and the 49 contact columns run from
                    ' Col12 to NICKNAME at Col60. The Tag numbers are written exactly as they
                    ' appear.
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "GIVEN_NAME Char Width 510 Tag 973471774", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "SURNAME Char Width 510 Tag 974192670", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, """JOB TITLE"" Char Width 510 Tag 974585886", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, """DEPARTMENT_NAME"" Char Width 510 Tag 974651422", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, """FULL NAME"" Char Width 510 Tag 805371934", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, """FILE AS"" Char Width 510 Tag -2143748066", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "WEB_PAGE Char Width 510 Tag -2143158242", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "EMAIL1ADDRESSTYPE Char Width 510 Tag -2136211425", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "EMAIL1DISPLAYNAME Char Width 510 Tag -2137587681", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "EMAIL1 Char Width 510 Tag -2136276961", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "EMAIL2 Char Width 510 Tag -2136145889", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "EMAIL3 Char Width 510 Tag -2136014817", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "ASSISTANT Char Width 510 Tag 976224286", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "ASSISTANT_TELEPHONE_NUMBER Char Width 510 Tag 976093214", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BIRTHDAY Char Width 510 Tag 977403968", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "COMPANY Char Width 510 Tag 974520350", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESSADDRESSSTREET Char Width 510 Tag -2132148194", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSNESSADDRESSCITY Char Width 510 Tag -2132082657", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESSADDRESSSTATE Char Width 510 Tag -2132017121", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESSADDRESSPOSTALCODE Char Width 510 Tag -2131951585", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESSADDRESSPOSTOFFICEBOX Char Width 510 Tag 975896606", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESS_ADDRESS_COUNTRY Char Width 510 Tag 975568926", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESS_TELEPHONE_NUMBER Char Width 510 Tag 973602846", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESS2_TELEPHONE_NUMBER Char Width 510 Tag 974848030", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "BUSINESS_FAX_NUMBER Char Width 510 Tag 975437854", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "MOBILE_TELEPHONE_NUMBER Char Width 510 Tag 974913566", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "HOME_ADDRESS_STREET Char Width 510 Tag 979173406", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "HOME_ADDRESS_CITY Char Width 510 Tag 978911262", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "HOME_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag 979107870", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "HOME_ADDRESS_POSTALCODE Char Width 510 Tag 979042334", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "HOME_TELEPHONE_NUMBER Char Width 510 Tag 973668382", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "HOME_FAX_NUMBER Char Width 510 Tag 975503390", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OTHER_ADDRESS_STREET Char Width 510 Tag 979566622", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OTHER_ADDRESS_CITY Char Width 510 Tag 979304478", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OTHER_ADDRESS_STATE_OR_PROVINCE Char Width 510 Tag 979501086", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OTHER_ADDRESS_POSTALCODE Char Width 510 Tag 979435550", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OTHER_TELEPHONE_NUMBER Char Width 510 Tag 975110174", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "LOCALITY Char Width 510 Tag 975634462", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "STATE_OR_PROVINCE Char Width 510 Tag 975699998", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "STREET_ADDRESS Char Width 510 Tag 975765534", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "POSTAL_CODE Char Width 510 Tag 975831070", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "MIDDLE_NAME Char Width 510 Tag 977535006", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "INITIALS Char Width 510 Tag 973733918", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "TITLE Char Width 510 Tag 977600542", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "PROFESSION Char Width 510 Tag 977666078", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "SPOUSE_NAME Char Width 510 Tag 977797150", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OFFICE_LOCATION Char Width 510 Tag 974716958", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "WEDDING_ANNIVERSARY Char Width 510 Tag 977338398", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "NICKNAME Char Width 510 Tag 978255902", mypath1 & "\Schema.ini")
                    j = j + 1

                ' Post folders get no type-specific columns, so j stays wherever the
                ' custom-property loop left it.
                Case Outlook.OlItemType.olPostItem
                    ' not yet defined

                Case Outlook.OlItemType.olTaskItem
                    ' Task folders get six columns here. With no custom properties they land on
                    ' Col21 through Col26, because task folders start numbering at 21.
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "OWNER Char Width 510 Tag -2108293090", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "STARTDATE DateTime Tag -2145517504", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "DUEDATE DateTime Tag -2145648576", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "STATUS Float Tag -2108293090", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, """% Complete"" Float Tag -2110193659", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "COMPLETE Bit Tag -2145124341", mypath1 & "\Schema.ini")
                    j = j + 1

                Case Outlook.OlItemType.olAppointmentItem
                    ' CreateObject looks the class up by ProgID at run time. If it is not
                    ' registered, the call throws; nothing here catches the exception, so the rest
                    ' of the folder walk does not run.
                    Dim oSA = CreateObject("SalesOutlookOMG.SafeAppointmentItem")
                    ' A new appointment item created in this folder is attached to the helper
                    ' object so that GetIDsFromNames can be called on it below. This code never
                    ' saves the item.
                    oSA.item = objMAPIFolder.Items.Add(Outlook.OlItemType.olAppointmentItem)
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "Start_Date DateTime Tag -2147155904", mypath1 & "\Schema.ini")
                    j = j + 1
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "End_Date DateTime Tag -2147090368", mypath1 & "\Schema.ini")
                    j = j + 1
                    ' Unlike the other columns, the LOCATION tag is computed at run time. The id
                    ' returned for the given property set and number is ORed with &H1E. For
                    ' example, a returned value whose low bits are all zero comes out 30 higher,
                    ' and it is written in decimal through string concatenation.
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Col" & j, "LOCATION Char Width 510 Tag " & (oSA.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", &H8208) Or &H1E), mypath1 & "\Schema.ini")
                    j = j + 1

                ' Note folders get no type-specific columns; their custom properties have already
                ' used numbers starting at 21.
                Case Outlook.OlItemType.olNoteItem

            End Select

            ' Index1 is written for every child folder, including the four names that were skipped
            ' for the standard columns.
            l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index1", "Primary +Subject` 8", mypath1 & "\Schema.ini")

            ' Further indexes depend on the exact folder name. "Account Profiles" gets only
            ' Index2, "Account Contacts" gets Index2 and Index3, and the last three names get
            ' Index2 through Index4. Any other folder keeps only Index1.
            Select Case objMAPIFolder.Name
                Case "Account Profiles"

                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index2", "Primary +AccountID` 10", mypath1 & "\Schema.ini")

                Case "Account Contacts"
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index2", "Primary +AccountID` 10", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index3", "Primary +ContactID` 8", mypath1 & "\Schema.ini")

                Case "Notes", "Opportunities", "Customer Service"

                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index2", "Primary +AccountID` 10", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index3", "Primary +ContactID` 8", mypath1 & "\Schema.ini")
                    l = WritePrivateProfileString("1 - 1033 - Outlook - " & objMAPIFolder.Name, "Index4", "Primary +OppID` 8", mypath1 & "\Schema.ini")
            End Select

            ' This check runs after the current folder's section is complete, so nested folders
            ' are handled only once their parent's keys are written. The child folder itself is
            ' passed as the folder whose children are processed next.
            If objMAPIFolder.Folders.Count > 0 Then

                UpdateSchemaINI(objMAPIFolder, myprofile)

            End If

            j = 21

        Next objMAPIFolder

    End Sub

End Class
