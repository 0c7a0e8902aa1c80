' Records Outlook folder views in an INI file under %APPDATA%\SalesOutlook, refreshes cached setup
' data, copies contacts into account or lead folders, removes linked and Schema tables from an
' Access database, and rewrites a date field on every item of a picked folder. CacheUpdate and the
' two view walkers report progress through the module-level MyWindow, which nothing here creates,
' while UpdateDateForAllItems uses its own local window. All routines except GenerateID run under
' On Error Resume Next, so a failing folder, item or table is skipped and processing continues.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Core
Imports System.IO
Imports System.Data.OleDb
Imports System.Data
Imports MadMilkman.Ini
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Tools.Outlook

Partial Module Mapping
    ''' <summary>
    ''' ANSI Win32 call that writes one key=value pair into a section, creating the file and section
    ''' when absent; only RecurseStuffArray uses it.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private MyWindow As frmWait


    ''' <summary>
    ''' Walks the subfolders of pFolder depth-first and adds one INI section per folder, with one
    ''' key per view that belongs to that folder alone.
    ''' </summary>
    Private Sub StuffArray(ByVal pFolder As MAPIFolder)

        Dim lfile As String
        Dim sFolder As MAPIFolder
        Dim vColIndex As Integer
        Dim mypath As String
        Dim sectionName As String

        mypath = System.Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"

        sectionName = System.Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"
        lfile = String.Format(mypath & "\SalesOutlookViews.ini")

        On Error Resume Next

        ' Appending an empty string creates the file if it is missing and leaves existing content
        ' unchanged, so the Load below has a file to read.
        Call System.IO.File.AppendAllText(lfile, "")
        For Each sFolder In pFolder.Folders

            ' The file is reloaded and saved for each subfolder, so sections written by the
            ' recursive calls survive instead of being overwritten by a stale in-memory copy.
            Dim ini As New IniFile
            Dim section As IniSection

            ' Load the INI file from disk
            ini.Load(mypath & "\SalesOutlookViews.ini")

            ' Add the folder's section
            section = ini.Sections.Add(sFolder.Name)

            MyWindow.Label1.Text = "Reading Folder Views " + sFolder.Name
            MyWindow.Label1.Refresh()


            ' Outlook view collections are 1-based.
            For vColIndex = 1 To sFolder.Views.Count
                If sFolder.Views(vColIndex).SaveOption <> OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then
                    ' InStr returns 0 when "..." is absent; for a name like "Last 7 days..." it
                    ' returns 12, so that view is skipped.
                    If InStr(1, sFolder.Views(vColIndex).Name, "...") > 0 Then Continue For
                    ' The view name serves as both key and value.
                    section.Keys.Add(sFolder.Views(vColIndex).Name, sFolder.Views(vColIndex).Name)
                End If
            Next vColIndex

            ' Save the INI file to disk
            ini.Save(mypath & "\SalesOutlookViews.ini")

            ' Recursion happens after the save, so the child walk reloads a file that already
            ' holds this folder's section.
            If sFolder.Folders.Count > 0 Then StuffArray(sFolder)

        Next sFolder
        sFolder = Nothing

    End Sub

    ''' <summary>
    ''' Same folder and view walk as StuffArray, writing each key directly through the Win32 API
    ''' instead of loading and saving the whole file.
    ''' </summary>
    Private Sub RecurseStuffArray(ByVal pFolder As MAPIFolder)

        Dim sFolder As MAPIFolder
        Dim vColIndex As Integer
        Dim retvalue As Long
        Dim mypath As String

        mypath = System.Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"

        On Error Resume Next

        For Each sFolder In pFolder.Folders


            MyWindow.Label1.Text = "Reading Folder " + sFolder.Name
            MyWindow.Label1.Refresh()


            For vColIndex = 1 To sFolder.Views.Count
                If sFolder.Views(vColIndex).SaveOption <> OlViewSaveOption.olViewSaveOptionAllFoldersOfType Then
                    If InStr(1, sFolder.Views(vColIndex).Name, "...") > 0 Then Continue For
                    ' The return value is nonzero on success but is not checked.
                    retvalue = WritePrivateProfileString(sFolder.Name, sFolder.Views(vColIndex).Name, sFolder.Views(vColIndex).Name, mypath & "\SalesOutlookViews.ini")
                End If
            Next vColIndex

            If sFolder.Folders.Count > 0 Then RecurseStuffArray(sFolder)

        Next sFolder


    End Sub

    ''' <summary>
    ''' Rebuilds the cache by loading four INI files in a fixed order, then creating categories, and
    ''' updates the progress label before each step.
    ''' </summary>
    Function CacheUpdate() As Object


        Dim mypath As String

        On Error Resume Next

        mypath = System.Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"

        MyWindow.Show()
        MyWindow.Label1.Text = "Caching SalesOutlook Items"
        MyWindow.Label1.Refresh()

        'Do setup variables
        LoadSOCacheMAPI("SOSetup.ini")
        MyWindow.Label1.Text = "Caching Folder Drop Downs"
        MyWindow.Label1.Refresh()

        LoadSOCacheMAPI("SOFolderDropDowns.ini")
        MyWindow.Label1.Text = "Caching System Folders"
        MyWindow.Label1.Refresh()

        LoadSOCacheMAPI("SOSystemFolder.ini")
        MyWindow.Label1.Text = "Caching Folder Views"
        MyWindow.Label1.Refresh()

        LoadSOCacheMAPI("SalesOutlookViews.ini")

        CreateCategories()


        MyWindow.Label1.Text = "Done"
        MyWindow.Label1.Refresh()

        MyWindow.Hide()
        ' Closing the form here means the next caller must supply a new MyWindow before using it.
        MyWindow.Close()

    End Function

    Public Function GetUserName() As String
        On Error Resume Next
        Dim mykey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key or creates it, so a missing value reaches Convert.ToString as
        ' Nothing and comes back as an empty string.
        mykey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim userValue As String = Convert.ToString(mykey.GetValue("UserName"))
        mykey.Close()
        Return userValue
    End Function

    Function GenerateID() As String

        Dim myid As Guid
        myid = Guid.NewGuid
        ' Produces the lowercase hyphenated form in braces, 38 characters, e.g.
        ' "{0f8fad5b-d9cb-469f-a165-70867728950e}".
        GenerateID = "{" & myid.ToString & "}"

    End Function
    ''' <summary>
    ''' Copies the contact, moves the copy to objDestFolder and returns the moved item; only
    ''' "Account Contacts" and "Leads" destinations receive a message class, owner fields and a new
    ''' ID.
    ''' </summary>
    Function CopyItem(ByVal objSourceFolder As MAPIFolder, ByVal objDestFolder As MAPIFolder, ByVal mycontact As ContactItem) As ContactItem

        Dim myitem As ContactItem
        Dim item As ContactItem

        On Error Resume Next
        item = CType(mycontact.Copy(), ContactItem)
        ' Move returns the item as it exists in the destination folder; all later edits apply to
        ' that returned object.
        myitem = CType(item.Move(objDestFolder), ContactItem)
        If objDestFolder.Name = "Account Contacts" Then
            myitem.MessageClass = "IPM.Contact.Account Contact"
            myitem.UserProperties.Add("Account Manager", OlUserPropertyType.olText)
            myitem.UserProperties.Add("Team", OlUserPropertyType.olText)
            myitem.UserProperties.Add("ContactID", OlUserPropertyType.olText)
            myitem.UserProperties("Account Manager").Value = GetUserName()
            myitem.UserProperties("Team").Value = GetUserName()
            myitem.UserProperties("ContactID").Value = GenerateID()
            'set the contacts customer id to the contact
            mycontact.CustomerID = myitem.UserProperties("ContactID").Value
            mycontact.Save()
            myitem.Save()

        End If
        If objDestFolder.Name = "Leads" Then
            myitem.MessageClass = "IPM.Contact.Lead"
            myitem.UserProperties.Add("Account Manager", OlUserPropertyType.olText)
            myitem.UserProperties.Add("Team", OlUserPropertyType.olText)
            myitem.UserProperties.Add("ContactID", OlUserPropertyType.olText)
            myitem.UserProperties("Account Manager").Value = GetUserName()
            myitem.UserProperties("Team").Value = GetUserName()
            myitem.UserProperties("ContactID").Value = GenerateID()
            'set the contacts customer id to the contact
            mycontact.CustomerID = myitem.UserProperties("ContactID").Value
            mycontact.Save()
            myitem.Save()

        End If

        CopyItem = myitem
        item.Close(OlInspectorClose.olDiscard)
        item = Nothing
        ' Clears any error swallowed above so the caller does not see a leftover Err value.
        Err.Clear()

        Exit Function


    End Function
    ''' <summary>
    ''' Opens the DAO database file through an ADOX catalog and deletes every linked table and every
    ''' local table whose name starts with "Schema".
    ''' </summary>
    Sub ClearLinks(ByVal pdb As Access.Dao.Database, ByVal tmploc As String)


        On Error Resume Next

        Dim i As Long
        Dim tblDef As TableDef

        cat = New ADOX.Catalog

        cat.ActiveConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pdb.Name
        ' Iterating from the last index down means a deletion never shifts tables that have not
        ' yet been visited; with five tables, i runs 4, 3, 2, 1, 0.
        For i = cat.Tables.Count - 1 To 0 Step -1
            ado_tbl = cat.Tables(i)

            If ado_tbl.Type = "LINK" Then
                cat.Tables.Delete(ado_tbl.Name)
            Else
                If ado_tbl.Type = "TABLE" Then
                    ' The six-character prefix test is case-sensitive under the default binary
                    ' comparison.
                    If Left(ado_tbl.Name, 6) = "Schema" Then
                        cat.Tables.Delete(ado_tbl.Name)

                    End If
                End If
            End If
        Next
        cat.Tables.Refresh()
        cat = Nothing
        ado_tbl = Nothing
        tblDef = Nothing

    End Sub

    ''' <summary>
    ''' Lets the user pick a folder, reopens it through an RDO session and stamps mydate onto each
    ''' item, or only onto items whose current date passes the year test when allitems is False.
    ''' </summary>
    Sub UpdateDateForAllItems(ByVal mydate As DateTime, ByVal allitems As Boolean)

        On Error Resume Next

        Dim objFolder2
        Dim objFolder1 As Folder
        Dim olitem
        Dim session
        Dim myItems
        Dim MyWindow As frmWait
        Dim i As Integer
        Dim itemIndex

        objFolder1 = Globals.SalesOutlook_AddIn.Application.Session.PickFolder

        ' PickFolder yields Nothing when the dialog is cancelled.
        If TypeName(objFolder1) = "Nothing" Then

            Exit Sub
        End If

        session = CreateObject("SalesOutlookOMG.RDOSession")
        session.Logon(, , , True, , True)

        ' EntryID and StoreID identify the same folder inside the RDO session.
        objFolder2 = session.GetFolderFromID(objFolder1.EntryID, objFolder1.StoreID)

        myItems = objFolder2.Items
        If myItems.Count = 0 Then

        Else

            MyWindow = New frmWait
            MyWindow.Label1.Text = "Updating Folder " & objFolder2.Name
            MyWindow.Show()
            MyWindow.Refresh()

            i = 1
            ' Items are processed from the last index to the first.
            For itemIndex = myItems.Count To i Step -1
                olitem = myItems.Item(itemIndex)
                ' The label shows the error text left by the previous item, and the Err.Clear that
                ' follows resets it.
                MyWindow.Label1.Text = itemIndex & " of " & myItems.Count & " " & olitem.subject & " - " & Err.Description
                MyWindow.Show()
                MyWindow.Refresh()
                Err.Clear()

                If allitems = True Then
                    Select Case objFolder2.Name
                        ' Only these folder names have their two string fields reset to
                        ' "SalesOutlook".
                        Case "SalesOutlook", "Drop Downs", "System Folder", "Reports", "Products"
                            olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0042001E") = "SalesOutlook"
                            olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x4031001E") = "SalesOutlook"


                    End Select
                    Dim myPP = olitem.userproperties.add("CreatedDate", 5)
                    ' CreatedDate receives the current date field only while it still holds
                    ' 1/1/4500, so a later run keeps the first copied value.
                    If olitem.userproperties("CreatedDate").value = #1/1/4500# Then olitem.userproperties("CreatedDate").value = olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040")
                    olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = mydate
                    olitem.Save()


                Else

                    ' Items whose date field year is 3000 or later are left untouched in this
                    ' mode.
                    If Year(olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040")) < 3000 Then
                        Select Case objFolder2.Name
                            Case "SalesOutlook", "Drop Downs", "System Folder", "Reports", "Products"
                                olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0042001E") = "SalesOutlook"
                                olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x4031001E") = "SalesOutlook"


                        End Select

                        Dim myPP = olitem.userproperties.add("CreatedDate", 5)
                        If olitem.userproperties("CreatedDate").value = #1/1/4500# Then olitem.userproperties("CreatedDate").value = olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040")
                        olitem.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = mydate
                        olitem.Save()


                    End If

                End If
            Next
        End If
        session.logoff()

        myItems = Nothing
        session = Nothing

        ' This is the local window declared above, not the module-level field.
        MyWindow.Hide()
        MyWindow.Close()

        Exit Sub

    End Sub

End Module
