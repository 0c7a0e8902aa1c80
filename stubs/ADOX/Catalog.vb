' Stands in for ADO Extensions (ADOX: Catalog, Tables, Table, Column, Property), the schema objects
' of an ADO database. A Jet connection string's "Data Source=" names an SQLite file (as in the ADODB
' and DAO stand-ins); Tables lists its tables and views, Delete drops one.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Namespace ADOX
    Public Class Catalog
        Private _connection As String
        Private _tables As Tables

        Public Property ActiveConnection As Object
            Get
                Return _connection
            End Get
            Set(value As Object)
                _connection = CStr(value)
                Dim file = ""
                For Each part In _connection.Split(";"c)
                    Dim kv = part.Split(New Char() {"="c}, 2)
                    If kv.Length = 2 AndAlso kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then file = kv(1).Trim().Replace("\"c, "/"c)
                Next
                If Not IO.File.Exists(file) Then Throw New Runtime.InteropServices.COMException("Could not find file '" & file & "'.")
                _tables = New Tables(file)
            End Set
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Return _tables
            End Get
        End Property
    End Class

    Public Class Tables
        Implements IEnumerable
        Private ReadOnly _file As String
        Private ReadOnly _list As New List(Of Table)

        Friend Sub New(file As String)
            _file = file
            Refresh()
        End Sub

        Private Function Open() As SqliteConnection
            Dim c As New SqliteConnection("Data Source=" & _file)
            c.Open()
            Return c
        End Function

        Public Sub Refresh()
            _list.Clear()
            Using c = Open(), cmd As New SqliteCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite_%' ORDER BY name", c), r = cmd.ExecuteReader()
                While r.Read()
                    _list.Add(New Table(r.GetString(0), r.GetString(1).ToUpperInvariant()))
                End While
            End Using
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ' by 0-based index or by name
        Default Public ReadOnly Property Item(Index As Object) As Table
            Get
                If TypeOf Index Is String Then Return _list.Find(Function(t) String.Equals(t.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _list(CInt(Index))
            End Get
        End Property

        Public Sub Delete(Item As Object)
            Dim t = Me.Item(Item)
            Using c = Open(), cmd As New SqliteCommand("DROP " & t.Type & " [" & t.Name & "]", c)
                cmd.ExecuteNonQuery()
            End Using
            _list.Remove(t)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Table
        Friend Sub New(name As String, type As String)
            Me.Name = name
            Me.Type = type
        End Sub

        Public ReadOnly Property Name As String
        ' "TABLE" or "VIEW"
        Public ReadOnly Property Type As String
    End Class

    Public Class Column
    End Class

    Public Class [Property]
    End Class
End Namespace
