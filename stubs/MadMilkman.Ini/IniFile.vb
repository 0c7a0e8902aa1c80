' Stands in for the MadMilkman.Ini library: an INI file as sections of keys, loaded from and saved
' to real files ("[Section]" lines, "Name=Value" lines; ';' comment lines are skipped).
Imports System.Collections.Generic
Imports System.IO

Namespace MadMilkman.Ini

    Public Class IniFile
        Public ReadOnly Property Sections As New IniSectionCollection()

        Public Sub Load(filePath As String)
            Sections.Clear()
            Dim current As IniSection = Nothing
            For Each raw In File.ReadAllLines(filePath)
                Dim line = raw.Trim()
                If line = "" OrElse line.StartsWith(";") Then Continue For
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    current = Sections.Add(line.Substring(1, line.Length - 2))
                ElseIf current IsNot Nothing Then
                    Dim eq = line.IndexOf("="c)
                    If eq < 0 Then
                        current.Keys.Add(line, "")
                    Else
                        current.Keys.Add(line.Substring(0, eq).Trim(), line.Substring(eq + 1).Trim())
                    End If
                End If
            Next
        End Sub

        Public Sub Save(filePath As String)
            Using w As New StreamWriter(filePath, False)
                For Each s As IniSection In Sections
                    w.WriteLine("[" & s.Name & "]")
                    For Each k As IniKey In s.Keys
                        w.WriteLine(k.Name & "=" & k.Value)
                    Next
                Next
            End Using
        End Sub
    End Class

    Public Class IniSection
        Public Property Name As String
        Public ReadOnly Property Keys As New IniKeyCollection()
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class IniKey
        Public Property Name As String
        Public Property Value As String
        Friend Sub New(name As String, value As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    Public Class IniSectionCollection
        Implements IEnumerable(Of IniSection)
        Private ReadOnly _list As New List(Of IniSection)

        Public Function Add(sectionName As String) As IniSection
            Dim s As New IniSection(sectionName)
            _list.Add(s)
            Return s
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IniSection
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(sectionName As String) As IniSection
            Get
                Return _list.Find(Function(s) String.Equals(s.Name, sectionName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Function Remove(sectionName As String) As Boolean
            Return _list.Remove(Item(sectionName))
        End Function

        Friend Sub Clear()
            _list.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of IniSection) Implements IEnumerable(Of IniSection).GetEnumerator
            Return _list.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class IniKeyCollection
        Implements IEnumerable(Of IniKey)
        Private ReadOnly _list As New List(Of IniKey)

        Public Function Add(keyName As String, keyValue As String) As IniKey
            Dim k As New IniKey(keyName, keyValue)
            _list.Add(k)
            Return k
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IniKey
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(keyName As String) As IniKey
            Get
                Return _list.Find(Function(k) String.Equals(k.Name, keyName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Function Contains(keyName As String) As Boolean
            Return Item(keyName) IsNot Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator(Of IniKey) Implements IEnumerable(Of IniKey).GetEnumerator
            Return _list.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class
End Namespace
