' Builds the path of a SalesOutlook folder under the user's roaming application data directory.
Imports Microsoft.Office.Core
Imports Microsoft.VisualBasic.FileIO

Partial Public Class Ribbon2
	Implements IRibbonExtensibility

	Public Function GetSpecialFolderLocation() As String
		' Only composes the path; nothing here creates the folder or checks that it exists.
		Return System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
	End Function

End Class
