Option Compare Binary
Imports SalesOutlook
Imports System.Runtime.InteropServices
Imports System.Text
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Exposed to COM through a late-bound dispatch interface only, so callers reach its members by
''' name. The license result in iskeyvalid and the message ID are kept per instance, so each new
''' instance repeats the license check.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDispatch)> _
Public Class Connect

#Region " Constructor "
    ''' <summary>
    ''' Late-bound item handed to the document or spreadsheet form by ShowList; it holds whatever
    ''' the caller passed, including Nothing.
    ''' </summary>
    Public gAttachItem
    ''' <summary>
    ''' Entry ID of the contact that CopyItem duplicates; it must be set before CopyItem is called.
    ''' </summary>
    Public Property MessageID() As String
        Get
            Return mvarMessageID
        End Get
        Set(ByVal Value As String)
            mvarMessageID = Value
            ' The setter also copies the value into goMessageID, so code that reads that variable
            ' sees the same ID.
            goMessageID = mvarMessageID
        End Set
    End Property

    ''' <summary>
    ''' Edition label written by OLDValidateKey, such as "30 Day" or "Enterprise"; it stays Nothing
    ''' until a label is assigned.
    ''' </summary>
    Public gstrSOVersion As String
    ''' <summary>
    ''' Cached Outlook application, filled by GetOutlook.
    ''' </summary>
    Public Property MyApp() As Microsoft.Office.Interop.Outlook.Application
        Get
            Return myoApp
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Outlook.Application)
            myoApp = Value
        End Set
    End Property

    Private mvarMessageID As String
    'local copy
    Private myoApp As Microsoft.Office.Interop.Outlook.Application
    'local copy
    Public FolderCount As Integer
    ''' <summary>
    ''' Reads the license settings post stored beside hostfolder through an RDO session and sets
    ''' iskeyvalid. When RDO finds no post, it hands the same folder to CheckLicenseMAPI. Errors are
    ''' skipped line by line, so a failed step leaves its variable unset and the later checks still
    ''' run.
    ''' </summary>
    Public Function CheckLicense(ByVal hostfolder As Outlook.MAPIFolder)
        On Error Resume Next
        Dim MyMailItem As Object
        Dim MySettings As Object

        Dim HashText As New System.Text.StringBuilder(300)
        Dim sAccount As String
        Dim sKey As String
        Dim sKeySig As String
        Dim MyTeam As String
        Dim MyNumberOfSeats As String
        Dim ValidAccount As Boolean
        Dim ValidKey As Boolean
        Dim strFilter As String = """http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Post.JalviLinSetup'"
        On Error Resume Next
        ' Only this Jet-style filter reaches Find; it selects the first item whose message class
        ' is the setup post class.
        strFilter = "[MessageClass] = 'IPM.Post.JalviLinSetup'"
        Dim omg As Object
        omg = CreateObject("JalviLinOMG.RDOSession")
        omg.Logon(, , , , , True)

        Dim objFolder As Object = Nothing
        ' The settings post sits in the parent of hostfolder. The folder is therefore reopened
        ' through RDO from Outlook's entry and store IDs, and its Parent's items are searched.
        objFolder = omg.GetFolderFromID(hostfolder.EntryID, hostfolder.StoreID)
        Dim objItems As Object = objFolder.Parent.Items
        MySettings = objItems.Find(strFilter)
        ' Find returns Nothing when no post matches. The object-model fallback then performs the
        ' whole check, and this method stops without touching iskeyvalid itself.
        If TypeName(MySettings) = "Nothing" Or MySettings Is Nothing Then
            CheckLicenseMAPI(hostfolder)
            Exit Function
        End If
        ' Seat count from the public named property. It is hashed together with the account and
        ' expiry text, so changing it without a newly issued key breaks the hash match.
        Dim MyFields As Object = MySettings.Fields("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Number of users")
        MyFields = MySettings.Fields("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Number of users")

        ' Web1 is compared below as the expected MD5 hash, and Web2 is parsed as the expiry date
        ' in month/day/year form.
        sKey = MySettings.Fields("License Key Web1")
        sKeySig = MySettings.Fields("License Key Web2")
        MyTeam = MySettings.Fields("Team")
        sAccount = MySettings.Fields("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account Name")

        ValidAccount = False
        ' True here means the account name appears in the exclusion line of the local version
        ' file; that ends the check with iskeyvalid False.
        ValidAccount = CheckExcludedCompany(sAccount)
        If ValidAccount Then
            MsgBox("***** THIS IS A PIRATED COPY OF JALVILIN! ****" & vbCr & _
            "Please Contact JalviLin 555 010-0100 www.vendor.example", vbExclamation, "JalviLin")
            iskeyvalid = False
            Exit Function
        Else
            ' The settings item is discarded without saving and released before the demo and hash
            ' checks, which only use the copied strings.
            MySettings.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
            MySettings = Nothing
            GC.Collect()
        End If
        ' The fixed demo account skips the hash. Validity is judged from the age in days of the
        ' add-in's APPDATA folder, and the method returns before the hash, expiry and team checks.
        If sAccount = "JalviLin Demo" Then

            Dim fso As Object
            fso = CreateObject("Scripting.FilesystemObject")
            Dim AppDataFolder As String = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin\"
            Dim MySpecialFolder = fso.getfolder(AppDataFolder)
            If IsDate(MySpecialFolder.datecreated) Then
                Dim ndays As Integer
                ' For a folder created 20 days ago, ndays is 20 and the demo is valid; at 26 it
                ' has expired, since only values above 25 fail.
                ndays = DateDiff(DateInterval.Day, MySpecialFolder.datecreated, Now())
                If ndays > 25 Then
                    MsgBox("Demo key has expired")
                    iskeyvalid = False
                    Exit Function
                Else
                    iskeyvalid = True
                End If
            Else
                MsgBox("Demo key has expired")
                iskeyvalid = False
                Exit Function
            End If

            iskeyvalid = True
            Exit Function
        End If
        ' The key is valid when the MD5 of account, seat count and expiry text equals sKey,
        ' ignoring case. For example, account "Acct", 5 seats and "12/31/2030" hash the text
        ' "Acct512/31/2030". On a mismatch the method exits and iskeyvalid keeps its earlier
        ' value.
        ValidKey = verifyMd5Hash(sAccount & MyFields & sKeySig, sKey)
        If Not ValidKey Then
            Exit Function
        End If
        Dim arrString As Array
        ' The expiry text splits on "/" with the month first, so "12/31/2030" gives month 12, day
        ' 31, year 2030.
        arrString = Split(sKeySig, "/")
        Dim Thisday As Integer = arrString(1)
        Dim Thismonth As Integer = arrString(0)
        Dim Thisyear As Integer = arrString(2)
        Dim licensedate As Date = sKeySig
        ' Year, then month, then day are compared with today. The expiry day itself still counts
        ' as valid because of the >= test.
        If Thisyear > Year(Now()) Then
            iskeyvalid = True
        ElseIf Thisyear = Year(Now()) Then
            If Thismonth > Month(Now()) Then
                iskeyvalid = True
            ElseIf Thismonth = Month(Now()) Then
                If Thisday >= DateAndTime.Day(Now()) Then
                    iskeyvalid = True
                Else
                    MsgBox("JalviLin License key expired on " & sKeySig)
                End If
            Else
                MsgBox("JalviLin License key expired on " & sKeySig)
            End If

        End If
        Dim sName As String
        ' The registry user name must occur inside the Team text. The test is a substring search,
        ' so "Ann" matches within "Ann;Bob". The team check runs whatever the date outcome was.
        sName = GetUserName()
        If InStr(MyTeam, sName) > 0 Then
        Else
            MsgBox(sName & " is an invalid JalviLin User")
            iskeyvalid = False
            Exit Function
        End If
        MySettings = Nothing
    End Function
    ''' <summary>
    ''' Same license check as CheckLicense, but through Outlook's own object model and user
    ''' properties; it is used when RDO finds no settings post. Errors are skipped, so missing
    ''' properties yield empty values.
    ''' </summary>
    Public Function CheckLicenseMAPI(ByVal hostfolder As Outlook.MAPIFolder)
        On Error Resume Next
        Dim MyMailItem As Outlook.PostItem
        Dim MySettings As Outlook.PostItem
        Dim HashText As New System.Text.StringBuilder(300)
        Dim sAccount As String
        Dim sKey As String
        Dim MyTeam As String
        Dim MyNumberOfSeats As String
        Dim ValidAccount As Boolean
        Dim ValidKey As Boolean
        Dim strFilter As String = """http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Post.JalviLinSetup'"
        On Error Resume Next
        strFilter = "[MessageClass] = 'IPM.Post.JalviLinSetup'"
        Dim olItems As Outlook._Items = hostfolder.Parent.Items
        MySettings = olItems.Find(strFilter)
        ' When no post is found, nothing inside runs and iskeyvalid is left as it was.
        If TypeName(MySettings) = "Nothing" Then
        Else

            Dim NumberOfSeats As Object = MySettings.UserProperties("Number of users").Value
            sKey = MySettings.UserProperties("License Key Web1").Value
            Dim sKeySig As String = MySettings.UserProperties("License Key Web2").Value
            Dim sTeam As String = MySettings.UserProperties("Team").Value
            Dim sAcct As String = MySettings.UserProperties("Account Name").Value
            ' The post is closed and dropped before the checks, which work only on the copied
            ' property values.
            CType(MySettings, Outlook._PostItem).Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
            MySettings = Nothing
            ' The demo rule here allows up to 30 days of folder age, against 25 in CheckLicense;
            ' for example, a 28-day-old folder passes here but fails there.
            If sAcct = "JalviLin Demo" Then
                Dim fso As Object
                fso = CreateObject("Scripting.FilesystemObject")
                Dim AppDataFolder As String = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin\"
                Dim MySpecialFolder = fso.getfolder(AppDataFolder)
                Dim ndays As Integer
                ndays = DateDiff(DateInterval.Day, MySpecialFolder.datecreated, Now())
                If ndays > 30 Then
                    MsgBox("Demo key has expired")
                    iskeyvalid = False
                Else
                    iskeyvalid = True
                End If
            Else
                ' Same hash rule as in CheckLicense; the expiry date and team membership are
                ' examined only when it matches.
                ValidKey = verifyMd5Hash(sAcct & NumberOfSeats & sKeySig, sKey)
                If ValidKey Then
                    Dim arrString As Array
                    arrString = Split(sKeySig, "/")
                    Dim Thisday As Integer = arrString(1)
                    Dim Thismonth As Integer = arrString(0)
                    Dim Thisyear As Integer = arrString(2)

                    Dim licensedate As Date = sKeySig
                    If Thisyear > Year(Now()) Then
                        iskeyvalid = True
                    ElseIf Thisyear = Year(Now()) Then
                        If Thismonth > Month(Now()) Then
                            iskeyvalid = True
                        ElseIf Thismonth = Month(Now()) Then
                            If Thisday >= DateAndTime.Day(Now()) Then
                                iskeyvalid = True
                            Else
                                MsgBox("JalviLin License key expired On " & sKeySig)
                            End If
                        Else
                            MsgBox("JalviLin License key expired On " & sKeySig)
                        End If

                    End If
                    Dim sName As String
                    sName = GetUserName()
                    ' Substring membership test against the Team property, as in CheckLicense; a
                    ' miss clears iskeyvalid even when the date passed.
                    If InStr(sTeam, sName) > 0 Then
                    Else
                        MsgBox(sName & " Is an invalid JalviLin User")
                        iskeyvalid = False
                    End If
                End If
            End If
        End If
        hostfolder = Nothing
        olItems = Nothing
        ' Final close and COM release of the settings item, followed by a collection; errors at
        ' this point are skipped.
        CType(MySettings, Outlook._PostItem).Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
        Marshal.ReleaseComObject(MySettings)
        GC.Collect()
        MySettings = Nothing

    End Function
    ''' <summary>
    ''' Builds a DASL filter that finds items whose fieldName property contains MyID and applies it
    ''' to the list control MyList, after checking the license. It returns the filter text, or the
    ''' text "Invalid License Key" when the license fails, which callers must test for.
    ''' </summary>
    Public Function BuildDASL(ByVal fieldName As String, ByVal MyID As String, ByVal MyCompany As String, _
    ByRef MyInspector As Object, ByRef MyList As Object, ByVal MyViewName As String, _
    ByRef myFolder As String) As String
        On Error Resume Next
        Dim myoApp As Microsoft.Office.Interop.Outlook.Application
        ' A fresh Outlook application object is used to reach the session, not the cached MyApp.
        myoApp = New Microsoft.Office.Interop.Outlook.Application
        Dim dasl As String
        Dim currentFilter As String
        Dim regKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the add-in's key under HKCU and creates it when absent. On a first
        ' run the reads below therefore get Nothing, which is converted to "".
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        Dim MyListID As String
        MyListID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim MyStoreID As String
        MyStoreID = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        Dim myContactsFolder As Object
        On Error Resume Next
        myContactsFolder = myoApp.Session.GetFolderFromID(MyListID, MyStoreID)
        ' The license is checked only while iskeyvalid is False, so after one success this
        ' instance skips the check on later calls.
        If Not iskeyvalid Then CheckLicense(myContactsFolder)
        If iskeyvalid = False Then
            MsgBox("JalviLin License key Is Not valid. ")
            ' The inspector that started the search is closed before returning, with 1 passed as
            ' its argument.
            MyInspector.close(1)
            BuildDASL = "Invalid License Key"
            myContactsFolder = Nothing
            Exit Function
        End If
        Dim SearchSubFolders As Boolean = False
        Dim SubFolderSearchValue As String = ""
        SubFolderSearchValue = Convert.ToString(regKey.GetValue("EnableDesktopSearch"))
        regKey.Close()
        ' Only the text "1" enables the content-indexed phrase search; any other value, or none,
        ' uses the Like form.
        If SubFolderSearchValue = "1" Then

            SearchSubFolders = True
        End If
        ' Single quotes are doubled so the ID cannot end the quoted literal; O'Neil becomes
        ' O''Neil.
        MyID = Replace(MyID, "'", "''")
        If SearchSubFolders And MyCompany <> "" Then
            MyCompany = Replace(MyCompany, "'", "''")
            ' An ID that starts with "{" has the shape produced by GenerateID and is matched
            ' alone; other IDs must also phrase-match the company in Account Name.
            If Left(MyID, 1) = "{" Then
                dasl = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-" & _
                    "C000-000000000046}/" & fieldName & """ ci_phrasematch '%" & MyID & "%'"
            Else
                dasl = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-" & _
                    "C000-000000000046}/" & fieldName & """ ci_phrasematch '%" & MyID & "%' AND ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name""" & _
                    " ci_phrasematch '" & MyCompany & "'"
            End If
        Else
            ' Default form: with fieldName "CustomerID" and MyID "42", the filter is the quoted
            ' property path ending in /CustomerID followed by Like '%42%', a substring match
            ' anywhere in the value.
            dasl = """" & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-" & _
                   "C000-000000000046}/" & fieldName & """" & _
                   " Like '%" & MyID & "%'"
        End If

        ' Both filters are cleared before the folder and view are set, so any filter read back
        ' afterwards comes from the folder or view just applied.
        MyList.Filter = ""
        MyList.FilterAppend = ""
        MyList.Folder = myFolder
        MyList.View = MyViewName
        currentFilter = MyList.Filter
        ' An existing filter is kept and joined with AND through FilterAppend; otherwise the new
        ' text becomes the main Filter. The returned string includes the joined text.
        If currentFilter <> "" Then
            dasl = dasl & " AND " & currentFilter
            MyList.FilterAppend = dasl
        Else
            MyList.Filter = dasl
        End If

        myContactsFolder = Nothing
        Return dasl
    End Function
    ''' <summary>
    ''' Returns True when Company appears in the second line of the version text file in APPDATA;
    ''' with no file it returns the default False. An empty Company yields True whenever that line
    ''' is non-empty, because InStr returns the start position for an empty search string.
    ''' </summary>
    Public Function CheckExcludedCompany(ByVal Company As String) As Boolean
        ''Checks to see if valid Registration provided exclusion from setup file
        On Error Resume Next
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin\"
        Err.Clear()
        If System.IO.File.Exists(SpecialFolder & "JalviLinVersion.txt") Then
            Dim MyString, MyFile As String
            Dim objInputFile As System.IO.StreamReader
            objInputFile = New System.IO.StreamReader(SpecialFolder & "JalviLinVersion.txt")
            ' The first line is read and dropped; only the second line is searched.
            MyString = objInputFile.ReadLine()
            MyString = objInputFile.ReadLine()
            If InStr(MyString, Company) > 0 Then
                CheckExcludedCompany = True
            Else
                CheckExcludedCompany = False
            End If
            objInputFile.Close()
            objInputFile = Nothing
        End If
    End Function
    ''' <summary>
    ''' Maps "Account Profiles" or "System Folder" to the folder entry ID stored in the registry;
    ''' any other option returns Nothing.
    ''' </summary>
    Public Function GetFolderId(ByVal FolderOption As String) As String
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        Dim MyListID As String
        MyListID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Select Case FolderOption
            Case "Account Profiles"
                GetFolderId = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
            Case "System Folder"
                GetFolderId = Convert.ToString(regKey.GetValue("SystemFolderID"))
            Case Else
                regKey.Close()
                Exit Function
        End Select
        regKey.Close()

    End Function
    ''' <summary>
    ''' User name stored by the add-in in the registry, which the license checks look for in the
    ''' Team field; it is "" when the value is absent.
    ''' </summary>
    Public Function GetUserName() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        GetUserName = Convert.ToString(regKey.GetValue("UserName"))
        regKey.Close()
    End Function
    ''' <summary>
    ''' Braced GUID text of 38 characters, hex digits grouped 8-4-4-4-12 inside the braces;
    ''' BuildDASL recognises IDs of this shape by the leading brace.
    ''' </summary>
    Public Function GenerateID() As String
        Dim myCustomerID As System.Guid = System.Guid.NewGuid
        GenerateID = "{" & myCustomerID.ToString & "}"
    End Function
    ''' <summary>
    ''' Store ID that pairs with the account-profile folder ID when the folder is opened by ID.
    ''' </summary>
    Public Function GetStoreID() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        GetStoreID = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        regKey.Close()
    End Function
    Public Function GetAlignment() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        GetAlignment = Convert.ToString(regKey.GetValue("Alignment"))
        regKey.Close()
    End Function
    Public Function GetDLLPath() As String
        ' 32-bit program files folder; where that variable is undefined, the result is just the
        ' backslash and the folder name.
        GetDLLPath = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "\JalviLin"
    End Function
    Public Function GetSecurityOverride() As Boolean
        On Error Resume Next
        Dim myKey As Microsoft.Win32.RegistryKey
        Dim myVal As Boolean
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        ' The registry text is converted to Boolean. "True", "False" or a number (non-zero is
        ' True) convert; an empty or other value raises an error that is skipped, leaving myVal
        ' False.
        myVal = Convert.ToString(regKey.GetValue("Security"))
        regKey.Close()
        GetSecurityOverride = myVal

    End Function
    ''' <summary>
    ''' Writes one value under an HKCU path, creating the key if needed, and reports success as
    ''' whether any error had been raised by then.
    ''' </summary>
    Public Function SetCUReg(ByVal Path As String, ByVal Key As String, ByVal MyValue As Object) As Boolean
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Path)
        regKey.SetValue(Key, MyValue)
        If Err.Number = 0 Then
            SetCUReg = True
        Else
            SetCUReg = False
        End If
        regKey.Close()
    End Function
    Public Function GetOutlookVersion() As String
        GetOutlookVersion = "14"
    End Function
    ''' <summary>
    ''' Duplicates the contact whose entry ID is in MessageID into objDestFolder and returns the
    ''' moved copy's entry ID; the final message class is chosen from the destination folder.
    ''' </summary>
    Public Function CopyItem(ByVal objSourceFolder As Outlook.MAPIFolder, ByVal objDestFolder As Outlook.MAPIFolder) As String
        ''Copy item by ID to a specified folder
        Dim myoApp As Microsoft.Office.Interop.Outlook.Application
        myoApp = New Microsoft.Office.Interop.Outlook.Application
        On Error Resume Next
        ''copy contact
        Dim objSourceItem As Outlook.ContactItem
        objSourceItem = myoApp.Session.GetItemFromID(MessageID)
        Dim objDestItem As Outlook.ContactItem
        ' The copy starts as a mailing contact, takes its CustomerID from the source's ContactID
        ' user property, and is saved before the move.
        objDestItem = objSourceItem.Copy
        objDestItem.MessageClass = "IPM.Contact.Mailing"
        objDestItem.CustomerID = objSourceItem.UserProperties.Item("ContactID").Value
        objDestItem.Save()
        Dim myItem As Object
        ' Move returns the item in its new folder, so the class changes below and the returned ID
        ' use myItem, not objDestItem.
        myItem = objDestItem.Move(objDestFolder)
        ' The three checks run in order and a later one overrides an earlier one; a folder named
        ' "Account Contacts" whose default class is IPM.Contact ends with IPM.Contact.
        If objDestFolder.Name = "Account Contacts" Then
            myItem.messageclass = "IPM.Contact.Account Contact"
            myItem.Save()
        End If
        If objDestFolder.DefaultMessageClass = "IPM.Contact" Then
            myItem.messageclass = "IPM.Contact"
            myItem.Save()
        End If
        If objDestFolder.Name = "Mailings" Then
            myItem.messageclass = "IPM.Contact.Mailing"
            myItem.Save()
        End If
        CType(objDestItem, Outlook._ContactItem).Close(Outlook.OlInspectorClose.olDiscard)
        objDestItem = Nothing
        Return myItem.entryid
    End Function
    ' ShowItems, the form this opens, is missing from the repository and nothing calls this (README)
#If ShowItemsForm Then
    ''' <summary>
    ''' Opens the item-list form modelessly, so this method returns while the form stays open.
    ''' </summary>
    Public Sub ShowItemsMenu(Optional ByVal pMessage As Object = Nothing)
        ''opens the showitems view
        Dim myForm As New ShowItems()
        On Error Resume Next
        If TypeName(pMessage) <> "Nothing" Then
            Dim MyID As String
            MyID = pMessage.EntryID
            Dim MyStoreID As String
            MyStoreID = pMessage.Parent.StoreID
            Dim MyMessageClass As String
            MyMessageClass = pMessage.MessageClass
        End If

        myForm.Show()

    End Sub
