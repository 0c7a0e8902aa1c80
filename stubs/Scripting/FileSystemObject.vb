' Stand-in for the Scripting runtime (scrrun.dll, Interop.Scripting): FileSystemObject, TextStream
' and Folder over System.IO, with the members the parts call.
Imports System.IO
Imports System.Text

Namespace Scripting

    Public Class FileSystemObject

        ' a new text file; Overwrite False fails where the file exists, as the runtime does
        Public Function CreateTextFile(FileName As String, Optional Overwrite As Boolean = True, Optional Unicode As Boolean = False) As TextStream
            If Not Overwrite AndAlso File.Exists(FileName) Then Throw New IOException("File already exists: " & FileName)
            Return New TextStream(New StreamWriter(FileName, False, If(Unicode, Encoding.Unicode, Encoding.ASCII)))
        End Function

        Public Function GetFolder(FolderPath As String) As Folder
            If Not Directory.Exists(FolderPath) Then Throw New DirectoryNotFoundException("Path not found: " & FolderPath)
            Return New Folder(FolderPath)
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly _writer As StreamWriter

        Friend Sub New(writer As StreamWriter)
            _writer = writer
            _writer.NewLine = vbCrLf
        End Sub

        Public Sub WriteLine(Optional Text As String = "")
            _writer.WriteLine(Text)
        End Sub

        Public Sub Close()
            _writer.Close()
        End Sub
    End Class

    Public Class Folder
        Private ReadOnly _path As String

        Friend Sub New(path As String)
            _path = path
        End Sub

        Public ReadOnly Property DateCreated As Date
            Get
                Return Directory.GetCreationTime(_path)
            End Get
        End Property
    End Class
End Namespace
