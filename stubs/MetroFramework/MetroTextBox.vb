' Stand-in for MetroFramework's MetroTextBox: a Windows Forms text box with its (hidden) custom
' button; the prompt (watermark) shows in the box, in the watermark's colour and font, while the
' box is empty and unfocused.
Namespace MetroFramework.Controls
    Public Class MetroTextBox
        Inherits System.Windows.Forms.TextBox

        Public Class MetroTextButton
            Inherits System.Windows.Forms.Button

            Public Property Style As MetroColorStyle
            Public Property Theme As MetroThemeStyle
            Public Property UseSelectable As Boolean
        End Class

        Private ReadOnly _prompt As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Fill, .Visible = False}
        Private _promptText As String
        Private _waterMark As String

        Public Sub New()
            Controls.Add(_prompt)
            AddHandler _prompt.Click, Sub() Focus()
        End Sub

        Public ReadOnly Property CustomButton As New MetroTextButton()
        Public Property PromptText As String
            Get
                Return _promptText
            End Get
            Set(value As String)
                _promptText = value
                ShowPrompt()
            End Set
        End Property
        Public Property WaterMark As String
            Get
                Return _waterMark
            End Get
            Set(value As String)
                _waterMark = value
                ShowPrompt()
            End Set
        End Property
        Public Property WaterMarkColor As System.Drawing.Color
        Public Property WaterMarkFont As System.Drawing.Font
        Public Property UseSelectable As Boolean

        Private Sub ShowPrompt()
            _prompt.Text = If(_promptText, _waterMark)
            _prompt.ForeColor = If(WaterMarkColor.IsEmpty, System.Drawing.Color.Gray, WaterMarkColor)
            _prompt.Font = If(WaterMarkFont, Font)
            _prompt.BackColor = BackColor
            _prompt.Visible = Text = "" AndAlso Not Focused AndAlso Not String.IsNullOrEmpty(_prompt.Text)
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ShowPrompt()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            ShowPrompt()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            ShowPrompt()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            ShowPrompt()
        End Sub
    End Class
End Namespace
