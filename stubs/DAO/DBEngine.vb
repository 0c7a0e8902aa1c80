' Stand-in for DAO (Microsoft.Office.Interop.Access.Dao): an Access database path names an SQLite
' file at that path; OpenRecordset reads the rows of a table or query into memory.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Microsoft.Office.Interop.Access.Dao

    Public Class DBEngine
        Public Function OpenDatabase(Name As String, Optional Options As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Connect As Object = Nothing) As Database
            Dim file = Name.Replace("\"c, "/"c)
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("Could not find file '" & Name & "'.", Name)
            Dim db = New Database(file)
            _workspace.OpenDatabases.Add(db)
            Return db
        End Function

        ' one default workspace, holding the databases this engine opened
        Private ReadOnly _workspace As New Workspace()

        Public ReadOnly Property Workspaces(Index As Integer) As Workspace
            Get
                If Index <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
                Return _workspace
            End Get
        End Property
    End Class

    Public Class Database
        Friend ReadOnly Db As SqliteConnection

        Friend Sub New(file As String)
            Db = New SqliteConnection("Data Source=" & file)
            Db.Open()
        End Sub

        Public ReadOnly Property TableDefs As TableDefs
            Get
                Return New TableDefs(Me)
            End Get
        End Property

        Public Function CreateTableDef(Optional Name As String = "") As TableDef
            Return New TableDef With {.Name = Name}
        End Function

        Public Sub Close()
            Db.Close()
        End Sub

        ' the database file's path
        Public ReadOnly Property Name As String
            Get
                Return Db.ConnectionString.Substring("Data Source=".Length)
            End Get
        End Property

        Public Function OpenRecordset(Name As String, Optional Type As Object = Nothing, Optional Options As Object = Nothing, Optional LockEdit As Object = Nothing) As Recordset
            Dim sql = Name.Trim()
            If Not sql.Contains(" ") OrElse (sql.StartsWith("[") AndAlso sql.EndsWith("]")) Then sql = "SELECT * FROM [" & sql.Trim("["c, "]"c) & "]"
            Dim rs As New Recordset()
            Using cmd As New SqliteCommand(sql, Db), reader = cmd.ExecuteReader()
                rs.Rows.Load(reader)
            End Using
            Return rs
        End Function
    End Class

    Public Class Recordset
        Friend ReadOnly Rows As New DataTable()
    End Class
End Namespace
