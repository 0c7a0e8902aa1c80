' Stand-in for DAO's Workspace, TableDefs and TableDef (Microsoft.Office.Interop.Access.Dao): the
' tables of a Database's SQLite file. A linked table (Connect set) keeps its Connect and
' SourceTableName in the file's MSysLinks table; Append creates it with an EntryID column (its rows
' come from its source).
Imports Mono.Data.Sqlite

Namespace Microsoft.Office.Interop.Access.Dao

    Public Class Workspace
        Friend ReadOnly OpenDatabases As New List(Of Database)

        Public ReadOnly Property Databases(Index As Integer) As Database
            Get
                Return OpenDatabases(Index)
            End Get
        End Property
    End Class

    Public Class TableDef
        Public Property Name As String = ""
        Public Property Connect As String = ""
        Public Property SourceTableName As String = ""
    End Class

    Public Class TableDefs
        Implements IEnumerable
        Private ReadOnly _db As Database

        Friend Sub New(db As Database)
            _db = db
        End Sub

        Private Sub Exec(sql As String, ParamArray values As Object())
            Using cmd As New SqliteCommand(sql, _db.Db)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Sub EnsureLinks()
            Exec("CREATE TABLE IF NOT EXISTS MSysLinks (Name TEXT PRIMARY KEY, Connect TEXT, SourceTableName TEXT)")
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            EnsureLinks()
            Dim list As New List(Of TableDef)
            Using cmd As New SqliteCommand("SELECT m.name, IFNULL(l.Connect, ''), IFNULL(l.SourceTableName, '') FROM sqlite_master m LEFT JOIN MSysLinks l ON l.Name = m.name WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite_%' AND m.name <> 'MSysLinks' ORDER BY m.name", _db.Db), r = cmd.ExecuteReader()
                While r.Read()
                    list.Add(New TableDef With {.Name = r.GetString(0), .Connect = r.GetString(1), .SourceTableName = r.GetString(2)})
                End While
            End Using
            Return list.GetEnumerator()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Enumerable.Count(Enumerable.Cast(Of TableDef)(Me))
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TableDef
            Get
                Return Enumerable.ElementAt(Enumerable.Cast(Of TableDef)(Me), index)
            End Get
        End Property

        Public Sub Delete(Name As String)
            EnsureLinks()
            Using cmd As New SqliteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @p0", _db.Db)
                cmd.Parameters.AddWithValue("@p0", Name)
                If CInt(cmd.ExecuteScalar()) = 0 Then Throw New Global.System.Runtime.InteropServices.COMException("Item not found in this collection.")
            End Using
            Exec("DROP TABLE [" & Name.Replace("]", "]]") & "]")
            Exec("DELETE FROM MSysLinks WHERE Name = @p0", Name)
        End Sub

        Public Sub Append([Object] As TableDef)
            EnsureLinks()
            Exec("CREATE TABLE [" & [Object].Name.Replace("]", "]]") & "] (EntryID TEXT)")
            If [Object].Connect <> "" Then Exec("INSERT OR REPLACE INTO MSysLinks (Name, Connect, SourceTableName) VALUES (@p0, @p1, @p2)", [Object].Name, [Object].Connect, [Object].SourceTableName)
            If [Object].Connect.StartsWith("Outlook") OrElse [Object].Connect.StartsWith("Exchange") Then OutlookLink.Fill(_db.Db, [Object].Name, [Object].Connect)
        End Sub
    End Class
End Namespace
