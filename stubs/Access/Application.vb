' Stands in for Microsoft Access as an automation host (Microsoft.Office.Interop.Access.Application):
' plain. OpenCurrentDatabase opens the database file it is given (it must exist); made visible, it
' shows a plain window naming that database.
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Access
    Public Class Application
        Private _window As Form
        Private _CurrentDatabasePath As String

        Public Sub OpenCurrentDatabase(filepath As String, Optional Exclusive As Boolean = False, Optional bstrPassword As String = "")
            If Not System.IO.File.Exists(filepath) Then Throw New System.Runtime.InteropServices.COMException("Microsoft Access can't find the database file '" & filepath & "'.")
            _CurrentDatabasePath = filepath
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public Property UserControl As Boolean

        Public Property Visible As Boolean
            Get
                Return _window IsNot Nothing AndAlso _window.Visible
            End Get
            Set(value As Boolean)
                If value AndAlso _window Is Nothing Then
                    _window = New Form With {.Text = "Microsoft Access - " & System.IO.Path.GetFileName(_CurrentDatabasePath)}
                End If
                If _window IsNot Nothing Then _window.Visible = value
            End Set
        End Property
    End Class
End Namespace
