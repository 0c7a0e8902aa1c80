' Stands in for Microsoft Access as an automation host (Microsoft.Office.Interop.Access.Application):
' plain. OpenCurrentDatabase opens the database file it is given (it must exist; the case of its
' name does not matter, as on Windows); made visible, it shows a plain window naming that database.
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Access
    Public Class Application
        Private _window As Form
        Private _CurrentDatabasePath As String

        Public Sub OpenCurrentDatabase(filepath As String, Optional Exclusive As Boolean = False, Optional bstrPassword As String = "")
            Dim path = filepath.Replace("\"c, "/"c), dir = System.IO.Path.GetDirectoryName(path)
            ' Windows file names ignore case: an existing file whose name differs only in case is the one meant
            If Not System.IO.File.Exists(path) AndAlso Not (System.IO.Directory.Exists(dir) AndAlso System.IO.Directory.GetFiles(dir).Any(Function(f) String.Equals(System.IO.Path.GetFileName(f), System.IO.Path.GetFileName(path), StringComparison.OrdinalIgnoreCase))) Then Throw New System.Runtime.InteropServices.COMException("Microsoft Access can't find the database file '" & filepath & "'.")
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
