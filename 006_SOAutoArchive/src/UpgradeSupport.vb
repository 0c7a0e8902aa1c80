Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The start of Sarchive.exe, which the add-in launches at start-up, and the helpers of the VB6
''' upgrade that Class1 calls.
''' </summary>
Module UpgradeSupport
    ' the default Outlook instance; New attaches to the running Outlook
    Friend OutlookApplication_definst As New Outlook.Application

    ' archives the notes once, then ends: the Outlook reference held WithEvents would keep the
    ' program running
    Sub Main()
        Dim archiver As New Class1
        archiver.AutoArchiveSingle()
        End
    End Sub

    ' a registry value, "" where there is none; lKey is the root (the callers pass HKCU)
    Function GetKeyValueEx(ByVal lKey As Long, ByVal sKeyName As String, ByVal sValueName As String) As Object
        Return Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sKeyName)?.GetValue(sValueName, "")
    End Function
End Module
