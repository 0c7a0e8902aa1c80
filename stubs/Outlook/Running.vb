' Stand-in for Outlook as the one process that other programs talk to. The Outlook host (OfficeHost)
' keeps its process id in a file beside the store (<store>.outlook) while it runs. In any other
' process the Applications raise Quit when that host ends, and an item displayed there shows in the
' host: its EntryID goes as a file into the folder <store>.display, which the host takes up.
Imports System.IO
Imports System.Threading

Namespace Microsoft.Office.Interop.Outlook

    Friend Class RunningOutlook
        ' where this process is the host: its timer that takes up the display requests
        Private Shared _serving As Windows.Forms.Timer
        Private Shared _watch As Timer

        Private Shared Function Beside(ext As String) As String
            Return If(MailStore.Stores.FirstOrDefault()?.FilePath, MailStore.PathName) & ext
        End Function

        ' the process id of the Outlook host where one runs and it is not this process, else 0
        Private Shared Function Host() As Integer
            If _serving IsNot Nothing OrElse Not File.Exists(Beside(".outlook")) Then Return 0
            Try
                Dim id = CInt(File.ReadAllText(Beside(".outlook")))
                If id = Process.GetCurrentProcess().Id Then Return 0
                Process.GetProcessById(id).Dispose()
                Return id
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ' for the host: it is the running Outlook and shows the items other programs display
        Friend Shared Sub Serve()
            If _serving IsNot Nothing OrElse Host() <> 0 Then Return
            File.WriteAllText(Beside(".outlook"), CStr(Process.GetCurrentProcess().Id))
            _serving = New Windows.Forms.Timer With {.Interval = 500}
            AddHandler _serving.Tick, Sub()
                                          If Not Directory.Exists(Beside(".display")) Then Return
                                          For Each f In Directory.GetFiles(Beside(".display"), "*.id").OrderBy(Function(x) File.GetLastWriteTimeUtc(x))
                                              Dim it = MailStore.FindItem(File.ReadAllText(f))
                                              File.Delete(f)
                                              it?.Display()
                                          Next
                                      End Sub
            _serving.Start()
        End Sub

        ' the host quits
        Friend Shared Sub Leave()
            If _serving Is Nothing Then Return
            _serving.Dispose()
            _serving = Nothing
            File.Delete(Beside(".outlook"))
        End Sub

        ' in another process while the host runs: every second, whether it still runs
        Friend Shared Sub Watch()
            If _watch IsNot Nothing Then Return
            Dim id = Host()
            If id = 0 Then Return
            _watch = New Timer(Sub()
                                   If Host() = id Then
                                       _watch.Change(1000, Timeout.Infinite)
                                   Else
                                       _watch = Nothing
                                       ApplicationClass.HostQuit()
                                   End If
                               End Sub, Nothing, 1000, Timeout.Infinite)
        End Sub

        ' Display in another process while the host runs: the host shows the item (False: none runs)
        Friend Shared Function Show(entryId As String) As Boolean
            If Host() = 0 Then Return False
            Dim request = Path.Combine(Beside(".display"), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Beside(".display"))
            File.WriteAllText(request & ".tmp", entryId)
            File.Move(request & ".tmp", request & ".id")
            Return True
        End Function
    End Class
End Namespace
