Partial Public Class SalesOutlook_AddIn
End Class
