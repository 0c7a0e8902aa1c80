' Merges one account record into another across an Outlook folder tree, and holds cleanup and
' registry helpers. Merge finds the kept account and clears two properties on items that share its
' key. It then deletes the account being merged away and calls RecurseMerge, which repoints every
' item in the subfolders that still carries the old key. Arguments come from myParam: index 1 is
' an entry ID, 2 a field name, 3 the kept key and 4 the key merged away. The form-level fields
' CDOFolder, oMessCol and omess are shared with the recursive walkers, and ProgramEnd ends the
' whole process.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.Office.Interop
Imports Microsoft.Win32.Registry
Imports VB = Microsoft.VisualBasic
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every subfolder of pfolder depth first and deletes each item whose AccountID equals
    ''' pNewID; the items of pfolder itself are never touched, only those of its descendants. Under
    ''' Resume Next a failing call is skipped rather than raised.
    ''' </summary>
    Public Function RecurseDelete(ByVal pNewID As String, ByRef pfolder As Object)
        On Error Resume Next
        Dim oItems, pic
        Dim ifolder As Outlook.MAPIFolder
        Dim T As Long
        Dim MessClass

        For Each pic In pfolder.Folders

            oItems = pic.Items.Restrict("[AccountID] = '" & pNewID & "'")
            If TypeName(oItems) <> "Nothing" Then

                ' Deleting from Count down to 1 keeps unvisited indexes valid. With three matches,
                ' removing item 3 leaves items 1 and 2 where they were, whereas an ascending loop
                ' would shift later items down and skip every second one.
                For T = oItems.Count To 1 Step -1
                    oItems(T).delete()
                Next
            End If

            ' Recursion happens after this folder's items are handled, so deeper folders are
            ' processed last.
            If pic.Folders.Count > 0 Then
                RecurseDelete(pNewID, pic) ' for this folder and delete subfolders and it's items
            End If
        Next
        'Clean Up
        ifolder = Nothing
        ' These are form-level fields also used by Merge and RecurseMerge, so clearing them here
        ' clears them for those methods too.
        CDOFolder = Nothing
        oMessCol = Nothing
        omess = Nothing
        pic = Nothing
        oItems = Nothing
        MessClass = Nothing
    End Function

    ''' <summary>
    ''' Precondition: myParam(3) and myParam(4) must differ. All errors are swallowed, so a failed
    ''' step simply leaves its variable unchanged.
    ''' </summary>
    Public Sub Merge()
        'IMPORTANT - IF AN ENTITY CONTAINS CUSTOM FIELDS THEN THESE FIELDS MUST BE INCLUDED IN THE UPDATE CODE
        On Error Resume Next
        'make sure that the new is not the same as the Old
        If myParam(3) = myParam(4) Then
            ' If the two keys were equal, the Find below would locate and delete the very account
            ' being kept, so the run stops here instead.
            MsgBox("You selected the same item, please select a different item to merge.", MsgBoxStyle.Critical, "JalviLin")
            ProgramEnd()
            Me.Close()
        End If
        ' First tries a direct lookup by entry ID in the host folder's store; if that fails, the
        ' value stays Nothing and the field-value search below is used.
        Dim pCurrentAccount = olapp.GetNamespace("MAPI").GetItemFromID(myParam(1), HostFolder.StoreID)
        Dim oItems As Outlook.Items
        If pCurrentAccount Is Nothing Then
            oItems = HostFolder.Items
            pCurrentAccount = oItems.Find("[" & myParam(2) & "] = '" & myParam(3) & "'")
        End If

        ' Reached when both the entry ID lookup and the Find by myParam(3) produced nothing.
        If TypeName(pCurrentAccount) = "Nothing" Then

            ProgramEnd()
            Me.Close()
            Me.Close()

        End If

        'get rid of the ids we are merging
        CDOFolder = olapp.GetNamespace("MAPI").GetFolderFromID(HostFolder.EntryID, HostFolder.StoreID)

        ' Filters on the kept account's own key value, so the loop covers the kept account plus
        ' any other item carrying the same key.
        oMessCol = CDOFolder.Items.Restrict("[" & myParam(2) & "] = '" & pCurrentAccount.userproperties(myParam(2)).value & "'")

        For Each omess As Outlook.PostItem In oMessCol
            ' DoEvents lets the form repaint between saves on large folders.
            Application.DoEvents()
            omess.UserProperties.Item("Account LocationID").Value = ""
            omess.UserProperties.Item("Account Parent").Value = ""
            omess.Save()
            System.Windows.Forms.Application.DoEvents()
        Next omess
        'After merging the items delete the unwanted dummy account
        Dim oFolder As Outlook.MAPIFolder = pCurrentAccount.parent
        ' Searches only the kept account's own folder, and Find returns the first match only, so a
        ' second item with the same old key there is not deleted.
        Dim oItem = oFolder.Items.Find("[" & myParam(2) & "] = '" & myParam(4) & "'")
        oItem.Delete()
        'replace the old items wher ever it was found into the new one
        RecurseMerge(myParam(4), CDOFolder, pCurrentAccount, myParam(2))
        'Clean Up - Oh, Lord this needs a lot more work!
        pCurrentAccount = Nothing
        oItems = Nothing
        oItem = Nothing
        MyOLItems = Nothing
        MsgBox("Merge Complete!", MsgBoxStyle.Information, "JalviLin")
        ProgramEnd()
        Me.Close()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Depth-first walk over the subfolders of pfolder that copies five properties from
    ''' pCurrentAccount onto each item whose FieldName equals pNewID. For example, an item holding
    ''' old key A7 receives the kept account's key, AccountID, name, manager and team, so it no
    ''' longer matches A7.
    ''' </summary>
    Public Function RecurseMerge(ByVal pNewID As String, ByRef pfolder As Outlook.MAPIFolder, ByRef pCurrentAccount As Object, ByVal FieldName As String)

        On Error Resume Next
        Dim ifolder, pic As Outlook.MAPIFolder
        Dim T, nFlds
        Dim MessClass

        For Each pic In pfolder.Folders
            Select Case pic.Name
                ' Items in these named folders are left alone, but their subfolders are still
                ' visited because the recursion check sits after End Select.
                Case "Drop Downs", "System Folder", "Reports", "Products"

                Case Else
                    Dim oMessCol = pic.Items.Restrict("[" & FieldName & "] = '" & pNewID & "'")
                    oMessCol.GetFirst()
                    Dim Z1 As Long, oEntry
                    ' The loop runs from Count down to 1, so items that drop out of the filtered
                    ' set after their save cannot shift indexes that have not yet been visited.
                    For Z1 = oMessCol.Count To 1 Step -1
                        Application.DoEvents()
                        oEntry = Nothing
                        oEntry = oMessCol.Item(Z1)
                        'record parent data
                        oEntry.UserProperties("AccountID").Value = pCurrentAccount.UserProperties("AccountID").Value
                        oEntry.UserProperties(FieldName).Value = pCurrentAccount.UserProperties(FieldName).Value
                        oEntry.UserProperties("Account Name").Value = pCurrentAccount.UserProperties("Account Name").Value
                        oEntry.UserProperties("Account Manager").Value = pCurrentAccount.UserProperties("Account Manager").Value
                        oEntry.UserProperties("Team").Value = pCurrentAccount.UserProperties("Team").Value
                        oEntry.save()
                    Next Z1
                    omess = Nothing
                    oMessCol = Nothing
                    oEntry = Nothing

            End Select
            ' Each level repeats the same filter with the same pNewID and source account.
            If pic.Folders.Count > 0 Then
                RecurseMerge(pNewID, pic, pCurrentAccount, FieldName)
            End If
        Next
        'Clean Up
        ifolder = Nothing
        ' Clears shared form fields; Merge has finished using CDOFolder by the time the top-level
        ' call returns.
        CDOFolder = Nothing
        oMessCol = Nothing
        ifolder = Nothing
        omess = Nothing
        pic = Nothing
        MessClass = Nothing

        T = Nothing
        nFlds = Nothing
    End Function
    Sub ExcelReport()
        On Error Resume Next
        ' Shows a notice directing users to Excel templates, then returns at once.
        MsgBox("Please use Excel Templates instead of Ad Hoc Excel Reports. Ad Hoc Excel reports have been depreciated.", vbOKOnly, "JalviLin")
        Exit Sub

        Dim rst As ADODB.Recordset, DBx2 As ADODB.Connection
        ' Explicit variables
        Dim xlApp As Excel.Application
        Dim xlWs As Excel.Worksheet
        Dim rst2 As Microsoft.Office.Interop.Access.Dao.Recordset
        'trick to get the right types
        Dim DBx As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine
        Dim DBs As Microsoft.Office.Interop.Access.Dao.Database


        DBs = DBx.OpenDatabase("C:\Users\jdoe.JALVILININC\AppData\Roaming\JalviLin\JalviLinReports.mdb")
        rst2 = DBs.OpenRecordset("Select * from [Account Profiles]")


        DBx2 = CreateObject("Adodb.connection")
        DBx2.Mode = 3
        DBx2.Open("JalviLinReports") 'open the ODBCDatabase

        rst = CreateObject("ADODB.Recordset")
        rst.CursorType = 3 'adOpenStatic
        Dim SQLStr As String = myParam(1)


        rst = New ADODB.Recordset
        MsgBox(TypeName(rst))

        With rst
            .CursorLocation = 3 'adUseClient
            .LockType = 4 'adLockBatchOptimistic
            .CursorType = 3
            .CacheSize = 30
            .Source = SQLStr
            .ActiveConnection = DBx2
            .Open(SQLStr, DBx2)
        End With


        rst.MoveLast()
        MsgBox(rst.PageCount)
        rst.MoveFirst()
        MsgBox("After rst")
        Dim cC, rC As Integer
        cC = 1
        rC = 1
        MsgBox(rst.Index.Last)
        If rst.RecordCount > 0 Then


            If Err.Number Then GoTo ErrNet

            xlApp = CreateObject("Excel.Application")
            xlApp.Workbooks.Add()
            xlApp.Visible = True

            ' Set a reference to the first WS
            xlWs = xlApp.ActiveWorkbook.Worksheets("Sheet1")

            xlWs.Activate()
            Dim fld
            For Each fld In rst.Fields

                xlWs.Cells(rC, cC).ColumnWidth = Len(fld.Name) + 5
                xlWs.Cells(rC, cC).HorizontalAlignment = 1
                xlWs.Cells(rC, cC).Font.Bold = True
                xlWs.Cells(rC, cC).Value = fld.Name
                cC = cC + 1
            Next

            If Val(Mid(xlApp.Version, 1, InStr(1, xlApp.Version, ".") - 1)) > 8 Then
                xlWs.Range("A2").CopyFromRecordset(rst)

                If Err.Number Then
                    Err.Clear()
                    Do While Not rst.EOF
                        rC = rC + 1
                        cC = 1

                        For Each fld In rst.Fields

                            If fld.Value = "" Then
                                xlWs.Cells(rC, cC).Value = ""
                            Else
                                xlWs.Cells(rC, cC).Value = fld.Value
                            End If

                            cC = cC + 1

                        Next
                        rst.MoveNext()

                    Loop
                End If
            Else
                Do While Not rst.EOF
                    rC = rC + 1
                    cC = 1

                    For Each fld In rst.Fields

                        If fld.Value = "" Then
                            xlWs.Cells(rC, cC).Value = ""
                        Else
                            xlWs.Cells(rC, cC).Value = fld.Value
                        End If

                        cC = cC + 1

                    Next
                    rst.MoveNext()

                Loop
            End If
        Else : MsgBox(" No records found, please check your query")
        End If
EndR:
        rst.Close()
        DBx2.Close()
        rst = Nothing
        DBx2 = Nothing
        xlApp = Nothing
        xlWs = Nothing

        rst.Close()
        DBx2.Close()
        rst = Nothing
        DBx2 = Nothing
        xlApp.Quit()
        xlApp = Nothing
        xlWs = Nothing
        ProgramEnd()
        Exit Sub
ErrNet:
        MsgBox(Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "JalviLin")
        Resume EndR

    End Sub
    ''' <summary>
    ''' Hides and closes the form, releases the Outlook and sobj references, forces a collection,
    ''' then End terminates the process, so no statement after a call to ProgramEnd ever runs in its
    ''' caller.
    ''' </summary>
    Public Sub ProgramEnd()
        Me.Hide()
        Me.Close()
        olapp = Nothing
        sobj = Nothing
        'Clean up
        GC.Collect()
        End
    End Sub
    ''' <summary>
    ''' Handles Outlook's Quit event, so closing Outlook also shuts this program down.
    ''' </summary>
    Private Sub olapp_Quit() Handles olapp.Quit

        ProgramEnd()
    End Sub
    ''' <summary>
    ''' CreateSubKey opens the options key, or creates it empty if it is absent. A missing UserName
    ''' value comes back as Nothing, which Convert.ToString turns into an empty string.
    ''' </summary>
    Function GetUserName() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        GetUserName = Convert.ToString(regKey.GetValue("UserName"))
        regKey.Close()
    End Function
    ''' <summary>
    ''' Maps a folder option to a registry value name. Any option other than the two listed leaves
    ''' the return value at its default of Nothing.
    ''' </summary>
    Public Function GetFolderId(FolderOption As String) As String
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim AccountProfileFolderID As String
        regKey = CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        AccountProfileFolderID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))

        Select Case FolderOption
            Case "Account Profiles"
                GetFolderId = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
            Case "System Folder"
                GetFolderId = Convert.ToString(regKey.GetValue("SystemFolderID"))

        End Select
        regKey.Close()
    End Function
    ''' <summary>
    ''' Reads the store ID from the same per-user options key used by the other helpers; a missing
    ''' value gives an empty string.
    ''' </summary>
    Function GetStoreID() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        GetStoreID = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        regKey.Close()
    End Function
End Class
