' Stand-in for Outlook, Word or Excel as a program: mono Outlook.exe <add-in.dll>… [--open <file>]…
' [--item <EntryID>]… [--click <id>]… loads the add-ins, opens the given documents or workbooks in
' Word or Excel and the given mailbox items in their windows, shows the host window and presses the
' given ribbon controls after start-up.
Imports System.Windows.Forms

Public Module Program
    <STAThread>
    Public Sub Main(args As String())
        Application.EnableVisualStyles()
        ' Office reports an add-in's unhandled error (window, task pane, form region) and carries on
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e)
                                                    Console.Error.WriteLine("Add-in error: " & e.Exception.ToString())
                                                    MessageBox.Show("Unhandled exception has occurred in a component in your application." & vbCrLf & vbCrLf & e.Exception.Message, "Microsoft .NET Framework")
                                                End Sub
        Dim host As New Host()
        Dim clicks As New List(Of String)
        Dim files As New List(Of String)
        Dim items As New List(Of String)
        Dim i = 0
        While i < args.Length
            If args(i) = "--click" AndAlso i + 1 < args.Length Then
                clicks.Add(args(i + 1))
                i += 1
            ElseIf args(i) = "--open" AndAlso i + 1 < args.Length Then
                files.Add(args(i + 1))
                i += 1
            ElseIf args(i) = "--item" AndAlso i + 1 < args.Length Then
                items.Add(args(i + 1))
                i += 1
            Else
                host.Load(args(i))
            End If
            i += 1
        End While
        For Each f In files
            host.Open(f)
        Next
        host.Start()
        For Each id In items
            host.OpenItem(id)
        Next
        AddHandler host.Window.Shown, Sub()
                                          For Each id In clicks
                                              host.Click(id)
                                          Next
                                      End Sub
        Application.Run(host.Window)
        host.Shutdown()
        ' Outlook's item windows stay open until the user closes them
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
            If Not f.IsDisposed Then Application.Run(f)
        Next
    End Sub
End Module
