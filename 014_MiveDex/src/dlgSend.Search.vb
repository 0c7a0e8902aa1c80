Imports Microsoft.Win32

Partial Public Class dlgSend
    Inherits System.Windows.Forms.Form

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        ' On Error Resume Next continues with the next statement after any failure, such as a
        ' missing registry value, an unresolved folder or an index past the end of a list, so the
        ' button text is still reset at the end.
        On Error Resume Next

        'set my searchclicked variable so I know when the search button vs the refresh button has been clicked.

        SearchClicked = True
        Dim intx As Integer = 0
        ' SetColumns clears the grid rows before it sets the headers, so the rows are emptied even
        ' when no category is chosen and the method exits on the next check.
        Call SetColumns()

        If SearchDropDown.Text = "" Then
            Exit Sub
        End If

        'Show that the search is running so users don't click the search button over and over.

        SearchButton.Text = "Searching..."
        SearchButton.Enabled = False
        SearchButton.Refresh()

        ' Reset before the loop, so a cancel from an earlier search does not stop this one.
        CancelLoop = False

        'clear the listbox

        lstItem.Rows.Clear()

        'was the file restriction choosen ?

        Dim i As Integer
        ' This leaves i at the position of the chosen category, and i indexes every parallel list
        ' below. With no match, i ends one past UBound(ListDropDown). The bound comes from
        ' ListDropDown but the compare uses SearchDropDowns, so both must hold the same number of
        ' entries.
        For i = 0 To UBound(ListDropDown)
            If SearchDropDown.Text = SearchDropDowns(i) Then
                Exit For
            End If
        Next

        'get the restrict clause to get the file. 

        'was a text string entered for searching ?

        Dim SearchString2 As String
        If SearchString.Text = "" Then
            'ok. For the searches we will allow no search string. This will then just pull back every item based on the 
            'restriction coming up next. So we just don't do anything now.
        End If

        'alias for our outlook object model.

        Dim MyOutlook As Microsoft.Office.Interop.Outlook.Application
        Dim searchFolder As Microsoft.Office.Interop.Outlook.MAPIFolder

        MyOutlook = Globals.SalesOutlook_AddIn.Application

        'well now that we have the folder id. Lets get the folder so we can work with it.

        Dim regKey As RegistryKey
        ' CreateSubKey opens the key or creates it empty. A missing value gives Nothing, which
        ' Convert.ToString turns into an empty string.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountFolderID As String
        Dim SalesOutlookStoreID As String
        Dim EnableDesktopSearch As String
        Dim SystemEntryID As String

        AccountFolderID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        SalesOutlookStoreID = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        EnableDesktopSearch = Convert.ToString(regKey.GetValue("EnableDesktopSearch"))
        SystemEntryID = Convert.ToString(regKey.GetValue("SystemFolderID"))
        regKey.Close()


        On Error Resume Next
        Dim AccountFolder As Microsoft.Office.Interop.Outlook.Folder
        Dim SystemFolder As Microsoft.Office.Interop.Outlook.Folder
        AccountFolder = MyOutlook.Session.GetFolderFromID(AccountFolderID, SalesOutlookStoreID)
        SystemFolder = MyOutlook.Session.GetFolderFromID(SystemEntryID, SalesOutlookStoreID)

        Dim SQLClause As String
        SQLClause = "@SQL=""urn:schemas:httpmail:subject"" = 'IPM.Post.SalesOutlookSetup'"

        Dim strFolder() As String
        ' The folder path is backslash separated. For example, "Account Profiles\Customers" gives
        ' two segments.
        strFolder = Split(CStr(MyFolderID(i)), "\")

        Dim g As Integer = 0
        ' The walk starts at the account folder's parent, and each segment names a child folder.
        ' "Account Profiles\Customers" resolves to Parent.Folders("Account
        ' Profiles").Folders("Customers").
        searchFolder = AccountFolder.Parent
        For g = 0 To UBound(strFolder) Step 1
            searchFolder = searchFolder.Folders.Item(strFolder(g))
        Next

        Dim RestrictItemsSearch As Microsoft.Office.Interop.Outlook.Items = Nothing

        'First, updated the restrict clause to do a Like on both the name and company name

        Dim restrict As String, restrict2 As String
        restrict = MyRestrictClause(i)
        'it was constantly throwing errors so I changed to the SQL clause. Make a more reliable IMO
        Dim SearchString1 As String
        restrict2 = Replace(restrict, "'", "''")
        ' Single quotes are doubled so the typed text cannot end a quoted literal in the clause:
        ' O'Brien becomes O''Brien. Trimming comes after, so surrounding spaces are dropped and
        ' inner ones kept.
        SearchString1 = Replace(SearchString.Text, "'", "''")

        SearchString1 = Trim(SearchString1)
        ' Clauses containing "SQL" get the <<mString>> placeholder filled with the search text. An
        ' empty search box fills it with an empty string.
        If InStr(restrict, "SQL") > 0 Then
            'ok, implement a sql restrict clause.

            restrict = Replace(restrict, "<<mString>>", SearchString1)
        End If

        ' The replace above only inserts text, so "SQL" cannot disappear, and at most one of these
        ' two branches runs.
        If InStr(restrict, "SQL") = 0 Then

            'lets try a different approach.

            restrict = buildSearch(restrict, "Search", Trim(SearchString.Text))
        End If

        'ok, need to make adjustments to the restrict clause to give us the ability to build onto the restrict syntax.

        restrict = restrict & "'"
        ' A single quote is always appended just before this call, so every configured clause must
        ' end inside an open quoted literal.
        RestrictItemsSearch = searchFolder.Items.Restrict(restrict)


        'next, clear the listview control

        lstItem.ClearSelection()

        Dim MyDataSet As New DataSet()

        Dim ItemCount As Integer = 0

        'Ok, set all the fields for the table. Search the primary Map Name using the Map Field.
        Dim Col1Name As String
        Dim Col2Name As String
        Dim Col3Name As String
        Dim Col4Name As String
        Dim Col5Name As String
        Dim Col6Name As String

        ' Commas in a configured field become slashes before the name is joined to its schema
        ' prefix, e.g. "a,b" becomes "a/b".
        Col1Name = Replace(MyCol1Field(i), ",", "/")
        Col2Name = Replace(MyCol2Field(i), ",", "/")
        Col3Name = Replace(MyCol3Field(i), ",", "/")
        Col4Name = Replace(MyCol4Field(i), ",", "/")
        Col5Name = Replace(MyCol5Field(i), ",", "/")
        Col6Name = Replace(MyCol6Field(i), ",", "/")

        ' Each prefix is chosen from the raw field, so the &H test has to stay ahead of the &H to
        ' 0x rewrite below. "&H0037001E" selects the proptag prefix and becomes "0x0037001E". A
        ' field without &H uses the string prefix.
        Dim PropertyAccessor1 As String
        Dim PropertyAccessor2 As String
        Dim PropertyAccessor3 As String
        Dim PropertyAccessor4 As String
        Dim PropertyAccessor5 As String
        Dim PropertyAccessor6 As String

        'the property accessor above us either the http://schemas.microsoft/com/mapi/proptag or  the http://schemas.microsoft/com/mapi/string
        'the proptag is for the special characters above which have the ascii code at the end. 
        'we will use the proptag at the end so we know which P.A.M to use
        'And if need be to change the proptag from &H to "0x"
        'then remove any leading characters or trailing spaces.

        If InStr(MyCol1Field(i), "&H") > 0 Then
            PropertyAccessor1 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor1 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol2Field(i), "&H") > 0 Then
            PropertyAccessor2 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor2 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol3Field(i), "&H") > 0 Then
            PropertyAccessor3 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor3 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol4Field(i), "&H") > 0 Then
            PropertyAccessor4 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor4 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol5Field(i), "&H") > 0 Then
            PropertyAccessor5 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor5 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol6Field(i), "&H") > 0 Then
            PropertyAccessor6 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor6 = "http://schemas.microsoft.com/mapi/string/"
        End If

        'ok, trim each variable before continuing, then replace &H in those proptags with 0x.

        Col1Name = Trim(Replace(Col1Name, "&H", "0x"))
        Col2Name = Trim(Replace(Col2Name, "&H", "0x"))
        Col3Name = Trim(Replace(Col3Name, "&H", "0x"))
        Col4Name = Trim(Replace(Col4Name, "&H", "0x"))
        Col5Name = Trim(Replace(Col5Name, "&H", "0x"))
        Col6Name = Trim(Replace(Col6Name, "&H", "0x"))


        'well, this is how we will get the 6 columns of data we need to display the 6 fields the user selected.

        For Each item In RestrictItemsSearch
            ' Lets the form handle clicks during the loop, which is the only point where
            ' CancelLoop can be set while the search runs.
            Application.DoEvents()

            ' This check runs before a row is added, so a cancel seen here adds no empty row.
            If CancelLoop = True Then
                Exit For
            End If

            ' The grid was cleared before the loop, so the new row's index always equals
            ' ItemCount.
            lstItem.Rows.Add()

            ' A property that an item lacks fails GetProperty, and error resumption then leaves
            ' that cell empty while the row stays.
            lstItem.Rows(ItemCount).Cells(0).Value = item.PropertyAccessor.GetProperty(PropertyAccessor1 & Col1Name)
            '-- ok now set the item for each column.
            lstItem.Rows(ItemCount).Cells(1).Value = item.PropertyAccessor.GetProperty(PropertyAccessor2 & Col2Name)
            lstItem.Rows(ItemCount).Cells(2).Value = item.PropertyAccessor.GetProperty(PropertyAccessor3 & Col3Name)
            lstItem.Rows(ItemCount).Cells(3).Value = item.PropertyAccessor.GetProperty(PropertyAccessor4 & Col4Name)
            lstItem.Rows(ItemCount).Cells(4).Value = item.PropertyAccessor.GetProperty(PropertyAccessor5 & Col5Name)
            lstItem.Rows(ItemCount).Cells(5).Value = item.PropertyAccessor.GetProperty(PropertyAccessor6 & Col6Name)
            ' The grid needs at least seven columns. The sixth field goes in index 5 and the entry
            ' ID in index 6.
            lstItem.Rows(ItemCount).Cells(6).Value = item.entryid 'keeping the entry id for later.
            lstItem.Refresh()

            'bring the dialog to the front.
            Me.Activate()
            ' Checked again after the row is filled, so a cancel during the property reads keeps
            ' the finished row and stops before the next item.
            If CancelLoop = True Then
                Exit For
            Else

            End If

            ItemCount = ItemCount + 1
        Next

        ' Reached after a normal finish, after a cancel and after errors.
        SearchButton.Text = "Search"
        SearchButton.Enabled = True
        SearchButton.Refresh()

    End Sub

    ''' <summary>
    ''' Runs the same search as the search button, except that the folder walk starts at the account
    ''' folder itself rather than its parent.
    ''' </summary>
    Public Sub dlgsearch()
        On Error Resume Next

        'set my searchclicked variable so I know when the search button vs the refresh button has been clicked.

        SearchClicked = True
        Dim intx As Integer = 0
        Call SetColumns()

        If SearchDropDown.Text = "" Then
            Exit Sub
        End If

        'Show that the search is running so users don't click the search button over and over.

        SearchButton.Text = "Searching..."
        SearchButton.Enabled = False
        SearchButton.Refresh()

        CancelLoop = False

        'clear the listbox

        lstItem.Rows.Clear()

        'was the file restriction choosen ?

        Dim i As Integer
        For i = 0 To UBound(ListDropDown)
            If SearchDropDown.Text = SearchDropDowns(i) Then
                Exit For
            End If
        Next

        'get the restrict clause to get the file. 

        'was a text string entered for searching ?

        Dim SearchString2 As String
        If SearchString.Text = "" Then
            'ok. For the searches we will allow no search string. This will then just pull back every item based on the 
            'restriction coming up next. So we just don't do anything now.
        End If

        'alias for our outlook object model.

        Dim MyOutlook As Microsoft.Office.Interop.Outlook.Application
        Dim searchFolder As Microsoft.Office.Interop.Outlook.MAPIFolder

        MyOutlook = Globals.SalesOutlook_AddIn.Application

        'well now that we have the folder id. Lets get the folder so we can work with it.

        Dim regKey As RegistryKey
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountFolderID As String
        Dim SalesOutlookStoreID As String
        Dim EnableDesktopSearch As String
        Dim SystemEntryID As String


        AccountFolderID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        SalesOutlookStoreID = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        EnableDesktopSearch = Convert.ToString(regKey.GetValue("EnableDesktopSearch"))
        SystemEntryID = Convert.ToString(regKey.GetValue("SystemFolderID"))
        regKey.Close()

        On Error Resume Next
        Dim AccountFolder As Microsoft.Office.Interop.Outlook.Folder
        Dim SystemFolder As Microsoft.Office.Interop.Outlook.Folder
        AccountFolder = MyOutlook.Session.GetFolderFromID(AccountFolderID, SalesOutlookStoreID)
        SystemFolder = MyOutlook.Session.GetFolderFromID(SystemEntryID, SalesOutlookStoreID)

        Dim SQLClause As String
        SQLClause = "@SQL=""urn:schemas:httpmail:subject"" = 'IPM.Post.SalesOutlookSetup'"

        Dim strFolder() As String
        strFolder = Split(CStr(MyFolderID(i)), "\")

        Dim g As Integer = 0
        ' The walk skips any segment equal to "Account Profiles", so "Account Profiles\Customers"
        ' resolves to AccountFolder.Folders("Customers").
        searchFolder = AccountFolder
        For g = 0 To UBound(strFolder) Step 1
            If strFolder(g) = "Account Profiles" Then
            Else
                searchFolder = searchFolder.Folders.Item(strFolder(g))
            End If
        Next

        Dim RestrictItemsSearch As Microsoft.Office.Interop.Outlook.Items = Nothing

        'First, updated the restrict clause to do a Like on both the name and company name

        Dim restrict As String, restrict2 As String
        restrict = MyRestrictClause(i)
        'it was constantly throwing errors so I changed to the SQL clause. Make a more reliable IMO
        Dim SearchString1 As String
        restrict2 = Replace(restrict, "'", "''")
        SearchString1 = Replace(SearchString.Text, "'", "''")

        SearchString1 = Trim(SearchString1)
        If InStr(restrict, "SQL") > 0 Then
            'ok, implement a sql restrict clause.

            restrict = Replace(restrict, "<<mString>>", SearchString1)
        End If

        If InStr(restrict, "SQL") = 0 Then

            'lets try a different approach.

            restrict = buildSearch(restrict, "Search", Trim(SearchString.Text))
        End If

        'ok, need to make adjustments to the restrict clause to give us the ability to build onto the restrict syntax.

        restrict = restrict & "'"
        RestrictItemsSearch = searchFolder.Items.Restrict(restrict)


        'next, clear the listview control

        lstItem.ClearSelection()

        Dim MyDataSet As New DataSet()

        Dim ItemCount As Integer = 0

        'Ok, set all the fields for the table. Search the primary Map Name using the Map Field.
        Dim Col1Name As String
        Dim Col2Name As String
        Dim Col3Name As String
        Dim Col4Name As String
        Dim Col5Name As String
        Dim Col6Name As String

        Col1Name = Replace(MyCol1Field(i), ",", "/")
        Col2Name = Replace(MyCol2Field(i), ",", "/")
        Col3Name = Replace(MyCol3Field(i), ",", "/")
        Col4Name = Replace(MyCol4Field(i), ",", "/")
        Col5Name = Replace(MyCol5Field(i), ",", "/")
        Col6Name = Replace(MyCol6Field(i), ",", "/")

        Dim PropertyAccessor1 As String
        Dim PropertyAccessor2 As String
        Dim PropertyAccessor3 As String
        Dim PropertyAccessor4 As String
        Dim PropertyAccessor5 As String
        Dim PropertyAccessor6 As String

        'the property accessor above us either the http://schemas.microsoft/com/mapi/proptag or  the http://schemas.microsoft/com/mapi/string
        'the proptag is for the special characters above which have the ascii code at the end. 
        'we will use the proptag at the end so we know which P.A.M to use
        'And if need be to change the proptag from &H to "0x"
        'then remove any leading characters or trailing spaces.

        If InStr(MyCol1Field(i), "&H") > 0 Then
            PropertyAccessor1 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor1 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol2Field(i), "&H") > 0 Then
            PropertyAccessor2 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor2 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol3Field(i), "&H") > 0 Then
            PropertyAccessor3 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor3 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol4Field(i), "&H") > 0 Then
            PropertyAccessor4 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor4 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol5Field(i), "&H") > 0 Then
            PropertyAccessor5 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor5 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol6Field(i), "&H") > 0 Then
            PropertyAccessor6 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            PropertyAccessor6 = "http://schemas.microsoft.com/mapi/string/"
        End If

        'ok, trim each variable before continuing, then replace &H in those proptags with 0x.

        Col1Name = Trim(Replace(Col1Name, "&H", "0x"))
        Col2Name = Trim(Replace(Col2Name, "&H", "0x"))
        Col3Name = Trim(Replace(Col3Name, "&H", "0x"))
        Col4Name = Trim(Replace(Col4Name, "&H", "0x"))
        Col5Name = Trim(Replace(Col5Name, "&H", "0x"))
        Col6Name = Trim(Replace(Col6Name, "&H", "0x"))


        'well, this is how we will get the 6 columns of data we need to display the 6 fields the user selected.

        For Each item In RestrictItemsSearch
            Application.DoEvents()

            If CancelLoop = True Then
                Exit For
            End If

            lstItem.Rows.Add()

            lstItem.Rows(ItemCount).Cells(0).Value = item.PropertyAccessor.GetProperty(PropertyAccessor1 & Col1Name)
            '-- ok now set the item for each column.
            lstItem.Rows(ItemCount).Cells(1).Value = item.PropertyAccessor.GetProperty(PropertyAccessor2 & Col2Name)
            lstItem.Rows(ItemCount).Cells(2).Value = item.PropertyAccessor.GetProperty(PropertyAccessor3 & Col3Name)
            lstItem.Rows(ItemCount).Cells(3).Value = item.PropertyAccessor.GetProperty(PropertyAccessor4 & Col4Name)
            lstItem.Rows(ItemCount).Cells(4).Value = item.PropertyAccessor.GetProperty(PropertyAccessor5 & Col5Name)
            lstItem.Rows(ItemCount).Cells(5).Value = item.PropertyAccessor.GetProperty(PropertyAccessor6 & Col6Name)
            lstItem.Rows(ItemCount).Cells(6).Value = item.entryid 'keeping the entry id for later.
            lstItem.Refresh()

            'bring the dialog to the front.
            Me.Activate()
            If CancelLoop = True Then
                Exit For
            Else

            End If

            ItemCount = ItemCount + 1
        Next

        SearchButton.Text = "Search"
        SearchButton.Enabled = True
        SearchButton.Refresh()

    End Sub

    Private Sub SearchDropDown_CausesValidationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.CausesValidationChanged

    End Sub

    Private Sub SearchDropDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.Click

    End Sub

    Private Sub lstItem_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellContentClick

    End Sub

    Private Sub SearchDropDown_DisplayMemberChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.DisplayMemberChanged

    End Sub

    Private Sub SearchDropDown_FormatInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.FormatInfoChanged

    End Sub

    Private Sub SearchDropDown_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.Leave

    End Sub

    Private Sub SearchDropDown_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchDropDown.MouseClick

    End Sub

    ''' <summary>
    ''' Sets the six grid headers from the lists for the chosen category.
    ''' </summary>
    Private Sub SetColumns()
        Dim i As Integer = 0

        Try
            Dim m As Integer
            ' As in the search, m stays at the matching position. With no match, m ends one past
            ' the last entry, and the header lookup below fails into the Catch.
            For m = 0 To UBound(ListDropDown)
                If SearchDropDown.Text = SearchDropDowns(m) Then
                    Exit For
                End If
            Next

            Dim j As Integer = 0

            For j = 1 To 6 Step 1

                Select Case j
                    Case 1
                        'nothing to do, default display.
                    Case 2
                        'nothing to do display
                    Case 3
                        'nothing to do, displayed by default.
                    Case 4
                        'nothing to do, displayed by default
                    Case 5
                        'nothing to do, displayed by default
                    Case 6
                        'nothing to do, since we have an area for us to display the search.
                End Select

            Next

            'clear the listview control

            lstItem.Rows.Clear()
            ' Rows are cleared before the headers, so a failed header lookup still leaves an empty
            ' grid. Any headers already set before a failure stay changed.
            lstItem.Columns(0).HeaderText = MyCol1Name(m).ToString
            lstItem.Columns(1).HeaderText = MyCol2Name(m).ToString
            lstItem.Columns(2).HeaderText = MyCol3Name(m).ToString
            lstItem.Columns(3).HeaderText = MyCol4Name(m).ToString
            lstItem.Columns(4).HeaderText = MyCol5Name(m).ToString
            lstItem.Columns(5).HeaderText = MyCol6Name(m).ToString

        Catch
            ' Do nothing if a column does not exist. That is what this does.
        Finally
        End Try

    End Sub

    Private Sub SearchDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectedIndexChanged
        'Set the column names based on the DropDown value selected.

        SetColumns()

    End Sub

    Private Sub SearchDropDown_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectionChangeCommitted

    End Sub

    Private Sub SearchDropDown_ValueMemberChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.ValueMemberChanged

    End Sub
End Class
