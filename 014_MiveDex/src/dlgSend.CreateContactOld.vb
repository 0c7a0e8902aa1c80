' Creates an Outlook contact from the row selected in DataGridView2 and shows it to the user.
' Cells 0 and 2 supply the first and last name, and cells 7 and 9 supply the business and home
' phone numbers. A cell holding Nothing becomes an empty string. At least one row must be
' selected, since SelectedRows.Item(0) throws on an empty selection.
Imports IWshRuntimeLibrary
Imports System.Web.UI
Imports Microsoft.Office.Interop
Imports MadMilkman.Ini
Imports System.Math
Imports System.Security.Cryptography
Imports System.Text.UTF8Encoding

Partial Public Class dlgSend
    Inherits Form

    Public Sub createcontact()

        Dim outApp As Outlook.Application = New Outlook.Application()

        If outApp Is Nothing Then Exit Sub

        ' The item comes from CreateItem, so saving it later places it in the user's default
        ' Contacts folder.
        Dim contactItem As Outlook.ContactItem = outApp.CreateItem(Outlook.OlItemType.olContactItem)
        If contactItem Is Nothing Then Exit Sub

        Dim strFirstname As String = ""
        Dim strSurname As String = ""
        Dim strPh1 As String = ""
        Dim strPh2 As String = ""

        ' Each field re-reads the first selected row by its grid index, so all four values come
        ' from the same row.
        If IsNothing(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(0).Value) = True Then
            strFirstname = ""
        Else
            Dim strText As String = Convert.ToString(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(0).Value)
            strFirstname = strText
        End If

        If IsNothing(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(2).Value) = True Then
            strSurname = ""
        Else
            Dim strText As String = Convert.ToString(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(2).Value)
            strSurname = strText
        End If

        If IsNothing(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(7).Value) = True Then
            strPh1 = ""
        Else
            Dim strText As String = Convert.ToString(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(7).Value)
            strPh1 = strText
        End If

        If IsNothing(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(9).Value) = True Then
            strPh2 = ""
        Else
            Dim strText As String = Convert.ToString(DataGridView2.Rows(DataGridView2.SelectedRows.Item(0).Index).Cells(9).Value)
            strPh2 = strText
        End If

        ' Save runs before Display, so the contact is stored even if the user closes the window
        ' without saving.
        With contactItem
            .FirstName = strFirstname
            .LastName = strSurname
            .BusinessTelephoneNumber = strPh1
            .HomeTelephoneNumber = strPh2
            .Save()
            .Display()
        End With
    End Sub
End Class