#End If
    ''' <summary>
    ''' Blocks the calling thread, here the UI thread, for the given number of milliseconds.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' Shows mytext in a wait form for SleepTime milliseconds, then closes it. Empty text creates
    ''' and disposes the form without showing it, and 0 closes the form straight after showing it.
    ''' </summary>
    Public Function ShowImportMessage(ByVal mytext As String, ByVal SleepTime As Long)
        On Error Resume Next
        Dim myform As New frmWait
        If mytext = "" Then
            myform.Hide()
            myform.Close()
            myform.Dispose()
            Exit Function
        End If
        myform.Show()
        myform.Label1.Text = mytext
        ' Refresh paints the label at once. The thread then sleeps and processes no messages, so
        ' without this call the text would not appear.
        myform.Label1.Refresh()
        If SleepTime = 0 Then
            myform.Hide()
            myform.Close()
            myform.Dispose()
            Exit Function
        End If
        Sleep(SleepTime)
        myform.Hide()
        myform.Close()
        myform.Dispose()
    End Function
    ''' <summary>
    ''' Same wait form, with a fixed display time of one second.
    ''' </summary>
    Public Function ShowMessage(ByVal mytext)
        On Error Resume Next
        Dim myform As New frmWait
        myform.Show()
        myform.Label1.Text = mytext
        myform.Label1.Refresh()
        Sleep(1000)
        myform.Hide()
        myform.Close()
        myform.Dispose()
    End Function
    ''' <summary>
    ''' Loads the report file at rpt, fills its parameters and opens it in the viewer form, with the
    ''' IDs copied into the form's fields. pQualifyID feeds both the pCSID and pQualifyID
    ''' parameters.
    ''' </summary>
    Public Sub runReportC(ByVal rpt As String, ByVal rName As String, ByVal ServerName As String, Optional ByVal pKeyID As String = "", Optional ByVal pID As String = "", Optional ByVal pContactID As String = "", Optional ByVal pOppID As String = "", Optional ByVal pQualifyID As String = "", Optional ByVal pPostToFolderPath As String = "", Optional ByVal pMessageClassToPost As String = "")

        On Error Resume Next
        MyViewer = New frmDispRpt11
        Dim MyReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        MyReport.Load(rpt)
        MyReport.SetParameterValue("pAccountID", pKeyID)
        MyReport.SetParameterValue("pOppID", pOppID)
        MyReport.SetParameterValue("pCSID", pQualifyID)
        MyReport.SetParameterValue("pContactID", pContactID)
        MyReport.SetParameterValue("pQualifyID", pQualifyID)

        MyViewer.Text = MyViewer.Text & " - " & rName
        MyViewer.CrystalReportViewer1.ReportSource = MyReport
        MyViewer.mAccountID.Text = pID
        MyViewer.mContactID.Text = pContactID
        MyViewer.mOppID.Text = pOppID
        MyViewer.mCSID.Text = pQualifyID
        MyViewer.mMessageClass.Text = pMessageClassToPost
        MyViewer.mPostToFolder.Text = pPostToFolderPath
        MyViewer.mReportName.Text = rpt
        MyViewer.Show()
        ' The report file is deleted right after the viewer opens, so rpt must point to a copy the
        ' caller no longer needs.
        Kill(rpt)
    End Sub
    ''' <summary>
    ''' Variant without the title change and the pQualifyID parameter. When pKeyID is given, the
    ''' parameter list is reset and InquiryNumber is set to it before the standard parameters.
    ''' </summary>
    Public Sub runReportCold(ByVal rpt As String, ByVal rName As String, ByVal ServerName As String, Optional ByVal pKeyID As String = "", Optional ByVal pID As String = "", Optional ByVal pContactID As String = "", Optional ByVal pOppID As String = "", Optional ByVal pCSID As String = "", Optional ByVal pPostToFolderPath As String = "", Optional ByVal pMessageClassToPost As String = "")
        '' Send the contact to the crystal report
        On Error Resume Next
        MyViewer = New frmDispRpt11
        Dim MyReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        MyReport.Load(rpt)
        If pKeyID <> "" Then
            MyReport.ParameterFields.Clear()
            MyReport.ParameterFields.Add("InquiryNumber")
            MyReport.SetParameterValue("InquiryNumber", pKeyID)
        End If
        MyReport.SetParameterValue("pAccountID", pKeyID)
        MyReport.SetParameterValue("pOppID", pOppID)
        MyReport.SetParameterValue("pCSID", pCSID)
        MyReport.SetParameterValue("pContactID", pContactID)

        MyViewer.CrystalReportViewer1.ReportSource = MyReport
        MyViewer.mAccountID.Text = pID
        MyViewer.mContactID.Text = pContactID
        MyViewer.mOppID.Text = pOppID
        MyViewer.mMessageClass.Text = pMessageClassToPost
        MyViewer.mPostToFolder.Text = pPostToFolderPath
        MyViewer.mReportName.Text = rpt
        MyViewer.Show()
        ' As in runReportC, the report file is deleted after the viewer is shown.
        Kill(rpt)
    End Sub
    ''' <summary>
    ''' Runs the SQL text MySelect over the folder's items through an RDO session and a MAPI table
    ''' object, and returns an ADO recordset; the items are sorted by modification time first.
    ''' </summary>
    Public Function GetServerRecordset(ByVal myFolder As Outlook.Folder, ByVal MySelect As String) As ADODB.Recordset
        On Error Resume Next
        Dim myContactsFolder As Redemption.RDOFolder
        Dim myStringProperty As String
        Dim Access As Integer, Data As Integer
        Access = 512
        Data = 16
        Dim omg As Redemption.RDOSession
        omg = CreateObject("JalviLinOMG.RDOSession")
        omg.Logon()
        ' The folder is reopened through RDO from Outlook's IDs, with the combined flag value 528
        ' as the third argument.
        myContactsFolder = omg.GetFolderFromID(myFolder.EntryID, myFolder.StoreID, Access + Data)
        Dim colItems As Redemption.RDOItems
        Dim OutlookItems As Object
        colItems = myContactsFolder.Items
        colItems.Sort("[Modified]")
        OutlookItems = CreateObject("JalviLinOMG.MAPITable")
        OutlookItems.Item = colItems
        GetServerRecordset = OutlookItems.ExecSQL(MySelect)
        ' The session is logged off before the recordset is returned.
        omg.Logoff()
        omg = Nothing
        OutlookItems = Nothing
    End Function
    ''' <summary>
    ''' Instance cache of the license result. It is False until CheckLicense or CheckLicenseMAPI
    ''' sets it, and BuildDASL reads it.
    ''' </summary>
    Private iskeyvalid As Boolean = False
    ''' <summary>
    ''' Returns the Outlook application, falling back to CreateObject when GetObject yields nothing,
    ''' and caches the result in MyApp.
    ''' </summary>
    Public Function GetOutlook() As Microsoft.Office.Interop.Outlook.Application
        On Error Resume Next
        Dim objApp As Microsoft.Office.Interop.Outlook.Application
        objApp = GetObject("Outlook.Application")
        If TypeName(objApp) = "Nothing" Then
            objApp = CreateObject("Outlook.Application")
        End If
        GetOutlook = objApp
        MyApp = objApp
        GetOutlook = MyApp
    End Function

    ''' <summary>
    ''' Same as GetServerRecordset, but for an Outlook Items collection already in hand, with no
    ''' session and no sorting.
    ''' </summary>
    Public Function GetRecordset(ByVal myItems As Outlook.Items, ByVal MySelect As String) As ADODB.Recordset
        On Error Resume Next
        Dim myContactsFolder As Object
        Dim OutlookItems As Object
        OutlookItems = CreateObject("JalviLinOMG.MAPITable")
        OutlookItems.Item = myItems
        GetRecordset = OutlookItems.ExecSQL(MySelect)
        OutlookItems = Nothing
    End Function


