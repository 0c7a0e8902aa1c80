' Stands in for System.Speech.Recognition (the Windows speech recogniser): a device, plain.
' Grammars are kept as loaded; there is no audio input here, so nothing is ever recognised and
' SpeechRecognized is never raised.
Namespace System.Speech.Recognition

    Public Enum RecognizeMode
        [Single] = 0
        Multiple = 1
    End Enum

    Public Class Choices
        Private ReadOnly _phrases As New Global.System.Collections.Generic.List(Of String)
        Public Sub Add(ParamArray phrases As String())
            _phrases.AddRange(phrases)
        End Sub
    End Class

    Public Class GrammarBuilder
        Private ReadOnly _parts As New Global.System.Collections.Generic.List(Of Choices)
        Public Sub Append(alternateChoices As Choices)
            _parts.Add(alternateChoices)
        End Sub
    End Class

    Public Class Grammar
        Public Property Name As String
        Public Property Enabled As Boolean = True
        Protected Sub New()
        End Sub
        Public Sub New(builder As GrammarBuilder)
        End Sub
    End Class

    Public Class DictationGrammar
        Inherits Grammar
        Public Sub New(topic As String)
        End Sub
    End Class

    Public Class RecognitionResult
        Public ReadOnly Property Text As String
        Friend Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class SpeechRecognizedEventArgs
        Inherits Global.System.EventArgs
        Public ReadOnly Property Result As RecognitionResult
        Friend Sub New(result As RecognitionResult)
            Me.Result = result
        End Sub
    End Class

    Public Class SpeechRecognitionEngine
        Implements Global.System.IDisposable

        Private ReadOnly _grammars As New Global.System.Collections.Generic.List(Of Grammar)

        Public Event SpeechRecognized As Global.System.EventHandler(Of SpeechRecognizedEventArgs)

        Public Sub LoadGrammarAsync(grammar As Grammar)
            _grammars.Add(grammar)
        End Sub

        ' No audio device: input is silence.
        Public Sub SetInputToDefaultAudioDevice()
        End Sub

        Public Sub RecognizeAsync(mode As RecognizeMode)
        End Sub

        Public Sub Dispose() Implements Global.System.IDisposable.Dispose
        End Sub
    End Class

End Namespace
