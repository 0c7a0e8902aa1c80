Imports System.Threading

' Run by the tests as its own process with a command line of the program (Form1 ends it with End):
' makes Form1 as the program does and, as the process ends, prints the title of each window still
' open. Once a report viewer is up, Outlook quits (the Quit handler ends the program with End);
' exit code 3 means Form1 came back without ending it.
Module Child
    Sub Main()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                            For Each f As Form In Application.OpenForms
                                                                Console.WriteLine(f.Text)
                                                            Next
                                                        End Sub
        Dim quitter As New Thread(Sub()
                                      Dim until = Date.Now.AddSeconds(20)
                                      While Date.Now < until AndAlso Not Application.OpenForms.OfType(Of PriteTra.frmDispRpt11)().Any()
                                          Thread.Sleep(100)
                                      End While
                                      Dim viewer = Application.OpenForms.OfType(Of PriteTra.frmDispRpt11)().FirstOrDefault()
                                      If viewer IsNot Nothing Then viewer.Invoke(Sub() CType(CreateObject("Outlook.Application"), Microsoft.Office.Interop.Outlook.Application).Quit())
                                  End Sub) With {.IsBackground = True}
        quitter.Start()
        Dim form As New PriteTra.Form1()
        Environment.Exit(3)
    End Sub
End Module