#End Region
#Region " Utility Functions "
    Private Declare Function GetPrivateProfileStringBuilder Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' ANSI string overload. A VB Declare passes a ByVal String through a buffer that is copied
    ''' back on return, so callers preallocate it with Space and trim it by the returned length.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Builds a backslash path by walking Parent upward; a folder Contacts under Mailbox gives
    ''' "\Mailbox\Contacts".
    ''' </summary>
    Public Function returnfolderpath(ByVal objFolder) As String
        On Error Resume Next
        Dim strFolder As String = "\" & objFolder.Name
        Dim strParentFolderName As String
        Dim objSubFolder As Outlook.MAPIFolder = objFolder
        Dim objNextFolder As Outlook.MAPIFolder
        ' The walk stops at the first error. Above the top folder, Parent is not a MAPIFolder, so
        ' the typed assignment raises and the loop ends.
        Do While Err.Number = 0
            objNextFolder = objSubFolder.Parent
            If Err.Number Then Exit Do
            strFolder = "\" & objNextFolder.Name & strFolder
            objSubFolder = objNextFolder
        Loop
        returnfolderpath = strFolder
        objSubFolder = Nothing
        objNextFolder = Nothing
    End Function
    ''' <summary>
    ''' Resolves a backslash path that starts at the parent of the account-profile folder named in
    ''' the registry; "Accounts\Open" becomes that parent's Folders("Accounts").Folders("Open").
    ''' </summary>
    Public Function ReturnFolderFromPath(ByVal RootPath As String) As Outlook.MAPIFolder
        On Error Resume Next
        Dim objCurrentFolder As Outlook.MAPIFolder
        Dim arrFolders As Array
        Dim lngLoop As Long

        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        Dim MyListID As String
        MyListID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim MyStoreID As String
        MyStoreID = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        regKey.Close()
        Dim myContactsFolder As Object
        objCurrentFolder = golapp.GetNamespace("MAPI").GetFolderFromID(MyListID, MyStoreID)
        objCurrentFolder = objCurrentFolder.Parent
        If InStr(1, RootPath, "\") > 0 Then
            arrFolders = Split(RootPath, "\")
            For lngLoop = 0 To UBound(arrFolders)
                objCurrentFolder = objCurrentFolder.Folders(arrFolders(lngLoop))
            Next
        Else
            objCurrentFolder = objCurrentFolder.Folders(RootPath)
        End If
        ReturnFolderFromPath = objCurrentFolder
        objCurrentFolder = Nothing
    End Function
    ''' <summary>
    ''' Returns the sorted key names of the DropDownName section of the drop-downs INI file in
    ''' APPDATA. When the section is empty or missing, it returns a one-element array holding "No
    ''' Cache Values".
    ''' </summary>
    Public Function GetDropDownsCache(ByVal DropDownName As String)
        On Error Resume Next
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        Dim sResult As String = Space(16384)
        Dim lRet As Long
        Dim lLen As Long
        Dim MyArray() As Object
        lLen = Len(sResult)
        ' With a null key name, the API lists every key in the section, each followed by a null
        ' character, and returns the count without the final extra null.
        lRet = GetPrivateProfileString(DropDownName, vbNullString, "", sResult, lLen, SpecialFolder & "\SOFolderDropDowns.ini")
        If lRet > 0 Then
            ' Dropping the last character removes the final key's null before splitting. Keys A
            ' and B come back as A, null, B, null with a count of 4; that is trimmed to A, null, B
            ' and split into A and B.
            sResult = Left$(sResult, lRet - 1)
            Dim myArray2
            myArray2 = Split(sResult, vbNullChar)
            myArray2 = SortArray(myArray2)
            ReDim MyArray(UBound(myArray2))
            Dim k As Long
            For k = 0 To UBound(myArray2)
                MyArray(k) = myArray2(k)
            Next k
        Else
            sResult = "No Cache Values"
            ReDim MyArray(0)
            MyArray(0) = sResult
        End If
        GetDropDownsCache = MyArray
    End Function
    ''' <summary>
    ''' Returns the values of the setup form section of the setup INI file, in key order; the keys
    ''' are listed first, then each value is read with its own call.
    ''' </summary>
    Public Function GetSetupCache()
        'gets the cache for the last entered values in the setup form
        On Error Resume Next
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        Dim sResult As String = Space(4096)
        Dim lRet As Long
        Dim lLen As Long
        Dim MyArray() As Object
        Dim mystring As String
        Dim nlen As Integer
        lLen = Len(sResult)
        lRet = GetPrivateProfileString("JalviLinSetup Form", vbNullString, "", sResult, lLen, SpecialFolder & "\SOSetup.ini")
        If lRet > 0 Then
            sResult = Left$(sResult, lRet - 1)
            Dim myArray2() As String
            myArray2 = Split(sResult, vbNullChar)
            ReDim MyArray(UBound(myArray2))
            Dim k As Long
            For k = 0 To UBound(myArray2)
                mystring = Space(8192)
                nlen = Len(mystring)
                sResult = GetPrivateProfileString("JalviLinSetup Form", myArray2(k), "", mystring, nlen, SpecialFolder & "\SOSetup.ini")
                ' The second call returns the value's length, so Left keeps exactly the value;
                ' values longer than the 8192-character buffer come back cut.
                MyArray(k) = Left(mystring, sResult)
            Next k
        Else
            sResult = "No Cache Values"
            ReDim MyArray(0)
            MyArray(0) = sResult
        End If
        GetSetupCache = MyArray
    End Function
    ''' <summary>
    ''' Same two-step read as GetSetupCache, for the named section of the system-folder INI file,
    ''' with a 512-character buffer per value.
    ''' </summary>
    Public Function GetSystemFolderCache(ByVal FolderOrQuadrantName As String)
        'gets the cache for the last entered values in the setup form
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\" & _
        "Outlook\Options\JalviLin")
        Dim MyListID As String
        MyListID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim MyStoreID As String
        MyStoreID = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        Dim MySystemFolderID As String
        MySystemFolderID = Convert.ToString(regKey.GetValue("SystemFolderID"))
        regKey.Close()
        Dim sResult As String = Space(4096)
        Dim lRet As Long
        Dim lLen As Long
        Dim MyArray() As Object
        Dim mystring As String
        Dim nlen As Integer
        lLen = Len(sResult)
        lRet = GetPrivateProfileString(FolderOrQuadrantName, vbNullString, "", sResult, lLen, SpecialFolder & "\SOSystemFolder.ini")
        If lRet > 0 Then
            sResult = Left$(sResult, lRet - 1)
            Dim myArray2() As String
            myArray2 = Split(sResult, vbNullChar)
            ReDim MyArray(UBound(myArray2))
            Dim k As Long
            For k = 0 To UBound(myArray2)
                mystring = Space(512)
                nlen = Len(mystring)
                sResult = GetPrivateProfileString(FolderOrQuadrantName, myArray2(k), "", mystring, nlen, SpecialFolder & "\SOSystemFolder.ini")
                MyArray(k) = Left(mystring, sResult)
            Next k
        Else
            sResult = "No Cache Values"
            ReDim MyArray(0)
            MyArray(0) = sResult
        End If
        GetSystemFolderCache = MyArray
    End Function
    ''' <summary>
    ''' Bubble sort that works in place and also returns the array; passes repeat until one makes no
    ''' swap. With Option Compare Binary, strings order by character code, so "Zeta" comes before
    ''' "alpha". An empty array passes through unchanged.
    ''' </summary>
    Private Function SortArray(ByRef TheArray)
        On Error Resume Next
        Dim A As Long
        Dim sorted As Boolean
        Dim Swap As String
        Dim Worker
        sorted = False
        Do While Not sorted
            sorted = True
            For A = 0 To UBound(TheArray) - 1
                If TheArray(A) > TheArray(A + 1) Then
                    Swap = TheArray(A + 1)
                    TheArray(A + 1) = TheArray(A)
                    TheArray(A) = Swap
                    sorted = False
                End If
            Next A
        Loop
        SortArray = TheArray
    End Function
    ''' <summary>
    ''' Returns the view names that GetFolderViews saved for FolderName, or a single "No View"
    ''' entry.
    ''' </summary>
    Public Function FolderViews(ByVal FolderName As String)
        ''Get views for a user-defined folder
        On Error Resume Next
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        Dim sResult As String = Space(4096)
        Dim lRet As Long
        Dim lLen As Long
        Dim MyArray() As Object
        lLen = Len(sResult)
        lRet = GetPrivateProfileString(FolderName, vbNullString, "", sResult, lLen, SpecialFolder & "\JalviLinViews.ini")
        If lRet > 0 Then
            sResult = Left$(sResult, lRet - 1)
            Dim myArray2
            myArray2 = Split(sResult, vbNullChar)
            ReDim MyArray(UBound(myArray2))
            Dim k As Long
            For k = 0 To UBound(myArray2)
                MyArray(k) = myArray2(k)
            Next k
        Else
            sResult = "No View"
            ReDim MyArray(0)
            MyArray(0) = sResult
        End If
        FolderViews = MyArray
    End Function
    ''' <summary>
    ''' Records each view of subFolder in the views INI file, under a section named after the
    ''' folder, as a key whose value is the view's own name; FolderViews reads these back.
    ''' </summary>
    Public Function GetFolderViews(ByVal subFolder As Outlook.MAPIFolder) As Array
        On Error Resume Next
        Dim lResult As Long
        Dim MyViews As Array
        Dim l As Integer
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        ' The array has one slot per view plus slot 0, so index l matches the 1-based Views
        ' collection. Slot 0 and skipped views stay Nothing; the others hold the API's return
        ' value, which is non-zero on success.
        MyViews = Array.CreateInstance(GetType(Object), subFolder.Views.Count() + 1)
        For l = 1 To subFolder.Views.Count()
            ' Views saved for all folders of the type, and names containing "...", are not
            ' recorded.
            If subFolder.Views.Item(l).SaveOption = Outlook.OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then GoTo NextOne
            If InStr(1, subFolder.Views.Item(l).Name, "...") > 0 Then GoTo NextOne
            MyViews(l) = WritePrivateProfileString(subFolder.Name, subFolder.Views.Item(l).Name, _
            subFolder.Views.Item(l).Name, SpecialFolder & "\JalviLinViews.ini")
NextOne:

        Next

        GetFolderViews = MyViews
    End Function
#End Region
    ''' <summary>
    ''' Returns a two-element array with the seat count in element 0 and the text "True" in element
    ''' 1; the key and company are not examined.
    ''' </summary>
    Public Function testvalidatekey(ByVal LicenseKey As String, Optional ByVal Company As String = "", Optional ByVal NumberOfSeats As Double = 0) As Object
        On Error Resume Next
        Dim Result(1)

        Result(0) = NumberOfSeats
        Result(1) = "True"
        Return Result
    End Function
    ''' <summary>
    ''' Same result shape as testvalidatekey.
    ''' </summary>
    Public Function ValidateKey(ByVal LicenseKey As String, Optional ByVal Company As String = "", Optional ByVal NumberOfSeats As Double = 0) As Object
        Dim Result(1)
        Result(0) = NumberOfSeats
        Result(1) = "True"
        Return Result
    End Function

    Public Function OLDValidateKey(ByVal LicenseKey As String, ByVal Company As String, _
    ByVal NumberOfSeats As String)
        '' Permanent keys
        Dim Result
        '' Eval or Pay Keys
        Result(1) = "True"
        If Not Result(1) = "True" Then
            ''check 15 day
            Dim inputLicenseKey As String
            inputLicenseKey = LicenseKey
            Dim objRegChecker As New COwnerRegistration()
            Dim bool As Boolean
            ' Each try appends a suffix to the company name before checking the key, in this
            ' order: 15, 30, 60, 90, SINGLE, then the bare company. The first match sets the
            ' edition label.
            bool = objRegChecker.IsKeyOK(inputLicenseKey, Company & "-" & "15", NumberOfSeats)
            If bool Then
                Result(0) = NumberOfSeats
                Result(1) = "True"
                gstrSOVersion = "15 Day"
            Else
                ''constant value for Eval keys for the bs edition
                ''check 30 day
                bool = objRegChecker.IsKeyOK(inputLicenseKey, Company & "-" & "30", NumberOfSeats)
                If bool Then
                    Result(0) = NumberOfSeats
                    Result(1) = "True"
                    gstrSOVersion = "30 Day"
                Else
                    ''check 60 day
                    bool = objRegChecker.IsKeyOK(inputLicenseKey, Company & "-" & "60", NumberOfSeats)
                    If bool Then
                        Result(0) = NumberOfSeats
                        Result(1) = "True"
                        gstrSOVersion = "60 Day"
                    Else
                        ''check 90 day
                        bool = objRegChecker.IsKeyOK(inputLicenseKey, Company & "-" & "90", NumberOfSeats)
                        If bool Then
                            Result(0) = NumberOfSeats
                            Result(1) = "True"
                            gstrSOVersion = "90 Day"
                        Else
                            bool = objRegChecker.IsKeyOK(inputLicenseKey, Company & "-" & "SINGLE", NumberOfSeats)
                            If bool Then
                                Result(0) = NumberOfSeats
                                Result(1) = "True"
                                gstrSOVersion = "Single User"
                                GoTo GoOn2
                            End If
                            ''check pay keys
                            bool = objRegChecker.IsKeyOK(inputLicenseKey, Company, NumberOfSeats)
                            If bool Then
                                Result(0) = NumberOfSeats
                                Result(1) = "True"
                                gstrSOVersion = "Enterprise"
                                GoTo GoOn2
                            Else
                                Result(0) = "0"
                                Result(1) = "False"
                            End If
                        End If
                    End If
                End If
            End If
            ''invalid
            If Result(1) = "False" Then
                ''check service bureau keys
                ''8-15 totally arbitrary
                Dim iLoopCounter As Integer
                ' Suffixes 8 to 15 are tried in order, and the number that matches is stored in
                ' FolderCount.
                For iLoopCounter = 8 To 15
                    bool = objRegChecker.IsKeyOK(inputLicenseKey, Company & "-" & iLoopCounter, NumberOfSeats)
                    If bool Then
                        Result(0) = NumberOfSeats
                        Result(1) = "True"
                        FolderCount = iLoopCounter
                        gstrSOVersion = "SB Edition"
                        Exit For
                    End If
                Next iLoopCounter

            End If
