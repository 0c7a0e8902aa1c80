' Wraps one Outlook explorer window and hooks its events. When the add-in's explorerWrappersValue
' list already holds at least one wrapper, it adds a MyUserControl side panel to that explorer as
' a custom task pane, sizes it from the registry and shows it. The CustomTaskPane property exposes
' the pane.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class ExplorerWrapper

    Private currentExplorer As Outlook.Explorer
    Private WithEvents explorerEvents As Outlook.ExplorerEvents_Event
    Private WithEvents taskPane As Microsoft.Office.Tools.CustomTaskPane
    Private myUserControl2 As MyUserControl

    Public Sub New(ByVal Explorer As Outlook.Explorer)

        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").Close()

        currentExplorer = Explorer
        explorerEvents = TryCast(currentExplorer, Outlook.ExplorerEvents_Event)

        ' If the list is empty no pane is created, so CustomTaskPane returns Nothing for this
        ' wrapper.
        If Globals.ThisAddIn.explorerWrappersValue.Count > 0 Then

            taskPane = Globals.ThisAddIn.CustomTaskPanes.Add(New MyUserControl(), "SalesOutlook Side Panel", Explorer)

            Dim panelKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
            Dim panelHeight As String = CStr(Convert.ToDouble(panelKey.GetValue("SidePanelHeight")))
            Dim panelWidth As String = CStr(Convert.ToDouble(panelKey.GetValue("SidePanelWidth")))
            panelKey.Close()

            ' A missing SidePanelWidth converts to 0 and the width falls back to 335; a stored 400
            ' gives a width of 400.
            If CDbl(panelWidth) > 0 Then
                taskPane.Width = CInt(panelWidth)
            Else
                taskPane.Width = 335
            End If

            taskPane.Visible = True

        End If

    End Sub

    Private Sub TaskPane_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles taskPane.VisibleChanged

    End Sub

    Private Sub explorerEvents_SelectionChange() Handles explorerEvents.SelectionChange

    End Sub

    Public ReadOnly Property CustomTaskPane() As Microsoft.Office.Tools.CustomTaskPane
        Get
            Return taskPane
        End Get
    End Property

End Class
