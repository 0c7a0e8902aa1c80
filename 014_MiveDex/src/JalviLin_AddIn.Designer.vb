<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class JalviLin_AddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

End Class
