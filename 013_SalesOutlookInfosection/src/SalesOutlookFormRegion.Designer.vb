<System.ComponentModel.ToolboxItem(False)>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class SalesOutlookFormRegion
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

End Class
