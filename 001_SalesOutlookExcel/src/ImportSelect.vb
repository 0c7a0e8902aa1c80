' Fills 34 dropdowns with the header text found in row 1 of the active Excel sheet, then turns the
' user's picks into 1-based column numbers. Load scans headers left to right and stops at the
' first blank cell, recording that position in columncount. Clicking Button1 copies each
' dropdown's choice into a1 to a34 and closes the form, while Button2 closes it without touching
' them. Both handlers use On Error Resume Next, so a failing step is skipped rather than stopping
' the form.
Option Explicit On
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ImportSelect

    ''' <summary>
    ''' Nothing happens on selection change; choices are read only when Button1 is clicked.
    ''' </summary>
    Private Sub cb1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb1.SelectedIndexChanged

    End Sub

    Private Sub ImportSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error Resume Next

        Dim frm1 As New frmWait

        frm1.Label1.Text = "Loading"
        frm1.Show()
        ' Refresh forces the wait form to paint now, because the scan below runs on the UI thread
        ' and would otherwise block painting until it ends.
        frm1.Refresh()

        Dim mysheet As Excel.Worksheet
        mysheet = Globals.ExcelAddin.Application.ActiveWorkbook.ActiveSheet

        ' Clearing first keeps headers from being added twice if the form loads again.
        cb1.Items.Clear()
        cb2.Items.Clear()
        cb3.Items.Clear()
        cb4.Items.Clear()
        cb5.Items.Clear()
        cb6.Items.Clear()
        cb7.Items.Clear()
        cb8.Items.Clear()
        cb9.Items.Clear()
        cb10.Items.Clear()
        cb11.Items.Clear()
        cb12.Items.Clear()
        cb13.Items.Clear()
        cb14.Items.Clear()
        cb15.Items.Clear()
        cb16.Items.Clear()
        cb17.Items.Clear()
        cb18.Items.Clear()
        cb19.Items.Clear()
        cb20.Items.Clear()
        cb21.Items.Clear()
        cb22.Items.Clear()
        cb23.Items.Clear()
        cb24.Items.Clear()
        cb25.Items.Clear()
        cb26.Items.Clear()
        cb27.Items.Clear()
        cb28.Items.Clear()
        cb29.Items.Clear()
        cb30.Items.Clear()
        cb31.Items.Clear()
        cb32.Items.Clear()
        cb33.Items.Clear()
        cb34.Items.Clear()

        Dim index As Integer

        index = 1

        Dim counter As Integer
        ' At most 100 header cells are scanned; if all of them are filled, the loop ends without
        ' setting columncount.
        For counter = 1 To 100

            ' An empty cell's value is Nothing, which compares equal to an empty string here, so a
            ' blank header ends the scan.
            If mysheet.Cells(1, index).value <> "" Then

                ' Headers are added in column order with no gaps, so item position plus one equals
                ' the sheet column number.
                cb1.Items.Add(mysheet.Cells(1, index).value)
                cb2.Items.Add(mysheet.Cells(1, index).value)
                cb3.Items.Add(mysheet.Cells(1, index).value)
                cb4.Items.Add(mysheet.Cells(1, index).value)
                cb5.Items.Add(mysheet.Cells(1, index).value)
                cb6.Items.Add(mysheet.Cells(1, index).value)
                cb7.Items.Add(mysheet.Cells(1, index).value)
                cb8.Items.Add(mysheet.Cells(1, index).value)
                cb9.Items.Add(mysheet.Cells(1, index).value)
                cb10.Items.Add(mysheet.Cells(1, index).value)
                cb11.Items.Add(mysheet.Cells(1, index).value)
                cb12.Items.Add(mysheet.Cells(1, index).value)
                cb13.Items.Add(mysheet.Cells(1, index).value)
                cb14.Items.Add(mysheet.Cells(1, index).value)
                cb15.Items.Add(mysheet.Cells(1, index).value)
                cb16.Items.Add(mysheet.Cells(1, index).value)
                cb17.Items.Add(mysheet.Cells(1, index).value)
                cb18.Items.Add(mysheet.Cells(1, index).value)
                cb19.Items.Add(mysheet.Cells(1, index).value)
                cb20.Items.Add(mysheet.Cells(1, index).value)
                cb21.Items.Add(mysheet.Cells(1, index).value)
                cb22.Items.Add(mysheet.Cells(1, index).value)
                cb23.Items.Add(mysheet.Cells(1, index).value)
                cb24.Items.Add(mysheet.Cells(1, index).value)
                cb25.Items.Add(mysheet.Cells(1, index).value)
                cb26.Items.Add(mysheet.Cells(1, index).value)
                cb27.Items.Add(mysheet.Cells(1, index).value)
                cb28.Items.Add(mysheet.Cells(1, index).value)
                cb29.Items.Add(mysheet.Cells(1, index).value)
                cb30.Items.Add(mysheet.Cells(1, index).value)
                cb31.Items.Add(mysheet.Cells(1, index).value)
                cb32.Items.Add(mysheet.Cells(1, index).value)
                cb33.Items.Add(mysheet.Cells(1, index).value)
                cb34.Items.Add(mysheet.Cells(1, index).value)

            Else
                ' columncount is one past the last header, e.g. headers in columns 1 to 5 give a
                ' blank at 6 and columncount = 6.
                columncount = index
                Exit For

            End If

            index = index + 1

        Next

        ' The wait form is removed only after every dropdown is filled.
        frm1.Hide()
        frm1.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Cancelling leaves a1 to a34 with whatever values they already held.
        Me.Hide()
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Any failing assignment is skipped and the remaining ones still run.
        On Error Resume Next

        ' SelectedIndex is 0-based, so picking the third header (index 2) stores column 3; an
        ' empty choice (-1) stores 0.
        a1 = cb1.SelectedIndex + 1
        a2 = cb2.SelectedIndex + 1
        a3 = cb3.SelectedIndex + 1
        a4 = cb4.SelectedIndex + 1
        a5 = cb5.SelectedIndex + 1
        a6 = cb6.SelectedIndex + 1
        a7 = cb7.SelectedIndex + 1
        a8 = cb8.SelectedIndex + 1
        a9 = cb9.SelectedIndex + 1
        a10 = cb10.SelectedIndex + 1
        a11 = cb11.SelectedIndex + 1
        a12 = cb12.SelectedIndex + 1
        a13 = cb13.SelectedIndex + 1
        a14 = cb14.SelectedIndex + 1
        a15 = cb15.SelectedIndex + 1
        a16 = cb16.SelectedIndex + 1
        a17 = cb17.SelectedIndex + 1
        a18 = cb18.SelectedIndex + 1
        a19 = cb19.SelectedIndex + 1
        a20 = cb20.SelectedIndex + 1
        a21 = cb21.SelectedIndex + 1
        a22 = cb22.SelectedIndex + 1
        a23 = cb23.SelectedIndex + 1
        a24 = cb24.SelectedIndex + 1
        a25 = cb25.SelectedIndex + 1
        a26 = cb26.SelectedIndex + 1
        a27 = cb27.SelectedIndex + 1
        a28 = cb28.SelectedIndex + 1
        a29 = cb29.SelectedIndex + 1
        a30 = cb30.SelectedIndex + 1
        a31 = cb31.SelectedIndex + 1
        a32 = cb32.SelectedIndex + 1
        a33 = cb33.SelectedIndex + 1
        a34 = cb34.SelectedIndex + 1

        ' A modal form is not disposed on Close, so the form instance and its selections remain
        ' until the caller's Using ends (under Mono a Hide would leave Excel's window disabled).
        Me.Close()

    End Sub

    Private Sub TextBox17_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox17.TextChanged

    End Sub

    ''' <summary>
    ''' Despite its name, this empty handler is attached to cb31.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb31.SelectedIndexChanged

    End Sub
End Class