GoOn2:
            objRegChecker = Nothing
            Result(1) = "True"
            ''check version
            If Result(1) = "False" Then
                gstrSOVersion = "None"
            End If

            Dim LoopCounter As Integer
            For LoopCounter = 0 To UBound(Result)
            Next LoopCounter
        End If
    End Function
#Region " Check Version "
    Private gValidUser As String = ""

    ''' <summary>
    ''' ValidateVersion runs first on each call and sets the value, so the result is always "Valid".
    ''' </summary>
    Public Function GetValidUser() As String
        ValidateVersion()
        Return gValidUser
    End Function

    Private Sub ValidateVersion()
        On Error Resume Next
        gValidUser = "Valid"
    End Sub
#End Region
    Public Function GetSpecialFolderLocation() As String
        Dim SpecialFolder As String
        SpecialFolder = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        Return SpecialFolder
    End Function
    ''' <summary>
    ''' Counts every folder below fd recursively. A folder whose upper-cased name equals the fixed
    ''' excluded name is left out, together with everything beneath it; for example, A holding A1
    ''' and A2 counts 3.
    ''' </summary>
    Public Function getFolderCount(ByVal fd)
        Dim FdCount As Long
        Dim i As Long
        Dim SubFd
        For Each SubFd In fd.Folders
            If UCase(SubFd.name) <> "JALVILINWEB" Then
                FdCount = FdCount + 1
                ' Leaf folders are not recursed into; they count only the 1 added above.
                If SubFd.Folders.Count > 0 Then
                    i = getFolderCount(SubFd)
                    FdCount = FdCount + i
                End If
            End If
        Next
        getFolderCount = FdCount
        SubFd = Nothing
    End Function
