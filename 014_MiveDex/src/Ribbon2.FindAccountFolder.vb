' Finds an Outlook folder named "Account Profiles" by a depth-first walk of folder collections and
' offers it to the user as the default database. FindNextFolder calls itself on each folder's
' subfolders and shares the SetDatabase flag across calls. Once a Yes or Cancel answer sets that
' flag to False, every pending level stops searching. A Yes answer writes the folder's store ID,
' entry ID, path and the user name to the registry, then calls Mapping.map(True). addPST attaches
' SalesOutlook.pst from the roaming AppData folder when that file exists.
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Linq
Imports MadMilkman.Ini.IniFile
Imports MadMilkman.Ini

Partial Public Class Ribbon2
    Implements Microsoft.Office.Core.IRibbonExtensibility

    Public Sub FindNextFolder(ByRef mySubfolders)

        ' Errors are suppressed throughout. The parent walk below depends on this, because it ends
        ' only when reading Parent raises an error.
        On Error Resume Next
        Dim objItem
        Dim SubFolder
        Dim thisFolder
        Dim SalesOutlookFolder As String
        Dim sfn As String
        Dim myfolder
        Dim parentFolder
        Dim objStore

        For Each SubFolder In mySubfolders

            sfn = ""
            sfn = SubFolder.name

            ' A match leaves the loop at once, so only the first such folder found in depth-first
            ' order is offered.
            If sfn = "Account Profiles" Then
                GoTo Returned
            End If

            thisFolder = SubFolder.Folders

            If thisFolder.Count > 0 Then
                Call FindNextFolder(thisFolder)

                ' After a No answer, SetDatabase keeps its value, so the search goes on and may
                ' offer a later match.
                If SetDatabase = False Then GoTo Outtahere
            End If

        Next

        GoTo Outtahere

Returned:
        sfn = ""
        sfn = SubFolder.name & ""
        SalesOutlookFolder = "\" & SubFolder.name & ""

        If Trim(sfn) = "" Then
            MsgBox("Could Not find a SalesOutlook Folder", vbInformation, "SalesOutlook")
            GoTo Dontknow
        End If

        myfolder = SubFolder

        Err.Clear()

        ' Each pass adds the parent's name in front of the path, which builds the path from the
        ' found folder upward.
        Do While Err.Number = 0

            parentFolder = myfolder.Parent
            If Err.Number <> 0 Then Exit Do
            SalesOutlookFolder = "\" & parentFolder.name & SalesOutlookFolder
            myfolder = parentFolder
        Loop

        SalesOutlookFolder = "\" & SalesOutlookFolder

        myform.Hide()
        Dim r As Integer = MsgBox("A SalesOutlook database was found at " & vbCr & vbCr & SalesOutlookFolder & vbCr & vbCr & "Would you like to use this location as the default database?", vbYesNoCancel, "Choose SalesOutlook Database")

        If r = vbYes Then

            SetDatabase = False
            whoami = Globals.SalesOutlook_AddIn.Application.Session.CurrentUser.Name

            If whoami = "" Then whoami = "New User"
            Dim regKey As Microsoft.Win32.RegistryKey

            regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            regKey.SetValue("SalesOutlookStoreID", SubFolder.StoreID)
            regKey.SetValue("AccountProfileFolderID", SubFolder.EntryID)
            regKey.SetValue("AccountProfileFolderName", SalesOutlookFolder)
            regKey.SetValue("UserName", whoami)
            regKey.Close()

            Mapping.map(True)
            Application.DoEvents()

        End If

        If r = vbCancel Then
            SetDatabase = False
        End If

Outtahere:

Dontknow:

        SubFolder = Nothing
        thisFolder = Nothing
        myfolder = Nothing
        parentFolder = Nothing
        objItem = Nothing
        objStore = Nothing


    End Sub
    Public Sub addPST()
        On Error Resume Next
        Dim pstPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
        Dim OutlookDataFile As String = Path.Combine(pstPath, "SalesOutlook.pst")

        ' A missing file is skipped without notice, and any failure in AddStore is also
        ' suppressed.
        If System.IO.File.Exists(OutlookDataFile) Then

            Globals.SalesOutlook_AddIn.Application.Session.AddStore(OutlookDataFile)

        End If

    End Sub


End Class
