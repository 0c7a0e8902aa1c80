' Stand-in for ADO's Connection: the database a connection string names is an SQLite file.
' A SQL Server string's DATABASE=X (or Initial Catalog=X) is X.db in the folder from ADODB_DATA
' (else %APPDATA%); an Access .mdb/.accdb path (Data Source= or DBQ=) is an SQLite file at that path.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Public Class Connection
    Public Property ConnectionString As String = ""
    Public Property Mode As ConnectModeEnum
    Public Property Provider As String = ""
    Friend Db As SqliteConnection

    Public ReadOnly Property State As Integer
        Get
            Return If(Db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1)
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        Dim file = DatabaseFile(Me.ConnectionString)
        If Not IO.File.Exists(file) Then Throw New COMException("Cannot open database """ & file & """.", &H80004005)
        Jet.Register()
        Db = New SqliteConnection("Data Source=" & file)
        Db.Open()
    End Sub

    Public Function Execute(CommandText As String, <Out> Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1) As Recordset
        Dim rs As New Recordset
        Using cmd As New SqliteCommand(Jet.Sql(CommandText), Db), reader = cmd.ExecuteReader()
            If reader.FieldCount > 0 Then rs.Load(reader, Me, Nothing)
            RecordsAffected = reader.RecordsAffected
        End Using
        Return rs
    End Function

    Public Sub Close()
        Db.Close()
        Db = Nothing
    End Sub

    Friend Shared Function DatabaseFile(connectionString As String) As String
        For Each part In connectionString.Split(";"c)
            Dim kv = part.Split({"="c}, 2)
            If kv.Length < 2 Then Continue For
            Dim key = kv(0).Trim().ToLowerInvariant(), value = kv(1).Trim().Trim(""""c)
            If key = "database" OrElse key = "initial catalog" Then
                Dim folder = If(Environment.GetEnvironmentVariable("ADODB_DATA"), Environment.GetEnvironmentVariable("APPDATA"))
                Return Path.Combine(If(folder, ""), value & ".db")
            End If
            If (key = "data source" OrElse key = "dbq") AndAlso (value.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) OrElse value.EndsWith(".accdb", StringComparison.OrdinalIgnoreCase)) Then
                Return value.Replace("\"c, "/"c)
            End If
        Next
        Throw New COMException("The connection string names no database: " & connectionString, &H80004005)
    End Function
End Class