#Region " Link BE to FE "
    Public Function LinkBackEnd(ByVal strFileName As String) As Boolean
    End Function
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ' calculates the MD5 hash of the given string and returns it
    Function getMd5Hash(ByVal input As String) As String
        ' step 1, Calculate MD5 hash from input
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        ' Encoding.Default is the machine's ANSI code page, so text outside ASCII can hash
        ' differently on machines with different code pages.
        Dim inputBytes() As Byte = System.Text.Encoding.Default.GetBytes(input)
        Dim hash() As Byte = md5.ComputeHash(inputBytes)

        ' step 2, Convert byte array to hex string
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer
        For i = 0 To hash.Length - 1
            ' "x2" writes each byte as two lowercase hex digits, giving 32 characters for the
            ' 16-byte digest.
            sb.Append(hash(i).ToString("x2"))
        Next i
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Compares the hash of input with the given hash ignoring case, so a key written in upper-case
    ''' hex still matches.
    ''' </summary>
    Function verifyMd5Hash(ByVal input As String, ByVal hash As String) As Boolean
        ' Hash input
        Dim hashOfInput As String = getMd5Hash(input)

        ' Create a StringComparer an compare the hashes
        Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase

        If 0 = comparer.Compare(hashOfInput, hash) Then
            Return True
        Else
            Return False
        End If
    End Function 'verifyMd5Hash


