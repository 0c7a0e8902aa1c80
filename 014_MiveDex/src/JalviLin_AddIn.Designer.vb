Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

End Class
