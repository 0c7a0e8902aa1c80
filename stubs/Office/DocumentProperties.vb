' Stand-in for the Office shared library (Microsoft.Office.Core): a document's built-in and custom
' properties, as Word documents and Excel workbooks hold them.
Namespace Microsoft.Office.Core

    Public Enum MsoDocProperties
        msoPropertyTypeNumber = 1
        msoPropertyTypeBoolean = 2
        msoPropertyTypeDate = 3
        msoPropertyTypeString = 4
        msoPropertyTypeFloat = 5
    End Enum

    Public Class DocumentProperties
        Implements IEnumerable
        Private ReadOnly _list As New List(Of DocumentProperty)

        ' a property by name (any case) or 1-based index; a missing one is an error, as in Office.
        ' Setting it sets the property's value (the COM default member of the property).
        Default Public Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim p = _list.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If p Is Nothing Then Throw New ArgumentException("Invalid procedure call or argument: " & CStr(Index))
                    Return p
                End If
                Return _list(CInt(Index) - 1)
            End Get
            Set(value As Object)
                CType(Item(Index), DocumentProperty).Value = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ' a name already there is an error, as in Office
        Public Function Add(Name As String, LinkToContent As Boolean, Optional Type As Object = Nothing, Optional Value As Object = Nothing, Optional LinkSource As Object = Nothing) As DocumentProperty
            If _list.Exists(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("A property named " & Name & " exists")
            Dim p As New DocumentProperty(Me, Name, CType(If(Type, MsoDocProperties.msoPropertyTypeString), MsoDocProperties))
            p.Value = Value
            _list.Add(p)
            Return p
        End Function

        Friend Sub Remove(p As DocumentProperty)
            _list.Remove(p)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class DocumentProperty
        Private ReadOnly _owner As DocumentProperties
        Private _value As Object

        Friend Sub New(owner As DocumentProperties, name As String, type As MsoDocProperties)
            _owner = owner
            Me.Name = name
            Me.Type = type
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As MsoDocProperties

        ' the value in the property's type
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                If value Is Nothing Then _value = Nothing : Return
                Select Case Type
                    Case MsoDocProperties.msoPropertyTypeNumber : _value = CInt(value)
                    Case MsoDocProperties.msoPropertyTypeBoolean : _value = CBool(value)
                    Case MsoDocProperties.msoPropertyTypeDate : _value = CDate(value)
                    Case MsoDocProperties.msoPropertyTypeFloat : _value = CDbl(value)
                    Case Else : _value = CStr(value)
                End Select
            End Set
        End Property

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class
End Namespace
