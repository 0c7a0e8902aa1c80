' Stand-in for the Jet Outlook/Exchange ISAM behind a DAO TableDef linked to an Outlook folder
' (Connect "Outlook 9.0;MAPILEVEL=<parent path>|;…;TABLENAME=<folder>;…"): when the link is
' appended, the folder (found in the Outlook stand-in's mailbox by the names of the path) becomes
' the table's rows: EntryID, Subject, Created, Modified and one column per user-defined field of
' the folder, typed by its Outlook type; and, as the ISAM does, the folder's column set gets its
' section "1 - 1033 - Outlook - <folder>" (IdSize, IdBytes) in %APPDATA%\Microsoft\Access\schema.ini.
Imports System.IO
Imports Mono.Data.Sqlite
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Microsoft.Office.Interop.Access.Dao

    Friend Module OutlookLink

        Private Function Part(connect As String, name As String) As String
            For Each p In connect.Split(";"c)
                If p.StartsWith(name & "=", StringComparison.OrdinalIgnoreCase) Then Return p.Substring(name.Length + 1)
            Next
            Return ""
        End Function

        Private Function FindFolder(connect As String) As Outlook.MAPIFolder
            Dim names = Part(connect, "MAPILEVEL").Split({"|"c, "\"c}, StringSplitOptions.RemoveEmptyEntries).ToList()
            names.Add(Part(connect, "TABLENAME"))
            Dim folders As Outlook.Folders = New Outlook.Application().Session.Folders
            Dim folder As Outlook.MAPIFolder = Nothing
            For Each name In names
                folder = folders.Cast(Of Outlook.MAPIFolder)().FirstOrDefault(Function(f) f.Name = name)
                If folder Is Nothing Then Throw New Global.System.Runtime.InteropServices.COMException("Could not find the Outlook folder '" & name & "'.")
                folders = folder.Folders
            Next
            Return folder
        End Function

        Private Function ColumnType(type As Outlook.OlUserPropertyType) As String
            Select Case type
                Case Outlook.OlUserPropertyType.olNumber, Outlook.OlUserPropertyType.olCurrency, Outlook.OlUserPropertyType.olPercent
                    Return "REAL"
                Case Outlook.OlUserPropertyType.olInteger, Outlook.OlUserPropertyType.olYesNo
                    Return "INTEGER"
                Case Else
                    Return "TEXT"
            End Select
        End Function

        Private Function Cell(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            Return value
        End Function

        Sub Fill(db As SqliteConnection, table As String, connect As String)
            Dim folder = FindFolder(connect)
            Dim q = "[" & table.Replace("]", "]]") & "]"
            Dim fields As New List(Of String) From {"EntryID"}
            For Each c In {"Subject", "Created", "Modified"}
                Exec(db, "ALTER TABLE " & q & " ADD COLUMN [" & c & "] TEXT")
                fields.Add(c)
            Next
            For Each p As Outlook.UserDefinedProperty In folder.UserDefinedProperties
                If fields.Contains(p.Name, StringComparer.OrdinalIgnoreCase) Then Continue For
                Exec(db, "ALTER TABLE " & q & " ADD COLUMN [" & p.Name.Replace("]", "]]") & "] " & ColumnType(p.Type))
                fields.Add(p.Name)
            Next
            Dim insert = "INSERT INTO " & q & " VALUES (" & String.Join(", ", fields.Select(Function(f, i) "@p" & i)) & ")"
            For Each item As Object In folder.Items
                Dim values As New List(Of Object) From {item.EntryID, item.Subject, Cell(item.CreationTime), Cell(item.LastModificationTime)}
                For Each f In fields.Skip(4)
                    Dim u = item.UserProperties.Find(f)
                    values.Add(If(u Is Nothing, DBNull.Value, Cell(u.Value)))
                Next
                Exec(db, insert, values.ToArray())
            Next
            WriteSchemaSection(folder)
        End Sub

        Private Sub Exec(db As SqliteConnection, sql As String, ParamArray values As Object())
            Using cmd As New SqliteCommand(sql, db)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ' the folder's section in schema.ini, replacing one of the same name
        Private Sub WriteSchemaSection(folder As Outlook.MAPIFolder)
            Dim appData = Environment.GetEnvironmentVariable("APPDATA")
            If String.IsNullOrEmpty(appData) Then appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim file = Path.Combine(appData, "Microsoft", "Access", "schema.ini")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim header = "[1 - 1033 - Outlook - " & folder.Name & "]"
            Dim lines As New List(Of String)
            Dim skip = False
            If IO.File.Exists(file) Then
                For Each l In IO.File.ReadAllLines(file)
                    If l.StartsWith("[") Then skip = (l = header)
                    If Not skip Then lines.Add(l)
                Next
            End If
            lines.AddRange({header, "IdSize=" & folder.EntryID.Length \ 2, "IdBytes=" & folder.EntryID})
            IO.File.WriteAllLines(file, lines)
        End Sub
    End Module
End Namespace
