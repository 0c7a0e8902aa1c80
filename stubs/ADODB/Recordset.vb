' Stand-in for ADO's Recordset, Fields and Field. Rows are read into memory from an SQLite table or
' query of a Connection; a table opened by name is updatable (AddNew/Update/Delete write through,
' moving off an edited row saves it as ADO does). A disconnected recordset is built with
' Fields.Append and Open() with no source, and keeps its rows in memory.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Recordset
    Friend Class Row
        Public Values As Object()
        Public Id As Long
        Public IsNew As Boolean
        Public Changed As New HashSet(Of Integer)
    End Class

    Public ReadOnly Property Fields As Fields
    Friend Rows As New List(Of Row)
    Private pos As Integer
    Private afterDelete As Boolean
    Private conn As Connection
    Private table As String
    Private opened As Boolean

    Public Sub New()
        Fields = New Fields(Me)
    End Sub

    Public ReadOnly Property State As Integer
        Get
            Return If(opened, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
        End Get
    End Property

    Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
        If Source Is Nothing Then
            Rows.Clear() : pos = 0 : opened = True
            Return
        End If
        Dim c As Connection = ActiveConnection
        Dim sql As String = CStr(Source).Trim(), tbl As String = Nothing
        If Regex.IsMatch(sql, "^(\w+|\[[^\]]+\])$") Then
            tbl = sql.Trim("["c, "]"c)
            sql = "SELECT rowid, * FROM [" & tbl & "]"
        End If
        Using cmd As New SqliteCommand(Jet.Sql(sql), c.Db), reader = cmd.ExecuteReader()
            Load(reader, c, tbl)
        End Using
    End Sub

    Friend Sub Load(reader As SqliteDataReader, c As Connection, tbl As String)
        conn = c : table = tbl
        Dim first = If(tbl Is Nothing, 0, 1)
        Fields.Clear()
        For i = first To reader.FieldCount - 1
            Fields.Append(reader.GetName(i), DataTypeEnum.adVariant)
        Next
        Rows.Clear()
        While reader.Read()
            Rows.Add(ReadRow(reader, first))
        End While
        pos = 0 : afterDelete = False : opened = True
    End Sub

    Private Function ReadRow(reader As SqliteDataReader, first As Integer) As Row
        Dim r As New Row With {.Values = New Object(Fields.Count - 1) {}}
        If first = 1 Then r.Id = reader.GetInt64(0)
        For i = 0 To Fields.Count - 1
            r.Values(i) = reader.GetValue(i + first)
        Next
        Return r
    End Function

    Public ReadOnly Property EOF As Boolean
        Get
            Return pos >= Rows.Count
        End Get
    End Property

    Public ReadOnly Property BOF As Boolean
        Get
            Return Rows.Count = 0 OrElse pos < 0
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    Friend Function Current() As Row
        If afterDelete OrElse pos < 0 OrElse pos >= Rows.Count Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.", &H800A0BCD)
        Return Rows(pos)
    End Function

    Friend Sub SetValue(index As Integer, value As Object)
        Dim r = Current()
        r.Values(index) = If(value, DBNull.Value)
        r.Changed.Add(index)
    End Sub

    Public Sub AddNew(Optional FieldList As Object = Nothing, Optional Values As Object = Nothing)
        Save()
        Rows.Add(New Row With {.IsNew = True, .Values = Enumerable.Repeat(Of Object)(DBNull.Value, Fields.Count).ToArray()})
        pos = Rows.Count - 1 : afterDelete = False
    End Sub

    Public Sub Update(Optional Fields As Object = Nothing, Optional Values As Object = Nothing)
        Save()
    End Sub

    ' writes the current row if it is new or edited
    Private Sub Save()
        If afterDelete OrElse pos < 0 OrElse pos >= Rows.Count Then Return
        Dim r = Rows(pos)
        If Not r.IsNew AndAlso r.Changed.Count = 0 Then Return
        If conn IsNot Nothing Then
            Dim cols = r.Changed.OrderBy(Function(i) i).ToList()
            Using cmd As New SqliteCommand("", conn.Db)
                For Each i In cols
                    cmd.Parameters.AddWithValue("@p" & i, r.Values(i))
                Next
                If r.IsNew Then
                    cmd.CommandText = "INSERT INTO " & Writable() & If(cols.Count = 0, " DEFAULT VALUES",
                        " (" & String.Join(", ", cols.Select(Function(i) "[" & Fields(i).Name & "]")) & ") VALUES (" & String.Join(", ", cols.Select(Function(i) "@p" & i)) & ")")
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "SELECT last_insert_rowid()"
                    r.Id = CLng(cmd.ExecuteScalar())
                Else
                    cmd.CommandText = "UPDATE " & Writable() & " SET " & String.Join(", ", cols.Select(Function(i) "[" & Fields(i).Name & "] = @p" & i)) & " WHERE rowid = @id"
                    cmd.Parameters.AddWithValue("@id", r.Id)
                    cmd.ExecuteNonQuery()
                End If
                ' read the row back as the database keeps it (defaults, column types)
                cmd.CommandText = "SELECT rowid, * FROM [" & table & "] WHERE rowid = @rowid"
                cmd.Parameters.AddWithValue("@rowid", r.Id)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then r.Values = ReadRow(reader, 1).Values
                End Using
            End Using
        End If
        r.IsNew = False
        r.Changed.Clear()
    End Sub

    Private Function Writable() As String
        If table Is Nothing Then Throw New COMException("Current Recordset does not support updating.", &H800A0CB3)
        Return "[" & table & "]"
    End Function

    Public Sub Delete(Optional AffectRecords As Integer = 1)
        Dim r = Current()
        If conn IsNot Nothing AndAlso Not r.IsNew Then
            Using cmd As New SqliteCommand("DELETE FROM " & Writable() & " WHERE rowid = @id", conn.Db)
                cmd.Parameters.AddWithValue("@id", r.Id)
                cmd.ExecuteNonQuery()
            End Using
        End If
        Rows.RemoveAt(pos)
        afterDelete = True
    End Sub

    Public Sub MoveFirst()
        Save()
        If Rows.Count = 0 Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.", &H800A0BCD)
        pos = 0 : afterDelete = False
    End Sub

    Public Sub MoveNext()
        Save()
        If afterDelete Then
            afterDelete = False
        ElseIf pos >= Rows.Count Then
            Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.", &H800A0BCD)
        Else
            pos += 1
        End If
    End Sub

    Public Sub Close()
        Rows.Clear()
        conn = Nothing
        opened = False
    End Sub
End Class

Public Class Fields
    Implements IEnumerable
    Private ReadOnly rs As Recordset
    Private ReadOnly list As New List(Of Field)

    Friend Sub New(owner As Recordset)
        rs = owner
    End Sub

    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            If TypeOf Index Is String Then
                Dim f = list.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
                Return f
            End If
            Return list(CInt(Index))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return list.Count
        End Get
    End Property

    Public Sub Append(Name As String, Type As DataTypeEnum, Optional DefinedSize As Integer = 0, Optional Attrib As Integer = -1, Optional FieldValue As Object = Nothing)
        list.Add(New Field(rs, list.Count, Name, Type))
    End Sub

    Friend Sub Clear()
        list.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return list.GetEnumerator()
    End Function
End Class

Public Class Field
    Private ReadOnly rs As Recordset
    Private ReadOnly index As Integer
    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As DataTypeEnum

    Friend Sub New(owner As Recordset, i As Integer, fieldName As String, fieldType As DataTypeEnum)
        rs = owner : index = i : Name = fieldName : Type = fieldType
    End Sub

    Public Property Value As Object
        Get
            Return rs.Current().Values(index)
        End Get
        Set(v As Object)
            rs.SetValue(index, v)
        End Set
    End Property
End Class
