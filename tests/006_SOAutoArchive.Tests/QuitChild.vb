Imports System.Reflection
Imports Outlook = Microsoft.Office.Interop.Outlook

' Run by SarchiveTests.EndsWhenOutlookQuits as its own process (the Quit handler ends the program
' with End): makes the archiver, as Sub Main does, and quits its Outlook. Exit code 3 means the
' program outlived Outlook.
Module QuitChild
    Sub Main()
        Dim archiver As New SOAutoArchive.Class1
        Dim app = CType(GetType(SOAutoArchive.Class1).GetProperty("oOutlook", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(archiver), Outlook.Application)
        app.Quit()
        Environment.Exit(3)
    End Sub
End Module
