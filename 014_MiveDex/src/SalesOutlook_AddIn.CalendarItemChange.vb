' Handles calendar item changes for custom SalesOutlook appointments, using a per-user registry
' value to either run checkCalendaritems on the item or revert it to a standard appointment.
' Failures go to a log under the user's application data folder.
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Win32

Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

#Region "Goverment Calendar code"

    Private Sub goCalendar_ItemChange(ByVal Item As Object) Handles goCalendar.ItemChange
        Try
            Dim keyValue As String
            'Check that this is actually a SalesOutlook Appointment
            If Item.MessageClass = "IPM.Appointment.SalesOutlookAppt" Then
                'Retrieve value of registry key
                Using regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                    ' A missing value falls back to an empty string, so reverting happens only
                    ' when some non-empty value is set.
                    keyValue = Convert.ToString(regKey.GetValue("ConvertApptToDefault", ""))
                End Using
                'Check if registry key is empty
                If keyValue = "" Then
                    Call checkCalendaritems(Item)
                Else
                    'Revert Appointment back to default Outlook appointment class
                    Item.MessageClass = "IPM.Appointment"
                    ' Once reverted, the item no longer matches the custom class, so later change
                    ' events for it are skipped.
                    Item.Save()
                End If
            End If
        Catch ex As Exception
            Dim logfile As String
            ' Each failure appends the error text, then the item's subject.
            logfile = String.Format(Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\SalesOutlook-Appt-ItemChange.log")
            System.IO.File.AppendAllText(logfile, Err.Description & vbNewLine)
            System.IO.File.AppendAllText(logfile, Item.subject & vbNewLine)
        End Try
    End Sub


#End Region

End Class
