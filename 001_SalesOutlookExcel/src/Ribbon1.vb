Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' The add-in's tab: one button per form, each opening it in the mode the form expects
''' (Module1.MySelectedButton = "Link" for a link in the active cell, else the search tags the
''' workbook with the picked record).
''' </summary>
Public Class Ribbon1
    Inherits RibbonBase

    Friend WithEvents Tab1 As RibbonTab
    Friend WithEvents SalesOutlook As RibbonGroup
    Friend WithEvents LinkItem As RibbonButton
    Friend WithEvents TagWorkbook As RibbonButton
    Friend WithEvents EmailBlast As RibbonButton
    Friend WithEvents ImportContacts As RibbonButton

    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())
        Tab1 = Factory.CreateRibbonTab
        SalesOutlook = Factory.CreateRibbonGroup
        LinkItem = Factory.CreateRibbonButton
        TagWorkbook = Factory.CreateRibbonButton
        EmailBlast = Factory.CreateRibbonButton
        ImportContacts = Factory.CreateRibbonButton
        Tab1.ControlId.ControlIdType = RibbonControlIdType.Office
        Tab1.Label = "SalesOutlook"
        Tab1.Name = "Tab1"
        Tab1.Groups.Add(SalesOutlook)
        SalesOutlook.Label = "SalesOutlook Utilities"
        SalesOutlook.Name = "SalesOutlook"
        LinkItem.Label = "Link to SalesOutlook Item"
        LinkItem.Name = "LinkItem"
        TagWorkbook.Label = "Add Workbook to SalesOutlook"
        TagWorkbook.Name = "TagWorkbook"
        EmailBlast.Label = "Email Blast"
        EmailBlast.Name = "EmailBlast"
        ImportContacts.Label = "Import Contacts"
        ImportContacts.Name = "ImportContacts"
        For Each b In {LinkItem, TagWorkbook, EmailBlast, ImportContacts}
            SalesOutlook.Items.Add(b)
        Next
        Name = "Ribbon1"
        RibbonType = "Microsoft.Excel.Workbook"
        Tabs.Add(Tab1)
    End Sub

    Private Sub LinkItem_Click(sender As Object, e As RibbonControlEventArgs) Handles LinkItem.Click
        MySelectedButton = "Link"
        Search()
    End Sub

    Private Sub TagWorkbook_Click(sender As Object, e As RibbonControlEventArgs) Handles TagWorkbook.Click
        MySelectedButton = ""
        Search()
    End Sub

    Private Shared Sub Search()
        Using form As New SearchAny()
            form.ShowDialog()
        End Using
    End Sub

    Private Sub EmailBlast_Click(sender As Object, e As RibbonControlEventArgs) Handles EmailBlast.Click
        Using form As New EmailBlast()
            form.ShowDialog()
        End Using
    End Sub

    ' the mapping stays in Module1.a1…a34 and columncount; no code here imports the rows
    Private Sub ImportContacts_Click(sender As Object, e As RibbonControlEventArgs) Handles ImportContacts.Click
        Using form As New ImportSelect()
            form.ShowDialog()
        End Using
    End Sub
End Class
