' Stand-in for MetroFramework's MetroTextBox: a plain TextBox with the (hidden) custom button and
' the watermark settings kept.
Imports System.Drawing
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroTextBox
        Inherits TextBox

        Public ReadOnly Property CustomButton As New MetroTextButton()
        Public Property UseSelectable As Boolean
        Public Property WaterMarkColor As Color
        Public Property WaterMarkFont As Font

        Public Class MetroTextButton
            Inherits Button

            Public Property Style As MetroColorStyle
            Public Property Theme As MetroThemeStyle
            Public Property UseSelectable As Boolean
        End Class
    End Class
End Namespace
