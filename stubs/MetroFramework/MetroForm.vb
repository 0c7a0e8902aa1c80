' Stand-in for MetroFramework's MetroForm: a Windows Forms form that keeps its style, theme and
' style manager (not drawn).
Imports System.Windows.Forms

Namespace MetroFramework.Forms
    Public Class MetroForm
        Inherits Form

        Public Property Style As MetroColorStyle
        Public Property Theme As MetroThemeStyle
        Public Property StyleManager As Components.MetroStyleManager
    End Class
End Namespace
