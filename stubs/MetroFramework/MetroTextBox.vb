' Stand-in for MetroFramework's MetroTextBox: a Windows Forms text box with its (hidden) custom
' button; the prompt and watermark are kept, not drawn.
Namespace MetroFramework.Controls
    Public Class MetroTextBox
        Inherits System.Windows.Forms.TextBox

        Public Class MetroTextButton
            Inherits System.Windows.Forms.Button

            Public Property Style As MetroColorStyle
            Public Property Theme As MetroThemeStyle
            Public Property UseSelectable As Boolean
        End Class

        Public ReadOnly Property CustomButton As New MetroTextButton()
        Public Property PromptText As String
        Public Property WaterMark As String
        Public Property WaterMarkColor As System.Drawing.Color
        Public Property WaterMarkFont As System.Drawing.Font
        Public Property UseSelectable As Boolean
    End Class
End Namespace
