Imports Microsoft.Office.Core

' Module members the add-in, the ribbon, the splash timers and the forms use.
Partial Module Mapping
    'ribbon handle and the contact-folder control it refreshes on a folder switch
    Public MyContactUI As IRibbonUI
    Public MyContactID As IRibbonControl
    'note type picked on the ribbon
    Public MyNoteType As String = ""
    'runaway guards for the item-change handlers, reset every five minutes by SplashScreen1
    Public RunAwayContacts As Integer = 0
    Public RunAwayTasks As Integer = 0
    Public RunAwayAppts As Integer = 0
    Public RunAwayInbox As Integer = 0
    'the CRM's data folder, where the custom-field logs go
    Public gAppPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
    'the mail store picked in SelectStore for sending e-mail blasts
    Public SelectedEmailProfile As String = ""

    'a downloaded file is unblocked by removing its zone mark (the Zone.Identifier stream)
    Sub FSO_UnblockFile(ByVal fileName As String)
        If System.IO.File.Exists(fileName & ":Zone.Identifier") Then System.IO.File.Delete(fileName & ":Zone.Identifier")
    End Sub

    'deletes the files a wildcard path names (a folder and a pattern such as *.msg)
    Sub DeleteMatching(ByVal pattern As String)
        Dim cut As Integer = Math.Max(pattern.LastIndexOf("\"c), pattern.LastIndexOf("/"c))
        For Each f As String In System.IO.Directory.GetFiles(pattern.Substring(0, cut + 1), pattern.Substring(cut + 1))
            System.IO.File.Delete(f)
        Next
    End Sub

    'the part of a text after its last delimiter (a folder path's last name)
    Function StrExt(ByVal text As String, ByVal delimiter As String) As String
        Return Mid(text, InStrRev(text, delimiter) + 1)
    End Function

    'Outlook categories for the CRM's note types, once the cache holds them
    '(SOFolderDropDowns.ini, section [Note Type]); categories already there are kept
    Sub CreateCategories()
        On Error Resume Next
        Dim ini As New MadMilkman.Ini.IniFile
        ini.Load(System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\SOFolderDropDowns.ini")
        Dim noteTypes As MadMilkman.Ini.IniSection = ini.Sections("Note Type")
        If noteTypes Is Nothing Then Exit Sub
        Dim categories As Microsoft.Office.Interop.Outlook.Categories = Globals.SalesOutlook_AddIn.Application.Session.Categories
        Dim existing As New List(Of String)
        For Each c As Microsoft.Office.Interop.Outlook.Category In categories
            existing.Add(c.Name)
        Next
        For Each k As MadMilkman.Ini.IniKey In noteTypes.Keys
            If Not existing.Contains(k.Name) Then categories.Add(k.Name)
        Next
    End Sub
End Module
