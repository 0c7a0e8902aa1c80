' Ribbon handlers and helpers for the add-in. They read settings from a per-user registry key,
' turn the current mail into a template item stored in a profile folder, build a speech grammar
' from that folder's contacts, and refresh INI caches under the roaming AppData folder. The
' registry values AccountProfileFolderID and SalesOutlookStoreID together locate the profile
' folder through GetFolderFromID, so they must be set before the template or voice commands run.
' The voice handler keeps its folders in VoiceHostFolder and RDOVoiceFolder and starts the shared
' recEngine, while the cache routines report progress through MyWindow.
Imports System.Data.OleDb
Imports System.Speech.Synthesis
Imports System.Speech.Recognition
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports Microsoft.Office.Tools.Common

Partial Public Class Ribbon2
    Implements Office.IRibbonExtensibility


    ''' <summary>
    ''' Reads UserName from the add-in's key under HKEY_CURRENT_USER. CreateSubKey opens the key or
    ''' creates it empty, so on a first run Convert.ToString turns the missing value into an empty
    ''' string rather than raising an error.
    ''' </summary>
    Function GetUserName() As String
        On Error Resume Next
        Dim key As Microsoft.Win32.RegistryKey
        Dim userName As String
        key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        userName = Convert.ToString(key.GetValue("UserName"))
        key.Close()

        Return userName
    End Function

    ''' <summary>
    ''' Wherefrom picks the source item: "explorer" takes the reading pane's inline reply, and any
    ''' other value takes the open inspector's item. After confirmation, the item is copied and
    ''' stripped of recipients, then retagged as a drop-down post with RecordType "Email Blast",
    ''' saved, and moved into the profile folder's "Drop Downs" subfolder.
    ''' </summary>
    Private Sub SaveAsTemplate(Optional Wherefrom As String = "")
        On Error Resume Next
        Dim DropDown, myitem, mynewitem As Object
        Dim strSubject As String
        Dim Resp As Integer
        Resp = MsgBox("Are you sure you want To create an email template from this email?", MsgBoxStyle.YesNo, "SalesOutlook")

        If Resp = vbYes Then
            Dim key As Microsoft.Win32.RegistryKey
            Dim profileFolderEntryID, storeEntryID,
            SystemFolderEntryID As String
            Dim SOConnection As Object
            Dim myUserProp As Object
            key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

            profileFolderEntryID = Convert.ToString(key.GetValue("AccountProfileFolderID"))
            storeEntryID = Convert.ToString(key.GetValue("SalesOutlookStoreID"))
            SystemFolderEntryID = Convert.ToString(key.GetValue("SystemFolderID"))
            key.Close()

            SOConnection = CreateObject("SalesOutlook.connect")
            DropDown = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(profileFolderEntryID, storeEntryID)
            If Wherefrom = "explorer" Then
                myitem = Globals.SalesOutlook_AddIn.Application.ActiveExplorer.ActiveInlineResponse
            Else
                myitem = Globals.SalesOutlook_AddIn.Application.ActiveInspector.CurrentItem
            End If

            strSubject = myitem.Subject
            mynewitem = myitem.Copy
            mynewitem.To = ""
            If mynewitem.Recipients.Count > 0 Then
                ' Removal runs from the last index down to 1 because Recipients is 1-based and
                ' shrinks on each Remove; counting upward would skip entries and run past the end.
                For i = mynewitem.Recipients.Count To 1 Step -1
                    mynewitem.Recipients.Remove(i)
                Next
            End If

            ' The new message class makes the copy open with the drop-down post form instead of as
            ' a mail message.
            mynewitem.MessageClass = "IPM.Post.Drop Down"

            myUserProp = mynewitem.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText)
            mynewitem.UserProperties("RecordType").Value = "Email Blast"
            mynewitem.Save()

            ' Under On Error Resume Next a failed Move would go unnoticed, so Err is cleared just
            ' before it and read just after; templateMoved then chooses the success or failure
            ' message.
            Err.Clear()
            mynewitem.Move(DropDown.Folders("Drop Downs"))
            Dim templateMoved As Boolean = (Err.Number = 0)

            ' TypeName returns "Nothing" for an unset variable, so the COM reference is released
            ' only when a source item was actually obtained.
            If TypeName(myitem) <> "Nothing" Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(myitem)
            End If
            myitem = Nothing
            If templateMoved Then
                MsgBox("Email Template '" & strSubject & "' Created.", MsgBoxStyle.OkOnly, "SalesOutlook")
            Else
                MsgBox("Email Template '" & strSubject & "' could not be created.", MsgBoxStyle.OkOnly, "SalesOutlook")
            End If
            System.Runtime.InteropServices.Marshal.ReleaseComObject(mynewitem)

            mynewitem = Nothing
            DropDown = Nothing
            SOConnection = Nothing

        End If
    End Sub

    ''' <summary>
    ''' After confirmation, this logs on a separate RDO session, walks the "Account Contacts"
    ''' subfolder sorted by Subject, and collects spoken phrases into one Choices list. That list
    ''' becomes a Grammar, which is loaded into recEngine together with a dictation grammar, and the
    ''' engine then listens continuously on the default audio device.
    ''' </summary>
    Function OnVoiceClick(ByVal ribbonID As Office.IRibbonControl)

        On Error Resume Next
        Dim Resp As Integer
        Resp = MsgBox("This process caches all Contacts for Voice commands. This process may take some time on a large database, Do you want to continue? " & vbCr & "Note: this process must be run each time Outlook is started", MsgBoxStyle.YesNo, "SalesOutlook")

        If Resp = vbYes Then
            Dim key As Microsoft.Win32.RegistryKey
            Dim profileFolderEntryID, storeEntryID,
            userName As String
            Dim VoiceContacts As Outlook.Items
            Dim GramContacts As Redemption.RDOItems
            Dim MyContact As Redemption.RDOContactItem

            Dim RDOVoicenameSpace As Redemption.RDOSession
            RDOVoicenameSpace = CreateObject("SalesOutlookOMG.RDOSession")

            RDOVoicenameSpace.Logon()
            Dim waitForm As New frmWait
            Dim dbGrammarBuilder As GrammarBuilder
            Dim dbContactGrammar As Grammar
            key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

            profileFolderEntryID = Convert.ToString(key.GetValue("AccountProfileFolderID"))
            storeEntryID = Convert.ToString(key.GetValue("SalesOutlookStoreID"))
            userName = Convert.ToString(key.GetValue("UserName"))
            key.Close()

            ' The same profile folder is opened twice, through the Outlook session and through the
            ' RDO session; only the RDO folder feeds the grammar below.
            VoiceHostFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(profileFolderEntryID, storeEntryID)
            RDOVoiceFolder = RDOVoicenameSpace.GetFolderFromID(profileFolderEntryID, storeEntryID)
            VoiceContacts = VoiceHostFolder.Items

            myform.Label1.Text = "Processing"
            myform.Refresh()
            myform.Show()
            myform.TopMost = False


            Dim VoiceCommands As New Choices
            GramContacts = RDOVoiceFolder.Folders("Account Contacts").Items
            GramContacts.Sort("Subject", False)
            ' A fixed phrase is added first, so the Choices list has at least one entry even when
            ' no contact qualifies.
            VoiceCommands.Add("Open test")
            For Each MyContact In GramContacts
                ' A failure inside one contact jumps to ErrorCatcher. There, On Error GoTo -1
                ' clears the active error so the next iteration can arm the handler again; without
                ' that reset, a second error would not be caught by this handler.
                On Error GoTo ErrorCatcher
                MyContact.UserProperties.AddDefaultFormProperties()
                System.Windows.Forms.Application.DoEvents()
                ' Only items whose message class starts with "IPM.Contact" are used, which also
                ' admits custom classes that extend it; other item types in the folder are
                ' skipped.
                If Mid(MyContact.MessageClass, 1, 11) = "IPM.Contact" Then
                    myform.Label1.Text = "Adding " & MyContact.FirstName & " " & MyContact.LastName
                    myform.Refresh()
                    If MyContact.CompanyName <> "" Then
                        VoiceCommands.Add("Open Account " & MyContact.CompanyName)
                        VoiceCommands.Add("Open Opportunity for " & MyContact.CompanyName)
                    End If
                    ' The concatenation tests that at least one name part is present. For a
                    ' contact with only LastName "Lee", the phrase becomes "Open Contact  Lee",
                    ' with the space between the name parts still inserted.
                    If MyContact.FirstName & MyContact.LastName <> "" Then
                        VoiceCommands.Add("Open Contact " & MyContact.FirstName & " " & MyContact.LastName)
                        VoiceCommands.Add("Open Opportunity for  " & MyContact.FirstName & " " & MyContact.LastName)
                        VoiceCommands.Add("Create Note for  " & MyContact.FirstName & " " & MyContact.LastName)
                    End If
                End If
ErrorCatcher:
                On Error GoTo -1
            Next
            ' Error handling returns to Resume Next after the loop, so form cleanup and grammar
            ' loading do not jump to the loop's label on failure.
            On Error Resume Next
            myform.Hide()
            myform.Close()


            dbGrammarBuilder = New GrammarBuilder()
            dbGrammarBuilder.Append(VoiceCommands) 'construct the grammar from the choices list built previously
            dbContactGrammar = New Grammar(dbGrammarBuilder)
            dbContactGrammar.Enabled = True

            ' The dictation grammar is loaded alongside the command grammar, so free speech that
            ' matches no command can still be recognized.
            Dim dbGrammar As New DictationGrammar("grammar:dictation#pronunciation")
            dbGrammar.Name = "Dictation Grammar"
            dbGrammar.Enabled = True


            ' Err is cleared so that the check below reports only failures from loading grammars,
            ' choosing the audio input, or starting recognition, such as a missing audio device.
            Err.Clear()

            ' LoadGrammarAsync returns at once and the grammars finish loading on the engine's
            ' side. RecognizeMode.Multiple keeps recognizing after each result instead of stopping
            ' after the first.
            recEngine.LoadGrammarAsync(dbContactGrammar)
            recEngine.LoadGrammarAsync(dbGrammar)
            recEngine.SetInputToDefaultAudioDevice()
            ' choose which mode to listen to 
            recEngine.RecognizeAsync(System.Speech.Recognition.RecognizeMode.Multiple)

            If Not (Err.Number = 0) Then
                MsgBox(Err.Description)
            End If

            RDOVoicenameSpace = Nothing


        End If
    End Function


    ''' <summary>
    ''' Each click opens a new non-modal search form; earlier windows stay open.
    ''' </summary>
    Function OnSearchClick(ByVal ribbonID As Office.IRibbonControl)

        Dim SearchForm As New SearchAnyForm
        SearchForm.Show()
    End Function

    ''' <summary>
    ''' Refreshes the cached lookups in a fixed order by passing each INI file name to
    ''' Mapping.LoadSOCacheMAPI, then calls Mapping.CreateCategories. The label is refreshed
    ''' explicitly before each step because the work runs on the UI thread without yielding.
    ''' </summary>
    Function CacheUpdate()

        On Error Resume Next
        Dim CacheFolder As String
        CacheFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        MyWindow.Show()
        MyWindow.Label1.Text = "Caching SalesOutlook Items"
        MyWindow.Label1.Refresh()
        Mapping.LoadSOCacheMAPI("SOSetup.ini")
        MyWindow.Label1.Text = "Caching Folder Drop Downs"
        MyWindow.Label1.Refresh()
        Mapping.LoadSOCacheMAPI("SOFolderDropDowns.ini")
        MyWindow.Label1.Text = "Caching System Folders"
        MyWindow.Label1.Refresh()
        Mapping.LoadSOCacheMAPI("SOSystemFolder.ini")
        MyWindow.Label1.Text = "Caching Folder Views"
        MyWindow.Label1.Refresh()
        Mapping.LoadSOCacheMAPI("SalesOutlookViews.ini")

        Mapping.CreateCategories()

        MyWindow.Label1.Text = "Done"
        MyWindow.Label1.Refresh()
        MyWindow.Hide()

    End Function

    ''' <summary>
    ''' Recursively records the view names of every folder under pFolder in SalesOutlookViews.ini,
    ''' one section per folder name with each view name as both key and value. Views saved for all
    ''' folders of a type, and names containing "...", are left out.
    ''' </summary>
    Private Sub StuffArray(ByVal pFolder As Outlook.MAPIFolder)

        Dim myFolders As Outlook.MAPIFolder
        Dim profileFolder As String
        Dim i As Integer

        Dim SOFolder As String
        SOFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        profileFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim IniFile As String = String.Format(SOFolder & "\SalesOutlookViews.ini")

        System.IO.File.AppendAllText(IniFile, "") 'checks if file exists, creates if needed

        'read each folder - save views
        On Error Resume Next
        For Each myFolders In pFolder.Folders

            ' The file is loaded and saved again for each folder, and the save comes before the
            ' recursive call, so the child's own load already sees the parent's section.
            Dim ini As New MadMilkman.Ini.IniFile

            ini.Load(SOFolder & "\SalesOutlookViews.ini")
            Dim section As MadMilkman.Ini.IniSection

            section = ini.Sections.Add(myFolders.Name)

            MyWindow.Label1.Text = "Reading Folder Views " & myFolders.Name
            MyWindow.Label1.Refresh()

            ' Views is 1-based, so the loop runs from 1 to Count inclusive.
            For i = 1 To myFolders.Views.Count
                If myFolders.Views(i).SaveOption <> Outlook.OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then
                    If InStr(1, myFolders.Views.Item(i).Name, "...", CompareMethod.Binary) > 0 Then
                    Else
                        section.Keys.Add(myFolders.Views.Item(i).Name, myFolders.Views.Item(i).Name)
                    End If

                End If
            Next

            ini.Save(SOFolder & "\SalesOutlookViews.ini")

            If myFolders.Folders.Count > 0 Then
                StuffArray(myFolders)
            End If

        Next

        myFolders = Nothing

    End Sub

    ''' <summary>
    ''' Writes the same view entries through WritePrivateProfileString, using GoTo NextOne to skip
    ''' excluded views. The Try block hides a failure for one folder's views, and the loop moves on
    ''' to the next folder.
    ''' </summary>
    Private Sub StuffArrayOLD(ByVal pFolder As Outlook.MAPIFolder)
        Dim myFolders As Outlook.MAPIFolder
        Dim i As Integer
        Dim Wireturn As Long

        Dim profileFolder As String
        profileFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        'read each folder - save views
        For Each myFolders In pFolder.Folders
            MyWindow.Label1.Text = "Reading Folder Views " & myFolders.Name
            MyWindow.Label1.Refresh()
            Try
                For i = 1 To myFolders.Views.Count
                    If myFolders.Views(i).SaveOption = Outlook.OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then
                        GoTo NextOne
                    End If
                    If InStr(1, myFolders.Views.Item(i).Name, "...", CompareMethod.Binary) > 0 Then
                        GoTo NextOne
                    End If
                    ' WritePrivateProfileString creates the file, section and key as needed and
                    ' overwrites an existing key of the same name.
                    Wireturn = WritePrivateProfileString(myFolders.Name, myFolders.Views.Item(i).Name, myFolders.Views.Item(i).Name, profileFolder & "\SalesOutlookViews.ini")
NextOne:
                Next
            Catch
            End Try
            If myFolders.Folders.Count > 0 Then
                StuffArray(myFolders)
            End If
        Next
        myFolders = Nothing

    End Sub

    ''' <summary>
    ''' Follows the same traversal and filters as StuffArray, but writes each view directly with
    ''' WritePrivateProfileString instead of loading and saving the whole INI per folder. Wireturn
    ''' receives the call's result without being checked, and Resume Next lets a failing folder or
    ''' view be skipped.
    ''' </summary>
    Private Sub RecurseStuffArray(ByVal pFolder As Outlook.MAPIFolder)
        Dim myFolders As Outlook.MAPIFolder
        Dim i As Integer
        Dim Wireturn As Long
        Dim CacheFolder As String
        CacheFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        On Error Resume Next
        For Each myFolders In pFolder.Folders
            MyWindow.Label1.Text = "Reading Folder " & myFolders.Name
            MyWindow.Label1.Refresh()
            For i = 1 To myFolders.Views.Count
                If myFolders.Views(i).SaveOption <> Outlook.OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then
                    If InStr(1, myFolders.Views.Item(i).Name, "...", CompareMethod.Binary) > 0 Then
                    Else
                        Wireturn = WritePrivateProfileString(
                            myFolders.Name,
                            myFolders.Views.Item(i).Name,
                            myFolders.Views.Item(i).Name,
                            CacheFolder & "\SalesOutlookViews.ini")

                    End If


                End If
            Next
            If myFolders.Folders.Count > 0 Then
                RecurseStuffArray(myFolders)
            End If
        Next
    End Sub

End Class
