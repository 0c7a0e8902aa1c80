' Runs checkTaskItems on a changed task; on any exception, logs the error text and the task's
' subject to a file under APPDATA.
Partial Public Class SalesOutlook_AddIn
    Private Sub goTasks_ItemChange(Item As Microsoft.Office.Interop.Outlook.TaskItem)
        Try
            checkTaskItems(Item)
        Catch ex As Exception
            Dim filename As String = String.Format(Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook" + "\SalesOutlook-Task-ItemChange.log")
            ' AppendAllText creates the log file if absent but needs the SalesOutlook folder to
            ' exist.
            System.IO.File.AppendAllText(filename, Err.Description & vbCrLf)
            System.IO.File.AppendAllText(filename, Item.Subject & vbCrLf)
        End Try
    End Sub
End Class
