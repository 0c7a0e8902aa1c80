' Stand-in for MetroFramework's MetroTextBox: a Windows Forms text box with its (hidden) custom
' button; the prompt (watermark) is drawn in the box, in the watermark's colour and font, while the
' box is empty and unfocused (after the box paints itself: no window of its own, which under Mono
' would stay over the box when the form's windows are created anew).
Namespace MetroFramework.Controls
    Public Class MetroTextBox
        Inherits System.Windows.Forms.TextBox

        Public Class MetroTextButton
            Inherits System.Windows.Forms.Button

            Public Property Style As MetroColorStyle
            Public Property Theme As MetroThemeStyle
            Public Property UseSelectable As Boolean
        End Class

        Private _promptText As String
        Private _waterMark As String

        Public ReadOnly Property CustomButton As New MetroTextButton()
        Public Property PromptText As String
            Get
                Return _promptText
            End Get
            Set(value As String)
                _promptText = value
                Invalidate()
            End Set
        End Property
        Public Property WaterMark As String
            Get
                Return _waterMark
            End Get
            Set(value As String)
                _waterMark = value
                Invalidate()
            End Set
        End Property
        Public Property WaterMarkColor As System.Drawing.Color
        Public Property WaterMarkFont As System.Drawing.Font
        Public Property UseSelectable As Boolean

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            MyBase.WndProc(m)
            Dim prompt = If(_promptText, _waterMark)
            If m.Msg = &HF AndAlso Text = "" AndAlso Not Focused AndAlso Not String.IsNullOrEmpty(prompt) Then ' WM_PAINT
                Using g = CreateGraphics()
                    System.Windows.Forms.TextRenderer.DrawText(g, prompt, If(WaterMarkFont, Font), ClientRectangle, If(WaterMarkColor.IsEmpty, System.Drawing.Color.Gray, WaterMarkColor), BackColor, System.Windows.Forms.TextFormatFlags.Default)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub
    End Class
End Namespace
