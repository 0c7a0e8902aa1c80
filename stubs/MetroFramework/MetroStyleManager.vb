' Stand-in for MetroFramework's MetroStyleManager: keeps the theme and colour style of its owner.
Imports System.ComponentModel

Namespace MetroFramework.Components
    Public Class MetroStyleManager
        Inherits Component

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Owner As Object
        Public Property Style As MetroColorStyle
        Public Property Theme As MetroThemeStyle
    End Class
End Namespace
