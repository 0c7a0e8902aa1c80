' Stand-in for MetroFramework's MetroForm: a Windows Forms form; its style and theme are kept, not drawn.
Namespace MetroFramework.Forms
    Public Class MetroForm
        Inherits System.Windows.Forms.Form

        Public Property Style As MetroColorStyle
        Public Property Theme As MetroThemeStyle
        Public Property StyleManager As Components.MetroStyleManager
    End Class
End Namespace
