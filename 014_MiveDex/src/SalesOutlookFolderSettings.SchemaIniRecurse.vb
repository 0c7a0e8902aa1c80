' Rebuilds the column definitions in schema.ini, in the user's roaming Access folder, for the
' subfolders of an Outlook folder tree. Each folder's section gets fixed message columns, then one
' column per user-defined field, then item-type columns. For each subfolder, the shared IniFile is
' edited in memory and saved, the type-specific columns are written straight to the file, and the
' file is reloaded so later saves keep those writes. Child folders are handled by recursion before
' the next sibling. MyMessage must be assigned beforehand because its label shows progress, and
' gAppPath names the folder of the appended log.
Imports System
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Tools.Ribbon
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Common
Imports System.IO
Imports System.Security.Cryptography
Imports System.Random
Imports Microsoft.Win32


Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.form

    ''' <summary>
    ''' Folder that holds SalesOutlook-CustomFields.log, and it must be set before the update runs.
    ''' </summary>
    Public Shared gAppPath As String
    ''' <summary>
    ''' Wait form whose Label1 is rewritten and repainted for each folder and field, so it must
    ''' exist before the call.
    ''' </summary>
    Public Shared MyMessage As frmWait
    ''' <summary>
    ''' Walks mFolder.Folders, rewrites each folder's section named "1 - 1033 - Outlook - " plus the
    ''' folder name, and recurses into folders that have children.
    ''' </summary>
    Public Shared Sub UpdateSchemaINIRecurse(ByRef mFolder As Object, ByVal myprofile As String)
        Dim ini As MadMilkman.Ini.IniFile
        Dim iSection As MadMilkman.Ini.IniSection
        Dim iniKey As MadMilkman.Ini.IniKey
        Dim userField As Microsoft.Office.Interop.Outlook.UserDefinedProperty
        Dim mColcnt As Integer
        Dim mAdd As String

        Dim mAppPath As String
        Dim mRetVal As Long


        mColcnt = 8
        mAppPath = System.Environment.GetEnvironmentVariable("APPDATA") + "\Microsoft\Access"
        ' From here on, any failing statement is skipped and the next one runs. A missing section
        ' or key, for example, only drops that write.
        On Error Resume Next
        ini = New MadMilkman.Ini.IniFile

        Dim tf As String = String.Format(gAppPath & "\SalesOutlook-CustomFields.log")

        System.IO.File.AppendAllText(tf, String.Format("Log Started-- {0}{1}", DateTime.Now, Environment.NewLine))

        ini.Load(mAppPath + "\schema.ini")
        ' The late-bound Folders call accepts either an Outlook folder or a MAPIFolder as mFolder.
        For Each fldr As Outlook.MAPIFolder In mFolder.Folders
            System.IO.File.AppendAllText(tf, (fldr.Name & vbCrLf))

            For Each iSection In ini.Sections
                If iSection.Name = "1 - 1033 - Outlook - " & fldr.Name Then Exit For
            Next
            ' After a loop that finds no match, iSection can still hold the last section, so it is
            ' cleared unless the name really matches.
            If iSection IsNot Nothing AndAlso iSection.Name <> "1 - 1033 - Outlook - " & fldr.Name Then iSection = Nothing
            MyMessage.Label1.Text = "Adding Custom Fields for " & fldr.Name
            ' Refresh repaints the label at once, since the loop holds the UI thread until it
            ' ends.
            MyMessage.Label1.Refresh()



            Select Case fldr.Name
                Case "Sticky Notes", "Global Calendar", "Global Tasks", "Alerts"
                Case Else

                    ' Key index n+1 holds column Coln, so Keys(2) to Keys(9) become Col1 to Col8
                    ' for all folders except the four named above.
                    iSection.Keys(2).Name = "Col1"
                    iSection.Keys(2).Value = "Importance"" Integer"
                    iSection.Keys(3).Name = "Col2"
                    iSection.Keys(3).Value = """MESSAGE CLASS"" Char Width 510 Tag 1703966"
                    iSection.Keys(4).Name = "Col3"
                    iSection.Keys(4).Value = "From Char Width 510 Tag 4325406"
                    iSection.Keys(5).Name = "Col4"
                    iSection.Keys(5).Value = "SUBJECT Char Width 510 Tag 3604510"
                    iSection.Keys(6).Name = "Col5"
                    iSection.Keys(6).Value = "RECEIVED DateTime Tag 235274304"
                    iSection.Keys(7).Name = "Col6"
                    iSection.Keys(7).Value = "CREATED DateTime Tag 805765184"
                    iSection.Keys(8).Name = "Col7"
                    iSection.Keys(8).Value = "MODIFIED DateTime Tag 805830720"
                    iSection.Keys(9).Name = "Col8"
                    iSection.Keys(9).Value = "BODY Memo Tag 268435486"
            End Select

            Dim userFields As Microsoft.Office.Interop.Outlook.UserDefinedProperties = fldr.UserDefinedProperties
            System.IO.File.AppendAllText(tf, (TypeName(userFields) & vbCrLf))
            System.IO.File.AppendAllText(tf, (userFields.Count & vbCrLf))

            ' User-defined fields are numbered on from Col9, after the fixed columns.
            mColcnt = 9
            Select Case fldr.DefaultItemType
                Case Outlook.OlItemType.olAppointmentItem
                Case Outlook.OlItemType.olTaskItem
                Case Outlook.OlItemType.olNoteItem
            End Select

            ' Each user field's Outlook type picks the schema type text, and any type not listed
            ' falls back to Char Width 510.
            For Each userField In userFields
                System.IO.File.AppendAllText(tf, (CInt(userField.Type) & vbCrLf))
                System.IO.File.AppendAllText(tf, (userField.Type.ToString & vbCrLf))


                    Select Case userField.Type.ToString
                        Case "olText"
                            mAdd = " Char Width 510 "
                        Case "olYesNo"
                            mAdd = " Bit "
                        Case "olNumber"
                            mAdd = " Float "
                        Case "olPercent"
                            mAdd = " Float "
                        Case "olDateTime"
                            mAdd = " DateTime "
                        Case "olFormula"
                            mAdd = " Char Width 510 "
                        Case "olCurrency"
                            mAdd = " Currency "
                        Case Else
                            mAdd = " Char Width 510 "
                    End Select

                Dim mTag As String = ""
                MyMessage.Label1.Text = "Adding  " & fldr.Name & " - " & userField.Name
                MyMessage.Label1.Refresh()
                System.IO.File.AppendAllText(tf, (fldr.Name & "Col" & mColcnt & userField.Name & mAdd & vbCrLf))
                ' Up to Col20, existing keys Keys(mColcnt+1) are renamed and overwritten in place,
                ' and later columns are appended. For example, the 13th user field is Col21 and
                ' gets a new key.
                If mColcnt <= 20 Then
                        iSection.Keys(mColcnt + 1).Name = "Col" & mColcnt
                        iSection.Keys(mColcnt + 1).Value = """" & userField.Name & """" & mAdd
                    Else
                        iniKey = iSection.Keys.Add("Col" & mColcnt, """" & userField.Name & """" & mAdd)
                    End If
                    mColcnt += 1
                ' The last column written is Col253, which is reached after 245 user fields.
                If mColcnt > 253 Then Exit For

            Next
            ' An Index1 entry is added only once, so it survives reruns without duplicating.
            If Not iSection.Keys.Contains("Index1") Then iniKey = iSection.Keys.Add("Index1", "Primary +Subject` 10")
            ' The in-memory edits are saved before the direct file writes below, so this save
            ' cannot overwrite them.
            ini.Save(mAppPath + "\schema.ini")
            ' This value is ORed into the LOCATION tag. For example, a returned id of 65536 gives
            ' a tag of 65566.
            Dim mprofileid As Integer = 30
            Select Case fldr.DefaultItemType
                Case Outlook.OlItemType.olContactItem
                    Dim safeitemby As Object = CreateObject("SalesOutlookOMG.SafeContactItem","")
                    ' The first contact is used, or a new one is created when the folder has none.
                    ' The item is then closed with discard, so a created one is not saved.
                    Dim myitem As Outlook.ContactItem = TryCast(fldr.Items.GetFirst(), Outlook.ContactItem)
                    If myitem Is Nothing Then myitem = fldr.Items.Add(Outlook.OlItemType.olContactItem)
                    System.IO.File.AppendAllText(tf, CStr("Default Contact " & CObj(myitem).Subject & vbCrLf))
                    safeitemby.item = myitem
                    System.IO.File.AppendAllText(tf, TypeName(safeitemby) & vbCrLf)
                    myitem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
                    ' The COM reference is released and a collection is forced so the contact item
                    ' is not held open.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(myitem)
                    System.GC.Collect()
                    myitem = Nothing
                    safeitemby.close(1)
                    safeitemby = Nothing

                Case Outlook.OlItemType.olPostItem

                Case Outlook.OlItemType.olTaskItem

                    ' Task columns continue numbering after the user fields. With two user fields,
                    ' for example, they occupy Col11 to Col16.
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "OWNER Char Width 510 Tag -2108293090", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "STARTDATE DateTime Tag -2145517504", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "DUEDATE DateTime Tag -2145648576", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "STATUS Float Tag -2108293090", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, """% Complete"" Float Tag -2110193659", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "COMPLETE Bit Tag -2145124341", mAppPath & "\Schema.ini")
                    mColcnt += 1
                Case Outlook.OlItemType.olAppointmentItem
                    Dim safeappt As Object = CreateObject("SalesOutlookOMG.SafeAppointmentItem")
                    safeappt.item = fldr.Items.Add(Outlook.OlItemType.olAppointmentItem)
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "Start_Date DateTime Tag -2147155904", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "End_Date DateTime Tag -2147090368", mAppPath & "\Schema.ini")
                    mColcnt += 1
                    ' The tag is computed at run time from the appointment wrapper's
                    ' GetIDsFromNames result, combined with mprofileid by a bitwise Or.
                    mRetVal = WritePrivateProfileString("1 - 1033 - Outlook - " & fldr.Name, "Col" & mColcnt, "LOCATION Char Width 510 Tag " & (safeappt.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33288) Or mprofileid), mAppPath & "\Schema.ini")
                    mColcnt += 1
                Case Outlook.OlItemType.olNoteItem
            End Select

            ' Children are updated, and saved by their own call, before this loop continues.
            If fldr.Folders.Count > 0 Then UpdateSchemaINIRecurse(fldr, myprofile)
            ini = New MadMilkman.Ini.IniFile
            ' Reloading picks up the direct writes and the children's saves, so the next sibling's
            ' Save does not discard them.
            ini.Load(mAppPath + "\schema.ini")
            mColcnt = 21
        Next
        ini = Nothing

    End Sub

End Class
