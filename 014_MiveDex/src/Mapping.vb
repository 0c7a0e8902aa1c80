' Builds an Access reporting database from Outlook folders and registers it as a user ODBC data
' source. map drives the whole run. It reads folder and store IDs from the add-in's registry key
' and saves the database attached to a document item as an .mdb file. It then deletes stale
' Outlook links with DAO and calls LinkExchangeRecurse to link every subfolder as a table. Finally
' it rebuilds schema.ini through UpdateSchemaINI and writes the DSN keys. The module fields are
' shared state: MyMessage carries progress text for map and both recursive linkers, and
' linkExchange fills the ADO and ADOX fields and sets them to Nothing when it finishes.
Imports ADODB
Imports ADOX

Imports Microsoft
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic

Imports System
Imports System.Convert
Imports System.CodeDom
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Xml.Serialization


Partial Module Mapping
    Dim ado_tbl As ADOX.Table
    Dim db As Access.Dao.Database
    Dim tblLink As ADOX.Table
    Dim prop As ADOX.Property
    Dim col As ADOX.Column
    Dim ado_cnn As ADODB.Connection
    Dim ado_rst As ADODB.Recordset
    Dim cat As ADOX.Catalog
    ''' <summary>
    ''' Wait form shared by map, LinkExchangeRecurse and LinkExchangeRecurseOLD. Its Label1 is
    ''' rewritten and refreshed before each step so progress shows while the UI thread is busy.
    ''' </summary>
    Dim MyMessage As frmWait


    Sub map(ByVal cache As Boolean)
        ' With Resume Next, any failing statement is skipped and the run carries on. So a Kill on
        ' a file that does not exist, or a Delete of a missing tabledef, does not stop the run.
        On Error Resume Next
        '-------------------------------
        'Map 
        '-------------------------------
        Dim myKey As Microsoft.Win32.RegistryKey
        Dim accountFolderEntryID As String
        Dim jalvilinStoreID As String
        Dim enableDesktopSearch As String
        Dim systemFolderEntryID As String
        Dim schemaIniFile As String
        Dim myFolder As Outlook.MAPIFolder
        Dim pfProfileName As String
        Dim Temp As String

        ' CreateSubKey opens the key if it already exists. It returns the saved account folder and
        ' store IDs, which locate the folder whose parent is searched and linked below.
        myKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        accountFolderEntryID = Convert.ToString(myKey.GetValue("AccountProfileFolderID"))
        jalvilinStoreID = Convert.ToString(myKey.GetValue("JalviLinStoreID"))
        enableDesktopSearch = Convert.ToString(myKey.GetValue("EnableDesktopSearch"))
        systemFolderEntryID = Convert.ToString(myKey.GetValue("SystemFolderID"))
        schemaIniFile = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\schema.ini"
        myFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(accountFolderEntryID, jalvilinStoreID)

        ' pfProfileName first holds the Access folder path used by the Kill below. It is
        ' reassigned to the Outlook profile name before linking.
        pfProfileName = Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access"

        MyMessage.Label1.Text = "Starting..."
        MyMessage.Label1.Refresh()
        MyMessage.Show()


        Dim dbFile As String
        dbFile = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\JalviLinReports.mdb"
        MyMessage.Label1.Text = "Removing old files."
        MyMessage.Label1.Refresh()
        Kill(dbFile)
        Kill(pfProfileName & "\schema.ini")

        Dim doc As Outlook.DocumentItem
        Dim parentMapiFolder As Outlook.MAPIFolder
        Dim Attachments As Outlook.Attachments
        Dim Attachment As Outlook.Attachment
        parentMapiFolder = myFolder.Parent
        ' Find returns the first item in the parent folder whose subject matches exactly. The
        ' database travels as that item's attachment.
        doc = parentMapiFolder.Items.Find("[Subject] = 'JalviLinReports.so'")
        Attachments = doc.Attachments
        If Attachments.Count = 0 Then
            MsgBox("Database was not found. Make sure JalviLinReports.so is in the JalviLin folder.", MsgBoxStyle.Critical, "JalviLin")
            MyMessage.Hide()
            Exit Sub
        End If
        MyMessage.Label1.Text = "Copying JalviLinReports.so"
        MyMessage.Label1.Refresh()
        ' Outlook collections are 1-based, so Item(1) is the first attachment. Only that one is
        ' saved, and it is written over the dbFile path emptied above.
        Attachment = Attachments.Item(1)
        Attachment.SaveAsFile(dbFile)
        ' olDiscard closes the item without saving any change to it.
        doc.Close(Outlook.OlInspectorClose.olDiscard)
        Attachments = Nothing
        FSO_UnblockFile(dbFile)

        MyMessage.Label1.Text = "Opening database..."
        MyMessage.Label1.Refresh()
        Dim daoEngine As New Access.Dao.DBEngine
        Dim dbws As Access.Dao.Workspace
        daoEngine.OpenDatabase(Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\JalviLinReports.mdb")
        dbws = daoEngine.Workspaces(0)
        ' OpenDatabase opens in the default workspace, so Workspaces(0).Databases(0) reaches the
        ' database just opened even though the return value is not kept.
        db = daoEngine.Workspaces(0).Databases(0)

        ' --------------------------------
        ' delete all previous links
        ' --------------------------------
        MyMessage.Label1.Text = "Checking for existing links."
        MyMessage.Label1.Refresh()
        Dim tdf As Access.Dao.TableDef
        Dim ctdf As TableDefs

        ctdf = db.TableDefs
        ' Walks from the last index down. Deleting a tabledef shifts the later ones down by one,
        ' so a forward loop would skip entries.
        For i As Integer = ctdf.Count - 1 To 0 Step -1
            tdf = ctdf(i)
            ' Only connect strings starting with "Outlook" match, such as "Outlook
            ' 9.0;MAPILEVEL=...". Links written with "Exchange 4.0;" are kept here, but
            ' LinkExchangeRecurse deletes any tabledef of the same name before appending its own.
            If Mid(tdf.Connect, 1, 7) = "Outlook" Then
                ctdf.Delete(tdf.Name)
                MyMessage.Label1.Text = "Removing .. " & tdf.Name
                MyMessage.Label1.Refresh()
            End If
        Next


        pfProfileName = Globals.JalviLin_AddIn.Application.Session.CurrentProfileName
        MyMessage.Label1.Text = "Adding Links..."
        MyMessage.Label1.Refresh()
        ' File.Copy without overwrite fails when the target exists, so schema.bak is removed
        ' first. The copy below then saves the schema.ini state that exists after linking.
        Kill(Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.bak")
        LinkExchangeRecurse(myFolder.Parent, pfProfileName, db)
        File.Copy(Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.ini", Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.bak")


        'Update Schema
        MyMessage.Label1.Text = "Updating Schema..."
        MyMessage.Label1.Refresh()
        Temp = System.Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.SalesOutlook"
        ' Clears any earlier schema.SalesOutlook before UpdateSchemaINI runs; that file is then copied
        ' over schema.ini.
        Kill(Temp)
        ' UpdateSchemaINI is expected to write schema.SalesOutlook, which the next steps put in
        ' place of schema.ini.
        UpdateSchemaINI(myFolder.Parent, pfProfileName)

        ' Kill the old schema.ini file -->

        Dim lPath As String
        lPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.ini"
        ' schema.ini is removed so the File.Copy below can create it from schema.SalesOutlook.
        Kill(lPath)

        ' Replace the schema.ini file with the new modified one -->
        File.Copy(Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.SalesOutlook", Environment.GetEnvironmentVariable("APPDATA") & "\Microsoft\Access\schema.ini")

        ' The database is closed before the optional cache step and the registry writes, so later
        ' readers find the file free of this DAO session.
        db.Close()
        MyMessage.Hide()

        ' The cache is refreshed only when the caller passes True. It runs after the links and
        ' schema are finished.
        If cache = True Then
            CacheUpdate()
        End If

        'ODBC Connector
        myKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\ODBC\\ODBC.INI\\ODBC Data Sources")
        ' Lists the DSN name under the current user's ODBC data sources. The DSN's own settings go
        ' into the JalviLinReports key written below.
        myKey.SetValue("JalviLinReports", "Microsoft Access Driver (*.mdb, *.accdb)")

        Dim mVersion As String
        Dim oPath As String
        Dim mBitness As String
        ' Takes the first two characters of the Outlook version. For example, "16.0.5000" gives
        ' "16", which opens the "...\Office\16.0\Outlook" key and later forms "Office16" in the
        ' driver path.
        mVersion = Mid(Globals.JalviLin_AddIn.Application.Version, 1, 2)
        myKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\Office\\" & mVersion & ".0\\Outlook")

        oPath = ""
        mBitness = CStr(myKey.GetValue("Bitness"))

        ' "x64" Outlook uses the 64-bit Program Files folder. Otherwise ProgramFiles(x86) is
        ' tried. On 32-bit Windows that variable is absent, GetEnvironmentVariable returns
        ' Nothing, Nothing compares equal to "", and plain ProgramFiles is used.
        If mBitness = "x64" Then
            oPath = Environment.GetEnvironmentVariable("ProgramW6432")
        Else
            oPath = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
            If oPath = "" Then
                oPath = Environment.GetEnvironmentVariable("ProgramFiles")
            End If
        End If

        MyMessage.Hide()
        MyMessage.Refresh()

        myKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\ODBC\\ODBC.INI\\JalviLinReports")
        ' DBQ points the DSN at the same .mdb that map saved and linked.
        myKey.SetValue("DBQ", Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\JalviLinReports.mdb")
        myKey.SetValue("Defaultdir", Environment.GetEnvironmentVariable("APPDATA"))
        ' With oPath "C:\Program Files" and mVersion "16", this gives "C:\Program
        ' Files\\Office16\\ACEODBC.DLL". VB strings keep both backslashes as written.
        myKey.SetValue("Driver", oPath & "\\Office" & mVersion & "\\ACEODBC.DLL")
        myKey.SetValue("Driverid", 19)
        myKey.SetValue("Fil", "MS Access;")
        myKey.SetValue("PWD", "")
        myKey.SetValue("SafeTransactions", 0)
        myKey.SetValue("UID", "")

        myKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\ODBC\\ODBC.INI\\JalviLinReports\\Engines\\Jet")
        myKey.SetValue("ImplicitCommitSync", "")
        myKey.SetValue("MaxBufferSize", 800)
        myKey.SetValue("PageTimeout", 5)
        myKey.SetValue("Threads", 3)
        myKey.SetValue("UserCommitSync", "Yes")

        MsgBox("Mapping Complete, Please restart Outlook.", MsgBoxStyle.Information, "JalviLin")
        MyMessage.Close()
        MyMessage.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the linked database through ADOX and ADODB. It tries to open each table whose Type is
    ''' "LINK" read-only, up to ten times, and reports any table that still fails. mFolder and pdb
    ''' are not read.
    ''' </summary>
    Sub linkExchange(ByVal mFolder As Object, ByVal pdb As Access.Dao.Database)
        ' create and set up the catalog object-->

        cat = New ADOX.Catalog
        cat.ActiveConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\JalviLinReports.mdb"
        ' create a connection that will hold our password enabled ODBC linked tables-->

        ado_cnn = New ADODB.Connection
        ado_cnn.Provider = "Microsoft.Jet.OLEDB.4.0"
        ' The connection and recordset are module fields. They are reused across every table in
        ' the loop and set to Nothing at the end.
        ado_cnn.Open(Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\JalviLinReports.mdb", "", "", -1)


        ' create a recordset that will try to open each ODBC linked table--

        ado_rst = New ADODB.Recordset

        Dim o As Object
        Dim myTbl As ADODB.Recordset
        Dim rc As Integer

        ' cycle thru the collection of tables in the database, check for links to be repaired--

        For Each tblLink In cat.Tables

            If tblLink.Type = "LINK" Then

                ' OK, let's analyze this link--------------------

                rc = 0

                ' attempt to open the ODBC linked table
                ' couple of notes on this.  We open the linked table by the [ ] alternate string
                ' to allow for spaces or naming difficulties in the table name.  Also, we try to open
                ' the recordset a set number of times.  This may be caused by a heavy load on the
                ' ODBC server.

                Do
                    Err.Clear()
                    Try
                        ' Opening by the bracketed name lets names with spaces work. A successful
                        ' open leaves the Do loop at once.
                        ado_rst.Open("[" & tblLink.Name & "]", ado_cnn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly, &H66)
                        Exit Do
                    Catch
                        Err.Clear()
                        rc = rc + 1
                        ' rc counts failed opens. The table is reported after the tenth
                        ' failure and the loop ends.
                        If rc < 10 Then
                            Continue Do
                        End If

                        ' *************************************************************
                        ' we could not open the linked table, report it and continue
                        ' *************************************************************

                        MsgBox("Could not open " & tblLink.Name & " Possible duplicate folder names")
                        Exit Do
                    End Try
                Loop
            End If

            ' The single recordset is closed after each table so that the next Open on it starts
            ' from a closed state.
            If ado_rst.State <> ObjectStateEnum.adStateClosed Then ado_rst.Close()
        Next

        If ado_rst.State <> ObjectStateEnum.adStateClosed Then ado_rst.Close()

        ado_cnn.Close()
        o = Nothing
        ado_tbl = Nothing
        cat = Nothing
        tblLink = Nothing
        prop = Nothing
        col = Nothing
        myTbl = Nothing
        ado_cnn = Nothing
        ado_rst = Nothing

    End Sub


    'OLD METHOD DO NOT USE.
    Sub LinkExchangeRecurseOLD(ByVal mFolder As Object, ByVal myProfile As String, ByRef db As Microsoft.Office.Interop.Access.Dao.Database)
        ' Earlier variant of LinkExchangeRecurse. It gives only "Account Contacts" the
        ' address-book settings and always writes an "Outlook 9.0" connect string.
        On Error Resume Next
        Dim myTableDef As TableDef
        Dim myFolder As Outlook.MAPIFolder
        Dim parentFolder As String
        Dim myTempDir As String
        Dim myParent As String
        myTempDir = System.Environment.GetEnvironmentVariable("TEMP")


        StrExt(mFolder.fullfolderpath, "\")
        For Each myFolder In mFolder.Folders
            If myFolder.Name = "Account Contacts" Then
                Dim Session As Redemption.RDOSession
                Session = CreateObject("JalviLinOMG.RDOSession")
                Session.Logon()
                Dim RFolder As Redemption.RDOFolder2
                RFolder = Session.GetFolderFromID(myFolder.EntryID, myFolder.StoreID)
                RFolder.AddressBookName = "Account Contacts"
                RFolder.ShowAsOutlookAB = True
                RFolder = Nothing
                Session.Logoff()
                Session = Nothing
            End If

            MyMessage.Label1.Text = "Linking .. " & myFolder.Name
            MyMessage.Label1.Refresh()

            parentFolder = mFolder.fullFolderPath

            myParent = GetFolderParent(myFolder).ToString & "\"
            If InStr(mFolder.fullfolderpath, "Public") > 0 Then
                ' Drops the first character of the parent path when the folder path contains
                ' "Public". For example, "ABC\" becomes "BC\".
                myParent = Microsoft.VisualBasic.Mid(myParent, 2, Microsoft.VisualBasic.Len(myParent) - 1)
            Else
            End If

            myTableDef = db.CreateTableDef(myFolder.Name)

            myTableDef.Connect = "Outlook 9.0;" & "MAPILEVEL=" & myParent & _
                ";PROFILE=" & myProfile & _
                ";TABLETYPE=0" & _
                ";TABLENAME=" & myFolder.Name & _
                ";COLSETVERSION=12.0" & _
                ";DATABASE=" & myTempDir
            myTableDef.SourceTableName = myFolder.Name
            myTableDef.Name = myFolder.Name
            ' Removes any tabledef with this name before appending. The first time a name is
            ' linked, the Delete fails and Resume Next skips it.
            db.TableDefs.Delete(myTableDef.Name.ToString)
            db.TableDefs.Append(myTableDef)

            If myFolder.Folders.Count > 0 Then
                LinkExchangeRecurseOLD(myFolder, myProfile, db)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Links each subfolder of mFolder, depth first, as a DAO tabledef named after the folder.
    ''' Because the table name is only the folder name, a later folder with the same name replaces
    ''' an earlier link.
    ''' </summary>
    Sub LinkExchangeRecurse(ByVal mFolder As Object, ByVal myProfile As String, ByRef db As Microsoft.Office.Interop.Access.Dao.Database)
        On Error Resume Next
        Dim myTableDef As TableDef
        Dim myFolder As Outlook.MAPIFolder
        Dim parentFolder As String
        Dim myTempDir As String
        Dim myParent As String
        myTempDir = System.Environment.GetEnvironmentVariable("TEMP")


        StrExt(mFolder.fullfolderpath, "\")
        For Each myFolder In mFolder.Folders
            ' For these two folder names, an RDO session created by ProgID marks the folder to
            ' show as an Outlook address book under the same name. The session logs off right
            ' after.
            If myFolder.Name = "Account Contacts" Or myFolder.Name = "Leads" Then
                Dim Session As Object
                Dim RFolder As Object
                Session = CreateObject("JalviLinOMG.RDOSession")
                Session.Logon()
                RFolder = Session.GetFolderFromID(myFolder.EntryID, myFolder.StoreID)
                If myFolder.Name = "Account Contacts" Then
                    RFolder.AddressBookName = "Account Contacts"
                End If
                If myFolder.Name = "Leads" Then
                    RFolder.AddressBookName = "Leads"
                End If

                RFolder.ShowAsOutlookAB = True
                RFolder = Nothing
                Session.Logoff()
                Session = Nothing
            End If

            MyMessage.Label1.Text = "Linking .. " & myFolder.Name
            MyMessage.Label1.Refresh()

            parentFolder = mFolder.fullFolderPath

            ' MAPILEVEL is built from GetFolderParent's result plus a trailing backslash. The
            ' "Public" case below trims its first character.
            myParent = GetFolderParent(myFolder).ToString & "\"
            If InStr(mFolder.fullfolderpath, "Public") > 0 Then
                myParent = Microsoft.VisualBasic.Mid(myParent, 2, Microsoft.VisualBasic.Len(myParent) - 1)
            Else
            End If

            myTableDef = db.CreateTableDef(myFolder.Name)
            ' Contact folders whose parent path contains "Public" or "@" get an "Exchange 4.0"
            ' connect string. Every other folder gets "Outlook 9.0". Both strings carry the parent
            ' level, profile name, folder name and the TEMP directory.
            If (InStr(mFolder.fullfolderpath, "Public") > 0 Or InStr(mFolder.fullfolderpath, "@") > 0) And myFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
                myTableDef.Connect = "Exchange 4.0;" & "MAPILEVEL=" & myParent & _
                    ";PROFILE=" & myProfile & _
                    ";TABLETYPE=0" & _
                    ";TABLENAME=" & myFolder.Name & _
                    ";COLSETVERSION=12.0" & _
                    ";DATABASE=" & myTempDir
            Else
                myTableDef.Connect = "Outlook 9.0;" & "MAPILEVEL=" & myParent & _
                ";PROFILE=" & myProfile & _
                ";TABLETYPE=0" & _
                ";TABLENAME=" & myFolder.Name & _
                ";COLSETVERSION=12.0" & _
                ";DATABASE=" & myTempDir
            End If
            myTableDef.SourceTableName = myFolder.Name
            myTableDef.Name = myFolder.Name
            ' Same-name replacement as in the older routine. Resume Next ignores the failed Delete
            ' on a name that is not yet linked.
            db.TableDefs.Delete(myTableDef.Name.ToString)
            db.TableDefs.Append(myTableDef)

            ' Recursion happens after the folder's own link is appended, so parents are linked
            ' before their children.
            If myFolder.Folders.Count > 0 Then
                LinkExchangeRecurse(myFolder, myProfile, db)
            End If
        Next
    End Sub
End Module
