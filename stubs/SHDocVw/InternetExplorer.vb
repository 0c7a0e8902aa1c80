' Stands in for Internet Explorer as an automation server (SHDocVw.InternetExplorer, ProgId
' InternetExplorer.Application): a browser, plain. Navigate records the address it is sent to;
' made visible, it shows a plain window titled with that address. Nothing is fetched.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace SHDocVw
    <ComVisible(True), ProgId("InternetExplorer.Application")>
    Public Class InternetExplorer
        Private _window As Form

        Public ReadOnly Property LocationURL As String = ""

        Public Sub Navigate(URL As String, Optional ByRef Flags As Object = Nothing, Optional ByRef TargetFrameName As Object = Nothing, Optional ByRef PostData As Object = Nothing, Optional ByRef Headers As Object = Nothing)
            _LocationURL = URL
            If _window IsNot Nothing Then _window.Text = URL
        End Sub

        Public Property Visible As Boolean
            Get
                Return _window IsNot Nothing AndAlso _window.Visible
            End Get
            Set(value As Boolean)
                If value AndAlso _window Is Nothing Then _window = New Form With {.Text = LocationURL}
                If _window IsNot Nothing Then _window.Visible = value
            End Set
        End Property
    End Class
End Namespace
