' Moves the oldest notes out of an Outlook account's Notes folder into per-year archive folders,
' keeping a configured number of the newest notes in place. Each archive method reads its settings
' from the current user's registry, logs on a Redemption RDOSession, overwrites AutoArchive.log
' under gAppPath and shows a frmWait progress form. It finds the account folder through the
' Outlook object in oOutlook and then works on the same folder through Redemption.
' AutoArchiveSingle moves notes one at a time, AutoArchive reads EntryIDs from a sorted MAPITable
' and moves them in batches per year, and AutoArchiveTest moves up to 1000 notes between folders
' the user picks. The two archive methods share objMMFolder and newsourcefd, and both end at
' SkipArchive, which releases those fields and oOutlook; when Outlook quits, its Quit event calls
' ProgramEnd, which ends the process.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class Class1
    ''' <summary>
    ''' Created along with the class instance, so Outlook is started or connected to when Class1 is
    ''' constructed. WithEvents lets oOutlook_Quit handle its Quit event; both archive methods set
    ''' this field to Nothing at the end, which also detaches that handler.
    ''' </summary>
    Private WithEvents oOutlook As New Outlook.Application
    Public ObjSession As Redemption.RDOSession
    ''' <summary>
    ''' Folder for AutoArchive.log, built from the APPDATA environment variable when the instance is
    ''' created.
    ''' </summary>
    Public gAppPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
    ''' <summary>
    ''' Archive destination as a Redemption folder, set by the archive methods from the Notes
    ''' History entry or from a Notes History subfolder of Notes. Its Parent holds the per-year
    ''' folders, and it is cleared at the end of each run.
    ''' </summary>
    Public objMMFolder As Redemption.RDOFolder2
    ''' <summary>
    ''' Registry flag read on each run; only the string "1" lets an archive go ahead.
    ''' </summary>
    Dim rAutoNotesArchive As String
    ''' <summary>
    ''' Outlook view of the archive folder, found through the IDs stored on the Notes History entry.
    ''' A run goes on to move notes only if this was resolved, and it is cleared at the end.
    ''' </summary>
    Public newsourcefd As Outlook.Folder
    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds. It is called on the UI
    ''' thread, so the progress form does not repaint while it waits.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Int32)

    ''' <summary>
    ''' The field initialisers, including the creation of oOutlook, run before this empty body.
    ''' </summary>
    Public Sub New()
        On Error Resume Next
    End Sub
    ''' <summary>
    ''' Archives the oldest notes one at a time. After a fixed wait it sorts the Notes folder oldest
    ''' first and moves items archiveQuantity down to 1, each into the folder beside the archive
    ''' that is named for its year, or into the archive itself. The first failed move ends the run,
    ''' and every exit path goes through SkipArchive.
    ''' </summary>
    Public Sub AutoArchiveSingle()

        Dim fso As New Scripting.FileSystemObject   'set var as an FSO 
        Dim oFile As Scripting.TextStream       'set var as logfile
        Dim sLogFile As String

        Dim rArchiveAmount As Long
        Dim archiveQuantity As Integer
        Dim rArchiveLimit As Long

        Dim regAccntFolder As String
        Dim RegDefStores As String

        Dim moveCount As Long

        Dim objNotesfolder
        Dim objExfolder
        Dim objExistingMoveFolder
        Dim strFolderEntryId As String

        Dim moveItems() As Object
        Dim i As Long
        Dim olMail As Redemption.RDOPostItem
        Dim QueryFolder
        Dim objOutlook
        Dim CurrentFolder
        Dim objItems As Redemption.RDOItems
        Dim ArchItems
        Dim objRDOSession As Redemption.RDOSession
        Dim objRDOFolder As Redemption.RDOFolder

        ' Created at the start but shown only when archiving is switched on; it is closed and
        ' disposed at SkipArchive either way.
        Dim oProgress As New frmWait     'create new instance of progress form


        Dim reckey As Microsoft.Win32.RegistryKey
        ' From here on each failing statement is skipped and the next one runs, so a failed lookup
        ' leaves its variable Nothing or at its earlier value, which the TypeName checks below
        ' test for.
        On Error Resume Next
        ' CreateSubKey opens the key and creates it if it is absent, so reckey refers to a key
        ' even on a first run; missing values then read as Nothing and Convert.ToString turns them
        ' into empty strings.
        reckey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")         'read register key value
        regAccntFolder = Convert.ToString(reckey.GetValue("AccountProfileFolderID"))               'get account profile ID
        RegDefStores = Convert.ToString(reckey.GetValue("SalesOutlookStoreID"))      'get store ID
        System.Windows.Forms.Application.DoEvents()
        ' Created by ProgID through CreateObject; it is logged off at SkipArchive on every path.
        objRDOSession = CreateObject("SalesOutlookOMG.RDOSession")      'CREATE rdosession object
        objRDOSession.Logon(, , , True)              'logon current rdosession 
        sLogFile = gAppPath
        sLogFile = sLogFile & "\AutoArchive.log"      'set logfile variable
        ' Overwrite is True and Unicode is False, so each run replaces the previous log with a
        ' fresh ASCII file.
        oFile = fso.CreateTextFile(sLogFile, True, False) 'create a new log file
        rArchiveAmount = 20000
        rArchiveAmount = Convert.ToDouble(reckey.GetValue("ArchiveAmount"))
        rAutoNotesArchive = Convert.ToString(reckey.GetValue("AutoNotesArchive")) 'obtain  auto archive registry value
        rArchiveLimit = 250
        ' The & "" turns a Nothing result into an empty string. Converting that, or any
        ' non-numeric text, to Long raises an error that is skipped, so 250 stays as the limit.
        rArchiveLimit = GetKeyValueEx(&H80000001, "Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "ArchiveLimit") & ""
        oFile.WriteLine(": Amount of Notes to keep on pc             : " & "" & rArchiveAmount.ToString)
        oFile.WriteLine(": Notes to Archive: " & rArchiveLimit)     'Maximum amount
        oFile.WriteLine(": Start Time: " & Now)
        ' Only the exact string "1" runs the archive; a missing value reads as an empty string and
        ' takes the Else branch.
        If rAutoNotesArchive = "1" Then     'if needs to archive continue
            System.Windows.Forms.Application.DoEvents()
            ' Waits 250000 ms, a little over four minutes, before any folder work; the progress
            ' form is shown only after this wait.
            Sleep(250000)
            oFile.WriteLine(": Actual Start Time: " & Now)

            oProgress.Label1.Text = "Archive is in Process. Please Wait...... Connecting to SalesOutlook" 'update form label
            oProgress.Refresh()     'refresh form
            oProgress.Show()
            oFile.WriteLine("Starting Process: " & Now)
        Else
            oFile.WriteLine("Auto Archive Process turned off.")
            GoTo SkipArchive    'skip to close process
        End If
        System.Windows.Forms.Application.DoEvents()
        oFile.WriteLine("1. - Outlook Object Created: " & TypeName(oOutlook))
        System.Windows.Forms.Application.DoEvents()

StartUp:
        oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking source folder"       'update form label
        oProgress.Refresh()     'refresh form
        ' Resolves the account folder from the two stored registry IDs, then steps down to its
        ' Notes subfolder, which is the source of the archive.
        objNotesfolder = oOutlook.Session.GetFolderFromID(regAccntFolder, RegDefStores)
        objNotesfolder = objNotesfolder.Folders("Notes")

        ' Lets other windows cover the progress form during the long moves.
        oProgress.TopMost = False   'bring form far back
        oFile.WriteLine("2. - Source Folder Notes Created: " & TypeName(objNotesfolder))        'log folder
        Err.Clear()     'wipe out errors
        oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking for Archive Items"       'update form label
        oProgress.Refresh()     'refresh form
        Err.Clear()     'clear error
        If Err.Number <> 0 Then
            oFile.WriteLine("Error: " & Err.Description)
        End If
        System.Windows.Forms.Application.DoEvents()            'allow form to show as progress
        ' Opens the same Notes folder through Redemption by its EntryID and StoreID, so the items
        ' can be sorted and moved with RDO calls.
        objRDOFolder = objRDOSession.GetFolderFromID(objNotesfolder.EntryID, objNotesfolder.StoreID)        'collect current folder
        oFile.WriteLine("3. - RDO Folder Notes Created: " & TypeName(objRDOFolder))
        objItems = objRDOFolder.Items       'collect items
        Err.Clear()     'clear errors
        ' Ascending sort on ReceivedTime puts the oldest note at item 1, so items 1 to archiveQuantity
        ' are the oldest notes and the newest ones stay in the folder.
        objItems.Sort("ReceivedTime", False)        'sort
        If Err.Number <> 0 Then
            oFile.WriteLine(Err.Description & " *** Sorting Notes by date failed ***  ")
        End If
        oFile.WriteLine("4. - RDO Notes Collection (items): " & TypeName(objItems))
        ' TypeName returns "Nothing" for a null reference, which is how these checks detect a
        ' failed lookup under On Error Resume Next.
        If TypeName(objItems) = "Nothing" Then
            GoTo SkipArchive
        Else
            ' The number to move is the item count minus the number to keep, capped at
            ' rArchiveLimit. Example: 20500 notes with ArchiveAmount 20000 give 500, capped to 250
            ' by the default limit; 15000 notes with ArchiveAmount 0 give 15000 - 10000 = 5000,
            ' also capped to 250.
            If rArchiveAmount > 0 Then
                oFile.WriteLine("Archive Amount is: " & rArchiveAmount)
                archiveQuantity = objItems.Count - rArchiveAmount
            Else
                oFile.WriteLine("Archive Amount is: " & 10000)
                archiveQuantity = objItems.Count - 10000
            End If
            If archiveQuantity > rArchiveLimit Then
                archiveQuantity = rArchiveLimit
            End If
            oFile.WriteLine("Archive Quantity: " & archiveQuantity)
            ' A folder holding no more notes than the number to keep gives zero or less, and the
            ' run ends with nothing moved.
            If archiveQuantity < 1 Then        'if the number of emails to archive is less than 1 then skip
                GoTo SkipArchive
            Else
                oFile.WriteLine("5. - RDO Folder for Notes: " & TypeName(objRDOFolder))
                oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking for Archive Folder"       'update form label
                oProgress.Refresh()     'refresh form
                System.Windows.Forms.Application.DoEvents()
                ' The System Folder is looked up as a sibling of the account folder, under the
                ' account folder's parent.
                objExfolder = oOutlook.Session.GetFolderFromID(regAccntFolder, RegDefStores)
                objExfolder = objExfolder.Parent.Folders("System Folder")

                ' A second attempt goes through the MAPI namespace; if that also finds nothing,
                ' the user is told and the run ends.
                If TypeName(objExfolder) = "Nothing" Then
                    objExfolder = oOutlook.GetNamespace("MAPI").GetFolderFromID(regAccntFolder, RegDefStores)
                    objExfolder = objExfolder.Parent.Folders("System Folder")
                    If TypeName(objExfolder) = "Nothing" Then               'if it cant find folder then exit
                        MessageBox.Show("Could not find the SalesOutlook System Folder!", "SalesOutlook", MessageBoxButtons.OK, MessageBoxIcon.Error)   'let user know
                        GoTo SkipArchive
                    End If
                End If

                oFile.WriteLine("6. - System folder: " & objExfolder.name)
                oProgress.Label1.Text = "Archive is in Process. Please Wait...... Connecting to Archive folder"       'update form label
                oProgress.Refresh()     'refresh form
                System.Windows.Forms.Application.DoEvents()            'allow form to show as progress
                ' Searches the System Folder for an item whose subject is Notes History; that item
                ' carries the user properties EntryID and StoreID that locate the archive folder.
                objExistingMoveFolder = objExfolder.Items.Find("[Subject] = 'Notes History'")
                oFile.WriteLine("7. - Notes history " & objExistingMoveFolder.UserProperties("EntryID").Value)

                ' Neither objMMFolder nor newsourcefd is assigned on this branch.
                If TypeName(objExistingMoveFolder) = "Nothing" Then
                    oFile.WriteLine("Did Not Find the Notes History ID in System Folder")
                Else
                    strFolderEntryId = ""
                    strFolderEntryId = objExistingMoveFolder.UserProperties("EntryID").Value
                    ' An empty stored EntryID falls back to a Notes History subfolder of the Notes
                    ' folder.
                    If strFolderEntryId <> "" Then
                        newsourcefd = oOutlook.Session.GetFolderFromID(objExistingMoveFolder.UserProperties("EntryID").Value, objExistingMoveFolder.UserProperties("StoreID").Value)
                        oFile.WriteLine("8. - Notes history (Archive) Outlook Move to Folder " & newsourcefd.Name)
                        ' If the stored IDs don't resolve in Outlook, the Notes History subfolder
                        ' of Notes is used instead. Otherwise the Outlook folder is reopened in
                        ' the RDO session so that the moves can target it.
                        If TypeName(newsourcefd) = "Nothing" Or TypeName(newsourcefd) = "Empty" Then
                            objMMFolder = objRDOFolder.Folders("Notes History")
                        Else
                            oProgress.Label1.Text = "Archive is in Process. Please Wait...... Found Archive folder"       'update form label
                            oProgress.Refresh()     'refresh form
                            objMMFolder = objRDOSession.GetFolderFromID(newsourcefd.EntryID, newsourcefd.StoreID)
                        End If
                        oFile.WriteLine("9. - Notes Archive " & TypeName(objRDOFolder))
                    Else
                        objMMFolder = objRDOFolder.Folders("Notes History")
                    End If
                End If
                System.Windows.Forms.Application.DoEvents()
                oFile.WriteLine("***. " & TypeName(newsourcefd))
                ' Moving goes ahead only when both the RDO archive folder and its Outlook view
                ' were resolved.
                If TypeName(objMMFolder) = "Nothing" Or TypeName(newsourcefd) = "Nothing" Then
                    GoTo SkipArchive
                Else
                    ArchItems = Nothing     'reset arch list
                    objExfolder = Nothing    'reset system folder
                    objExistingMoveFolder = Nothing     'reset current folder
                    ArchItems = Nothing
                    QueryFolder = Nothing

                    oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking for items to Archive"       'update form label
                    oProgress.Refresh()     'refresh form
                    If objMMFolder Is Nothing Then
                        oFile.WriteLine("10. - objMMFolder is nothing")
                    Else
                        oFile.WriteLine("Item collection")
                        oProgress.Label1.Text = "Archive is in Process. Please Wait...... Sorting"       'update form label
                        oProgress.Refresh()     'refresh form
                        System.Windows.Forms.Application.DoEvents()
                        moveCount = 1
                        Err.Clear()
                        ReDim moveItems(archiveQuantity + 1)
                        Dim archfolder As Redemption.RDOFolder2
                        Dim strYear As String
                        strYear = ""
                        ' Walks from item archiveQuantity down to 1 so that moving item i out of the
                        ' sorted collection never shifts items 1 to i-1 that are still to be
                        ' moved.
                        For i = archiveQuantity To 1 Step -1
                            System.Windows.Forms.Application.DoEvents()
                            ' Cleared for each note, so the Err.Number check after the move
                            ' reflects only this note.
                            Err.Clear()
                            ' With the collection sorted oldest first, index i is the i-th oldest
                            ' note.
                            olMail = objItems.Item(i)
                            ' The destination name is "Notes " followed by the four-digit year of
                            ' ReceivedTime; year folders sit beside the archive folder, under
                            ' objMMFolder.Parent.
                            Dim strOutFolder As String = "Notes " & Year(olMail.ReceivedTime)
                            archfolder = objMMFolder.Parent.Folders(strOutFolder)     'set folder
                            ' A failed Folders lookup is skipped under On Error Resume Next and
                            ' leaves archfolder Nothing or the previous note's folder. Notes whose
                            ' year folder is not returned go to the Notes History folder.
                            If Not archfolder Is Nothing AndAlso archfolder.Name = strOutFolder Then
                                Err.Clear()     'clear errors
                                olMail.Move(archfolder)
                                oFile.WriteLine(i & " Archive Folder     " & archfolder.Name & " " & olMail.Subject & " " & olMail.ReceivedTime & " " & olMail.Size & " " & Err.Description)
                            Else
                                Err.Clear()     'clear errors
                                olMail.Move(objMMFolder)
                                oFile.WriteLine(i & " Archive Folder     " & objMMFolder.Name & " " & olMail.Subject & " " & olMail.ReceivedTime & " " & olMail.Size & " " & Err.Description)
                            End If
                            System.Windows.Forms.Application.DoEvents()
                            ' The count shown runs down from archiveQuantity to 1, because i counts down.
                            oProgress.Label1.Text = "Archive is in Process. Moving...... " & i & " items out of " & archiveQuantity   'update form label
                            oProgress.Refresh()     'refresh form
                            ' Any error raised by this note's move or its log line stops the whole
                            ' run at SkipArchive; notes already moved stay where they went.
                            If Err.Number <> 0 Then
                                oFile.WriteLine(Err.Description & "    " & TypeName(olMail))
                                GoTo SkipArchive
                            Else
                                moveCount = moveCount + 1
                                olMail = Nothing
                            End If
                            ' If Outlook quits, the Quit handler runs ProgramEnd; this check ends
                            ' the loop when oOutlook has become Nothing.
                            If TypeName(oOutlook) = "Nothing" Then      'if outlook not working anymore, close
                                oFile.WriteLine("Outlook process ended during Archive process...")
                                GoTo SkipArchive
                            End If
                        Next i
                        oFile.WriteLine("loop finished")
                        System.Windows.Forms.Application.DoEvents()
                        oProgress.Label1.Text = "Archive is in Process. Moving...... " & archiveQuantity & " items "   'update form label
                        oProgress.Refresh()     'refresh form
                        oFile.WriteLine("Folders: " & TypeName(objRDOFolder) & "  " & TypeName(objMMFolder) & " " & Err.Description)
                        Err.Clear()
                        If Err.Number <> 0 Then
                            oFile.WriteLine(Err.Description & " *** Moving Notes failed ***  ")
                            System.Windows.Forms.Application.DoEvents()
                            oProgress.Hide()
                            System.Windows.Forms.Application.DoEvents()
Getout:
                            objOutlook = Nothing
                        End If
                    End If
                End If

            End If
        End If

' Every path in the method ends here. The log gets its end time and is closed, COM references are
' released, the RDO session is logged off, and the progress form is closed and disposed.
SkipArchive:

        oFile.WriteLine("Ending Process: " & Now)
        oFile.Close()
        oFile = Nothing
        objRDOFolder = Nothing
        QueryFolder = Nothing
        newsourcefd = Nothing
        ArchItems = Nothing
        objExistingMoveFolder = Nothing
        objExfolder = Nothing
        objNotesfolder = Nothing
        objItems = Nothing
        objMMFolder = Nothing
        objRDOSession.Logoff()
        objRDOSession = Nothing
        ' Setting the WithEvents field to Nothing detaches oOutlook_Quit, so a later Outlook quit
        ' no longer reaches ProgramEnd through this instance.
        oOutlook = Nothing
        CurrentFolder = Nothing
        oProgress.Close()
        oProgress.Dispose()

    End Sub
    ''' <summary>
    ''' Manual check of batch moving. The user picks a source folder in Outlook and a destination
    ''' through Redemption, and up to 1000 of the oldest notes by ReceivedTime are moved in one
    ''' MoveMultiple call. There is no On Error here, so a failing call raises an exception to the
    ''' caller.
    ''' </summary>
    Public Sub AutoArchiveTest()

        Dim archiveQuantity As Integer

        Dim i As Integer
        Dim objRDOSession As Redemption.RDOSession
        Dim objRDOFolder As Redemption.RDOFolder

        Dim olApp As Outlook.Application
        Dim rst As ADODB.Recordset
        Dim mt As Redemption.MAPITable
        Dim fld As Outlook.Folder
        Dim fld2 As Redemption.RDOFolder
        olApp = CreateObject("Outlook.Application")
        ' MAPITable lets a folder's contents be read with an SQL query, and the result comes back
        ' as an ADODB recordset.
        mt = CreateObject("Redemption.MAPITable")

        ' Shows Outlook's folder dialog; the chosen folder is then reopened in Redemption by its
        ' IDs so that its Items can be moved.
        fld = olApp.Session.PickFolder
        objRDOSession = CreateObject("Redemption.RDOSession")      'create object
        objRDOSession.Logon(, , , False)              'logon with outllook

        objRDOFolder = objRDOSession.GetFolderFromID(fld.EntryID, fld.StoreID)

        fld2 = objRDOSession.PickFolder()

        mt.Item = fld.Items
        ' Ascending ReceivedTime puts the oldest note in the first row, and field 1 of each row is
        ' its EntryID.
        rst = mt.ExecSQL("SELECT ReceivedTime, EntryID from Folder order by ReceivedTime")
        archiveQuantity = mt.RowCount

        ' Fixed slots 0 to 999, so at most 1000 EntryIDs are taken and UBound below is always 999;
        ' the loop stops early when the recordset reaches EOF.
        Dim myarray(999)
        For i = 0 To 999
            If Not rst.EOF Then
                myarray(i) = rst.Fields(1).Value
                rst.MoveNext()
            Else : Exit For
            End If
        Next

        MsgBox(UBound(myarray))

        ' MoveMultiple takes the array of EntryIDs and moves those items from the source folder to
        ' fld2 in one call.
        objRDOFolder.Items.MoveMultiple(myarray, fld2)
        ReDim myarray(0)
        objRDOSession.Logoff()

    End Sub
    ''' <summary>
    ''' Batch archive. After a fixed wait it reads the Notes folder as a MAPITable sorted oldest
    ''' first and collects EntryIDs row by row. Each run of same-year rows is moved with one
    ''' MoveMultiple call into that year's folder beside the archive, or into the archive itself.
    ''' Settings, folder lookups and cleanup follow the same steps as AutoArchiveSingle.
    ''' </summary>
    Public Sub AutoArchive()

StartUp:

        Dim fso As New Scripting.FileSystemObject   'set var as an FSO 
        Dim oFile As Scripting.TextStream       'set var as logfile
        Dim sLogFile As String

        Dim rArchiveAmount As Long
        Dim archiveQuantity As Integer
        Dim rArchiveLimit As Long

        Dim regAccntFolder As String
        Dim RegDefStores As String

        Dim moveCount As Long

        Dim objNotesfolder As Outlook.Folder
        Dim objExfolder
        Dim objExistingMoveFolder
        Dim strFolderEntryId As String

        Dim moveItems() As Object
        Dim i As Long
        Dim QueryFolder
        Dim objOutlook
        Dim CurrentFolder
        Dim objItems As Redemption.RDOItems
        Dim ArchItems
        Dim objRDOSession As Redemption.RDOSession
        Dim objRDOFolder As Redemption.RDOFolder

        Dim oProgress As New frmWait     'create new instance of progress form

        Dim reckey As Microsoft.Win32.RegistryKey
        On Error Resume Next
        reckey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")         'read register key value
        regAccntFolder = Convert.ToString(reckey.GetValue("AccountProfileFolderID"))               'get account profile ID
        RegDefStores = Convert.ToString(reckey.GetValue("SalesOutlookStoreID"))      'get store ID
        System.Windows.Forms.Application.DoEvents()
        Dim SorR As String
        SorR = ""
        objRDOSession = CreateObject("SalesOutlookOMG.RDOSession")      'CREATE rdosession object
        objRDOSession.Logon(, , , True)              'logon current rdosession 
        ' Waits 500000 ms, a little over eight minutes, right after logon and before the log file
        ' is opened, so no log line is written during the wait.
        Sleep(500000)
        sLogFile = gAppPath
        sLogFile = sLogFile & "\AutoArchive.log"      'set logfile variable
        oFile = fso.CreateTextFile(sLogFile, True, False) 'create a new log file
        oFile.WriteLine("Rdo Session " & TypeName(objRDOSession))       'Log rdo session
        ' Same defaults as AutoArchiveSingle: 20000 notes are kept unless the registry gives a
        ' value, 0 selects 10000, and the limit is 250 unless ArchiveLimit converts to a number.
        rArchiveAmount = 20000
        rArchiveAmount = Convert.ToDouble(reckey.GetValue("ArchiveAmount"))
        rAutoNotesArchive = Convert.ToString(reckey.GetValue("AutoNotesArchive")) 'obtain  auto archive registry value
        rArchiveLimit = 250
        rArchiveLimit = GetKeyValueEx(&H80000001, "Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "ArchiveLimit") & ""
        oFile.WriteLine(": Amount of Notes to keep on pc             : " & "" & rArchiveAmount.ToString)
        oFile.WriteLine(": Notes to Archive: " & rArchiveLimit)     'Maximum amount
        oFile.WriteLine(": Start Time: " & Now)
        If rAutoNotesArchive = "1" Then     'if needs to archive continue
            System.Windows.Forms.Application.DoEvents()
            oFile.WriteLine(": Actual Start Time: " & Now)
            oProgress.Label1.Text = "Archive is in Process. Please Wait...... Connecting to SalesOutlook" 'update form label
            oProgress.Refresh()     'refresh form
            oProgress.Show()
            oFile.WriteLine("Starting Process: " & Now)
        Else
            oFile.WriteLine("Auto Archive Process turned off.")
            GoTo SkipArchive    'skip to close process
        End If
        System.Windows.Forms.Application.DoEvents()
        oFile.WriteLine("1. - Outlook Object Created: " & TypeName(oOutlook))
        System.Windows.Forms.Application.DoEvents()

        oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking source folder"       'update form label
        oProgress.Refresh()     'refresh form
        ' Held as an Outlook.Folder here because its Items feed the MAPITable below.
        objNotesfolder = oOutlook.Session.GetFolderFromID(regAccntFolder, RegDefStores)
        objNotesfolder = objNotesfolder.Folders("Notes")

        oProgress.TopMost = False   'bring form far back
        oFile.WriteLine("2. - Source Folder Notes Created: " & TypeName(objNotesfolder))        'log folder
        Err.Clear()     'wipe out errors
        oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking for Archive Items"       'update form label
        oProgress.Refresh()     'refresh form
        Err.Clear()     'clear error
        If Err.Number <> 0 Then
            oFile.WriteLine("Error: " & Err.Description)
        End If
        System.Windows.Forms.Application.DoEvents()            'allow form to show as progress
        objRDOFolder = objRDOSession.GetFolderFromID(objNotesfolder.EntryID, objNotesfolder.StoreID)        'collect current folder
        oFile.WriteLine("3. - RDO Folder Notes Created: " & TypeName(objRDOFolder))
        objItems = objRDOFolder.Items       'collect items

        Dim rst As ADODB.Recordset
        Dim mt As Redemption.MAPITable
        Dim myarray1(0) As Object

        ' Reads the Notes items in one SQL query; rows come back oldest first, with ReceivedTime,
        ' EntryID and Subject as fields 0, 1 and 2.
        mt = CreateObject("SalesOutlookOMG.MAPITable")
        mt.Item = objNotesfolder.Items
        rst = mt.ExecSQL("SELECT ReceivedTime, EntryID, Subject from Folder order by ReceivedTime")
        oFile.WriteLine("4a. - Recordset: " & TypeName(rst))
        oFile.WriteLine("4b. - Recordset total: " & rst.RecordCount)
        oFile.WriteLine("4c. - Table total: " & mt.RowCount)

        ' Sized to the recordset here, then redimensioned to archiveQuantity slots before
        ' collection begins.
        ReDim moveItems(rst.RecordCount)
        Err.Clear()     'clear errors
        If Err.Number <> 0 Then
            oFile.WriteLine(Err.Description & " *** Sorting Notes by date failed ***  ")
        End If
        oFile.WriteLine("4. - RDO Notes Collection (items): " & TypeName(objItems))
        If TypeName(objItems) = "Nothing" Then
            GoTo SkipArchive
        Else
            If rArchiveAmount > 0 Then
                oFile.WriteLine("Archive Amount is: " & rArchiveAmount)
                ' archiveQuantity uses the RDO item count while the rows come from the MAPITable;
                ' both read the same Notes folder.
                archiveQuantity = objItems.Count - rArchiveAmount
            Else
                oFile.WriteLine("Archive Amount is: " & 10000)
                archiveQuantity = objItems.Count - 10000
            End If
            If archiveQuantity > rArchiveLimit Then
                archiveQuantity = rArchiveLimit
            End If
            oFile.WriteLine("Archive Quantity: " & archiveQuantity)
            If archiveQuantity < 1 Then        'if the number of emails to archive is less than 1 then skip
                GoTo SkipArchive
            Else
                oFile.WriteLine("5. - RDO Folder for Notes: " & TypeName(objRDOFolder))
                oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking for Archive Folder"       'update form label
                oProgress.Refresh()     'refresh form
                System.Windows.Forms.Application.DoEvents()
                objExfolder = oOutlook.Session.GetFolderFromID(regAccntFolder, RegDefStores)
                objExfolder = objExfolder.Parent.Folders("System Folder")

                If TypeName(objExfolder) = "Nothing" Then
                    objExfolder = oOutlook.GetNamespace("MAPI").GetFolderFromID(regAccntFolder, RegDefStores)
                    objExfolder = objExfolder.Parent.Folders("System Folder")
                    If TypeName(objExfolder) = "Nothing" Then               'if it cant find folder then exit
                        MessageBox.Show("Could not find the SalesOutlook System Folder!", "SalesOutlook", MessageBoxButtons.OK, MessageBoxIcon.Error)   'let user know
                        GoTo SkipArchive
                    End If
                End If

                oFile.WriteLine("6. - System folder: " & objExfolder.name)
                oProgress.Label1.Text = "Archive is in Process. Please Wait...... Connecting to Archive folder"       'update form label
                oProgress.Refresh()     'refresh form
                System.Windows.Forms.Application.DoEvents()            'allow form to show as progress
                ' The Notes History entry holds the archive folder's EntryID and StoreID as user
                ' properties.
                objExistingMoveFolder = objExfolder.Items.Find("[Subject] = 'Notes History'")
                oFile.WriteLine("7. - Notes history " & objExistingMoveFolder.UserProperties("EntryID").Value)

                If TypeName(objExistingMoveFolder) = "Nothing" Then
                    oFile.WriteLine("Did Not Find the Notes History ID in System Folder")
                Else
                    strFolderEntryId = ""
                    strFolderEntryId = objExistingMoveFolder.UserProperties("EntryID").Value
                    If strFolderEntryId <> "" Then
                        newsourcefd = oOutlook.Session.GetFolderFromID(objExistingMoveFolder.UserProperties("EntryID").Value, objExistingMoveFolder.UserProperties("StoreID").Value)
                        oFile.WriteLine("8. - Notes history (Archive) Outlook Move to Folder " & newsourcefd.Name)
                        If TypeName(newsourcefd) = "Nothing" Or TypeName(newsourcefd) = "Empty" Then
                            objMMFolder = objRDOFolder.Folders("Notes History")
                        Else
                            oProgress.Label1.Text = "Archive is in Process. Please Wait...... Found Archive folder"       'update form label
                            oProgress.Refresh()     'refresh form
                            objMMFolder = objRDOSession.GetFolderFromID(newsourcefd.EntryID, newsourcefd.StoreID)
                        End If
                        oFile.WriteLine("9. - Notes Archive " & TypeName(objRDOFolder))
                    Else
                        objMMFolder = objRDOFolder.Folders("Notes History")
                    End If
                End If
                System.Windows.Forms.Application.DoEvents()
                oFile.WriteLine("***. " & TypeName(newsourcefd))
                If TypeName(objMMFolder) = "Nothing" Or TypeName(newsourcefd) = "Nothing" Then
                    GoTo SkipArchive
                Else
                    ArchItems = Nothing     'reset arch list
                    objExfolder = Nothing    'reset system folder
                    objExistingMoveFolder = Nothing     'reset current folder
                    ArchItems = Nothing
                    QueryFolder = Nothing
                    oProgress.Label1.Text = "Archive is in Process. Please Wait...... Checking for items to Archive"       'update form label
                    oProgress.Refresh()     'refresh form
                    If objMMFolder Is Nothing Then
                        oFile.WriteLine("10. - objMMFolder is nothing")
                    Else
                        oFile.WriteLine("Item collection")
                        oProgress.Label1.Text = "Archive is in Process. Please Wait...... Sorting"       'update form label
                        oProgress.Refresh()     'refresh form
                        System.Windows.Forms.Application.DoEvents()
                        moveCount = 1
                        Err.Clear()
                        ' Gives archiveQuantity slots, 0 to archiveQuantity-1, for EntryIDs. The loop below only
                        ' runs to archiveQuantity-1. Example: archiveQuantity 250 gives slots 0 to 249 and loop
                        ' steps 1 to 249.
                        ReDim moveItems(archiveQuantity - 1)
                        Dim strOutFolder As String
                        strOutFolder = ""

                        ' Rewinds to the oldest row, so that row i of the loop is the i-th oldest
                        ' note.
                        rst.MoveFirst()
                        ' Starts as Nothing; each row sets it to that row's year folder.
                        Dim archfolder As Redemption.RDOFolder = Nothing
                        oFile.WriteLine("Should be archiving " & archiveQuantity - 1)
                        For i = 1 To archiveQuantity - 1
                            System.Windows.Forms.Application.DoEvents()
                            Dim strYear As String
                            ' Year folder name for this row: "Notes " followed by the year of
                            ' ReceivedTime in field 0.
                            strYear = "Notes " & Year(rst.Fields(0).Value)
                            ' On the first pass nothing has been collected under an earlier year
                            ' yet, so no batch is moved. At a change of year the batch collected so
                            ' far goes to the earlier year's folder, still held in archfolder, before
                            ' this row is taken; this row then starts the next batch at index 0.
                            If strOutFolder = "" Then
                            ElseIf strOutFolder <> strYear Then

                                ' UBound gives the highest slot index of the batch array, not the
                                ' number of slots filled.
                                oFile.WriteLine(i & " Year Archive Folder     " & archfolder.Name & " Archiving records " & UBound(moveItems) & " " & Err.Description)

                                oProgress.Label1.Text = "Archive is in Process. Moving...... " & i + 1 & " items out of " & archiveQuantity    'update form label
                                oProgress.Refresh()     'refresh form
                                objRDOFolder.Items.MoveMultiple(moveItems, archfolder)
                                ReDim moveItems(0)
                                ' The new array holds exactly the rows left: rows i to
                                ' archiveQuantity-1 are archiveQuantity-i rows, in slots 0 to
                                ' archiveQuantity-i-1. Example: archiveQuantity 250 and a year
                                ' change at i = 100 give slots 0 to 149 for rows 100 to 249.
                                ReDim moveItems(archiveQuantity - i - 1)
                                ' With moveCount equal to i, the index i - moveCount below puts
                                ' this row at slot 0 and later rows after it.
                                moveCount = i

                            End If
                            ' Looks up the year folder beside the archive folder; if the name
                            ' returned doesn't match, the batch goes to the archive folder itself.
                            archfolder = objMMFolder.Parent.Folders(strYear)
                            If archfolder.Name <> strYear Then
                                archfolder = objMMFolder
                            End If
                            ' moveCount starts at 1, so the first batch fills from slot 0: row 1
                            ' at slot 0, row 2 at slot 1, and so on until a year change.
                            moveItems(i - moveCount) = rst.Fields(1).Value
                            oFile.WriteLine(i & " " & rst.Fields(2).Value & " " & rst.Fields(1).Value & "" & rst.Fields(0).Value)
                            strOutFolder = strYear

                            ' Errors from this row's lookups or logging are written to the log and
                            ' cleared, and collection goes on with the next row.
                            If Err.Number <> 0 Then
                                oFile.WriteLine(Err.Description & " *** oMess is not working ***  ")
                                Err.Clear()
                            End If
                            System.Windows.Forms.Application.DoEvents()
                            oProgress.Label1.Text = "Archive is in Process. Gathering...... " & i & " items out of " & archiveQuantity   'update form label
                            oProgress.Refresh()     'refresh form
                            If Err.Number <> 0 Then
                                oFile.WriteLine(Err.Description & "    " & i)
                            End If
                            ' On the last row, the batch still held is moved into the folder of
                            ' the final year.
                            If i = archiveQuantity - 1 And UBound(moveItems) >= 0 Then
                                oFile.WriteLine(i & " Archive Folder     " & archfolder.Name & " Archiving records " & UBound(moveItems) & " " & Err.Description)

                                oProgress.Label1.Text = "Archive is in Process. Moving...... " & i + 1 & " items out of " & archiveQuantity    'update form label
                                oProgress.Refresh()     'refresh form

                                ' It's The last item
                                objRDOFolder.Items.MoveMultiple(moveItems, archfolder)
                            End If
                            ' Keeps the recordset row in step with i.
                            rst.MoveNext()

                        Next i
x:

                        oFile.WriteLine(" Archive Folder     " & archfolder.Name & "Folder " & objRDOFolder.Name & " Archiving records " & UBound(moveItems) & " " & Err.Description)
                        Err.Clear()
                        oFile.WriteLine(" Archive Folder     " & archfolder.Name & " Archiving records " & UBound(moveItems) & " " & Err.Description)
                        oFile.WriteLine("loop finished")
                        System.Windows.Forms.Application.DoEvents()
                        oProgress.Label1.Text = "Archive is in Process. Moving...... " & archiveQuantity & " items "   'update form label
                        oProgress.Refresh()     'refresh form
                        Err.Clear()
                        If Err.Number <> 0 Then
                            oFile.WriteLine(Err.Description & " *** Moving Notes failed ***  ")
                            System.Windows.Forms.Application.DoEvents()
                            oProgress.Hide()
                            System.Windows.Forms.Application.DoEvents()
Getout:
                            objOutlook = Nothing
                        End If
                    End If
                End If

            End If
        End If

' Same cleanup as AutoArchiveSingle, reached from every exit of this method.
SkipArchive:

        oFile.WriteLine("Ending Process: " & Now)
        oFile.Close()
        oFile = Nothing
        objRDOFolder = Nothing
        QueryFolder = Nothing
        newsourcefd = Nothing
        ArchItems = Nothing     'reset arch list
        objExistingMoveFolder = Nothing     'reset current folder
        objExfolder = Nothing
        objNotesfolder = Nothing
        objItems = Nothing
        objMMFolder = Nothing
        objRDOSession.Logoff()
        objRDOSession = Nothing
        oOutlook = Nothing
        CurrentFolder = Nothing
        oProgress.Close()
        oProgress.Dispose()

    End Sub
    ''' <summary>
    ''' Quits the Outlook instance held by UpgradeSupport, then ends the process with End, which
    ''' stops the application at once. Errors from Quit are skipped, so End is always reached.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> Public Sub ProgramEnd()
        On Error Resume Next
        Dim sidLookup = Nothing
        Dim objTraversal = Nothing
        Dim objRootNode = Nothing
        Dim objETNFolder = Nothing
        Dim objOltfolder = Nothing
        Dim objFolder = Nothing
        Dim objDefault = Nothing
        Dim objArchNenum = Nothing
        Dim objCurrentFolder = Nothing
        Dim objNamespace = Nothing
        Dim objStore = Nothing
        Dim objItem = Nothing

        UpgradeSupport.OutlookApplication_definst.Quit()
        End

    End Sub
    ''' <summary>
    ''' Runs when the Outlook object in oOutlook raises Quit, and only while that field still refers
    ''' to it.
    ''' </summary>
    Private Sub oOutlook_Quit() Handles oOutlook.Quit
        ProgramEnd()
    End Sub
End Class
