' Ribbon handlers for a Word add-in, each opening a modal search dialog whose mode is passed as a
' string through WhatButtonClicked before ShowDialog. After the dialog returns it is hidden,
' closed and disposed. The two insert buttons first start an Outlook application and read folder
' and store identifiers from a per-user registry key to resolve an Outlook folder. ReadSections
' counts the section names in an INI file using the native call exposed by SearchAny.
#Region " Imports "

Imports System.Math
Imports System.Text
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices

#End Region


Public Class Ribbon1

    Private Sub Ribbon1_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Opens SearchAnyForm in Link mode, unlike the insert buttons, which open SearchAny.
    ''' </summary>
    Private Sub QuickInfo_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles QuickInfo.Click

        Dim oDoc As Microsoft.Office.Interop.Word.Document
        Dim method As String

        oDoc = Globals.ThisAddIn.Application.ActiveDocument
        method = "Link"

        Dim form As SearchAnyForm = New SearchAnyForm()

        ' Must be set before ShowDialog, because ShowDialog blocks until the dialog closes.
        form.WhatButtonClicked = method
        form.ShowDialog()

        form.Hide()
        form.Close()
        form.Dispose()

    End Sub

    Private Sub Button2_click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button2.Click

        ' Failures in Outlook, the registry or the folder lookup fall through to the next
        ' statement, so the dialog still opens.
        On Error Resume Next

        Dim oOutlook As Microsoft.Office.Interop.Outlook.Application
        Dim i As Integer
        Dim oItem As Object
        Dim App_Dir As String
        Dim systemfolderid As String


        App_Dir = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        oOutlook = New Microsoft.Office.Interop.Outlook.Application
        i = 0

        ' Get the registry key.
        Dim key As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key and creates it if it is absent; a missing value reads as
        ' Nothing, which Convert.ToString turns into an empty string.
        key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        Dim accountProfileFolderId As String = Convert.ToString(key.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(key.GetValue("SalesOutlookStoreID"))

        ' Resolves the folder from its entry ID within the store identified by
        ' SalesOutlookStoreID.
        oItem = CType(oOutlook.GetNamespace("MAPI").GetFolderFromID(accountProfileFolderId, SalesOutlookStoreID), Microsoft.Office.Interop.Outlook.Folder)

        systemfolderid = Convert.ToString(key.GetValue("SystemFolderID"))
        key.Close()

        Dim method As String
        method = "Insert Contact"

        Dim form As SearchAny = New SearchAny()

        form.WhatButtonClicked = method
        form.ShowDialog()

        form.Hide()
        form.Close()
        form.Dispose()

    End Sub

    ''' <summary>
    ''' Identical to Button2_click except that it opens the dialog in Insert Account mode.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button1.Click

        On Error Resume Next

        Dim oOutlook As Microsoft.Office.Interop.Outlook.Application
        Dim i As Integer
        Dim oItem As Object
        Dim App_Dir As String
        Dim systemfolderid As String


        App_Dir = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        oOutlook = New Microsoft.Office.Interop.Outlook.Application
        i = 0

        ' Get the registry key.
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        Dim accountProfileFolderId As String = Convert.ToString(key.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(key.GetValue("SalesOutlookStoreID"))

        oItem = CType(oOutlook.GetNamespace("MAPI").GetFolderFromID(accountProfileFolderId, SalesOutlookStoreID), Microsoft.Office.Interop.Outlook.Folder)

        systemfolderid = Convert.ToString(key.GetValue("SystemFolderID"))
        key.Close()

        Dim method As String
        method = "Insert Account"

        Dim form As SearchAny = New SearchAny()

        form.WhatButtonClicked = method
        form.ShowDialog()

        form.Hide()
        form.Close()
        form.Dispose()

    End Sub

    ''' <summary>
    ''' Allocates a 4096-byte unmanaged buffer of nulls, lets the API write the section names into
    ''' it, reads back exactly size characters and then frees the buffer. The return is the count of
    ''' parts after splitting on nulls. For sections A and B, the buffer holds A, null, B, null,
    ''' null and size is 4, so the text splits into A, B and an empty part, and the function returns
    ''' "3".
    ''' </summary>
    Public Function ReadSections(ByVal inipath As String) As String
        Dim sections As String()
        Dim sectionList As New StringCollection()
        Dim buffer As IntPtr = Marshal.StringToHGlobalAnsi(New String(Chr(0), 4096))
        Dim size As Integer = SearchAny.GetPrivateProfileSectionNames(buffer, 4096, inipath)
        Dim text As String = Marshal.PtrToStringAnsi(buffer, size)
        Marshal.FreeHGlobal(buffer)
        Dim builder As New StringBuilder()
        Dim parts As String() = Split(text, vbNullChar)
        sections = parts
        Return CStr(parts.Length)
    End Function
End Class