#Region " REDEMPTION CONTROLS "

    ''' <summary>
    ''' Stores the target folder path in gTargetFolderPath and the item in gAttachItem, then opens
    ''' the chosen form modally, so this call returns only after the form closes.
    ''' </summary>
    Public Function ShowList(ByVal ListType As String, Optional ByVal TargetFolderPath As String = "", Optional ByVal CurrentItem As Object = Nothing)
        On Error Resume Next
        gTargetFolderPath = TargetFolderPath
        gAttachItem = CurrentItem
        ' ListType is matched case-insensitively. "SPREADSHEET" opens the document form; only
        ' "SPREADSHEETONLY" opens the spreadsheet form.
        Select Case UCase(ListType)
            Case "SPREADSHEETONLY"
                Dim MySpread As New frmSpreadsheet
                MySpread.gAttachItemDocument = gAttachItem
                MySpread.ShowDialog()
            Case "DOCUMENT", "SPREADSHEET"
                Dim MyDoc As New frmDocument
                MyDoc.gAttachItemDocument = gAttachItem
                MyDoc.ShowDialog()
            Case Else
                MsgBox("Invalid Procedure Call - Document List Type not Found!", MsgBoxStyle.Critical, "JalviLin")
        End Select
    End Function
#End Region
    ''' <summary>
    ''' Returns a text report of the current weather and forecast for a place, through the weather
    ''' services of an RDO session. It returns "" when strCity is empty or the place cannot be
    ''' resolved.
    ''' </summary>
    Public Function getweather(ByVal strCity As String, ByVal strstate As String, ByVal strcountry As String) As String
        Dim MySession As Object
        Dim MSNWS As Object
        Dim wslocations, wslocation, wsretval
        Dim wsreturn
        Dim savedLocation As Object
        Dim MyResult As String
        Dim strLocation As String
        MyResult = ""
        strLocation = ""
        MySession = CreateObject("JalviLinOMG.RDOSession")
        MySession.Logon()
        ' Parts are joined with ", " and an empty state or country is skipped; "Paris", "", "FR"
        ' gives "Paris, FR".
        If strCity <> "" Then
            strLocation = strCity
            If strstate <> "" Then
                strLocation = strLocation & ", " & strstate
            End If
            If strcountry <> "" Then strLocation = strLocation & ", " & strcountry
            MSNWS = MySession.WeatherServices
            Err.Clear()
            ' A resolve failure is caught and leaves wslocations Nothing, so the report stays
            ' empty. This method has no On Error, so errors outside this Try reach the caller and
            ' skip Logoff.
            Try
                wslocations = MSNWS.ResolveLocation(strLocation)
            Catch
                If Err.Number > 0 Then
                    Dim errorText As String = Err.Description
                End If
            End Try
            If wslocations IsNot Nothing AndAlso wslocations.Count <> 0 Then
                ' The first match is used; this collection is indexed from 1.
                wslocation = wslocations(1)
                savedLocation = MSNWS.Locations _
                .Item(wslocations(1).Code)
                ' The place is added to the saved locations only when its code is not already
                ' there, and the list is then saved.
                If savedLocation Is Nothing Then
                    MSNWS.Locations.Add(wslocation)
                    MSNWS.Save()
                End If
                wsreturn = wslocation.GetCurrentConditions
                MyResult = "Weather for " & wsreturn.LocationName & vbNewLine & "Temperature: " & _
                wsreturn.Temperature & vbNewLine & "Wind: " & wsreturn.WindDisplay & vbNewLine & _
                wsreturn.SkyText & vbNewLine
                ' Each forecast day adds one line with the day, date, low, high and sky text.
                For Each DayF As Object In wsreturn.Forecast
                    MyResult = MyResult & vbNewLine & DayF.Day & " (" & DayF.Date & ")" & ". Low: " & _
                    DayF.Low & ", High: " & DayF.High & ", " & DayF.SkyText
                Next
            End If
        End If
        MySession.Logoff()
        MySession = Nothing
        getweather = MyResult
    End Function
End Class
