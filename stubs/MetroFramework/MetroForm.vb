' Stand-in for MetroFramework's MetroForm: a Windows Forms form; its style and theme are kept, not
' drawn. Its default padding keeps its title area (the top 60 pixels) free, as the real form's does.
Namespace MetroFramework.Forms
    Public Class MetroForm
        Inherits System.Windows.Forms.Form

        Public Sub New()
            Padding = New System.Windows.Forms.Padding(20, 60, 20, 20)
        End Sub

        Public Property Style As MetroColorStyle
        Public Property Theme As MetroThemeStyle
        Public Property StyleManager As Components.MetroStyleManager
    End Class
End Namespace
