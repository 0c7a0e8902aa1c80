Imports System.IO
Imports System.Xml.Linq
Imports Xunit

' A QuickBooks copier run as the program runs: its own process on a display of its own (a free one
' from a random number on, so that test runs started together don't meet), driven with
' xdotool (under Mono each control is a window named by its text), on the starter company file
' (transactions changed yesterday, invoice 1002 sixty days ago) and a fresh SQLite database. Form1's
' constructor reads the command line and ends with End, so the form is not made in the test process.
Public MustInherit Class ProgramRun
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "tqb-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Here As String = AppContext.BaseDirectory
    Private ReadOnly exe, database As String

    Protected Sub New(program As String, databaseName As String)
        exe = program : database = databaseName
        Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"))
        Sql(".read '" & Path.Combine(Here, "schema.sql") & "'")
        Dim company = XElement.Load(Path.Combine(Here, "company.xml"))
        For Each modified In company.Descendants("TimeModified")
            modified.Value = Now.AddDays(If(modified.Value.StartsWith("2026-11"), -1, -60)).ToString("s")
        Next
        company.Save(Path.Combine(Dir, "company.xml"))
    End Sub

    ' sqlite3 on the test's database; the rows as "a|b|c"
    Protected Function Sql(command As String) As String()
        Dim psi As New ProcessStartInfo("sqlite3", """" & Path.Combine(Dir, database & ".db") & """ """ & command & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ' runs the program with the arguments and the xdotool steps ("click Text" clicks the control
    ' showing Text, "press Text" a message box's button); says whether it ended by itself within
    ' 10 seconds after them
    Protected Function RunProgram(args As String, ParamArray steps As String()) As Boolean
        Dim script As New Text.StringBuilder("mono '" & Path.Combine(Here, exe) & "' " & args & " &" & vbLf & "P=$!" & vbLf)
        For Each s In steps
            script.AppendLine(If(s.StartsWith("click "), "xdotool mousemove --window " & Dialogs.FindScript("^" & s.Substring(6) & "$", 30) & " 5 5 click 1; sleep 0.5",
                                 If(s.StartsWith("press "), "(" & Dialogs.PressScript(s.Substring(6)) & ")", s)))
        Next
        script.AppendLine("for i in $(seq 50); do kill -0 $P 2>/dev/null || { echo ENDED; exit; }; sleep 0.2; done; kill $P")
        File.WriteAllText(Path.Combine(Dir, "run.sh"), script.ToString())
        Dim psi As New ProcessStartInfo("xvfb-run", "-a -n " & New Random().Next(100, 30000) & " bash '" & Path.Combine(Dir, "run.sh") & "'") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("APPDATA") = Dir
        psi.EnvironmentVariables("ADODB_DATA") = Dir
        psi.EnvironmentVariables("QBFC_COMPANY_FILE") = Path.Combine(Dir, "company.xml")
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim out = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(120000))
            Return out.Contains("ENDED")
        End Using
    End Function

    ' the steps that set the timer to 300 ms and start it
    Protected Shared ReadOnly StartTimer As String() = {"click 1000000", "sleep 1", "xdotool key --delay 30 End BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace 3 0 0", "click Run Timer", "sleep 6", "kill $P"}
End Class
