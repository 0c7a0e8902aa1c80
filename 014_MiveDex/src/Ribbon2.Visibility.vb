' Ribbon callbacks for an Outlook add-in, plus a few helpers. Office passes each callback the
' control it is asking about. The visibility callbacks read that control's Context.Class to tell
' an explorer, inspector, selection or folder apart, and most then test a message class or folder
' property. Any callback that assigns nothing returns the Boolean default False. The other members
' delete a directory tree, resolve a folder path from stored registry IDs and open a modal dialog.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.IO
Imports System
Imports Microsoft.Win32
Imports MadMilkman.Ini
Imports Microsoft.Office.Interop

Partial Public Class Ribbon2
    Implements Microsoft.Office.Core.IRibbonExtensibility

    ''' <summary>
    ''' Removes the files first, then recurses into each child, then removes the now-empty
    ''' directory, because Directory.Delete without the recursive flag fails on a directory that
    ''' still has contents. A path that does not exist is left alone.
    ''' </summary>
    Friend Sub DeleteDirectory(ByVal path As String)
        If Directory.Exists(path) Then
            'Delete all files from the Directory
            For Each filename As String In Directory.GetFiles(path)
                File.Delete(filename)
            Next
            'Delete all child Directories
            For Each d As String In Directory.GetDirectories(path)
                DeleteDirectory(d)
            Next
            'Delete a Directory
            Directory.Delete(path)

        End If
    End Sub

    Public Function EditBox1_TextChanged(ByVal ribbonID As Microsoft.Office.Core.IRibbonControl)
        ' Whatever is typed, this overwrites the text of EditBox1 on Ribbon1 with the fixed value
        ' "123".
        Globals.Ribbons.Ribbon1.EditBox1.Text = "123"
    End Function

    Public Function EditBox2_TextChanged(ByVal ribbonID As Microsoft.Office.Core.IRibbonControl)

    End Function
    Public Function MyTab_GetVisible(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        ' True only for explorer windows. Inspectors and every other context get False.
        If ribbonID.Context.Class = Outlook.OlObjectClass.olExplorer Then
            MyTab_GetVisible = True
        Else
            MyTab_GetVisible = False
        End If


    End Function
    Public Function MyTab_GetVisibleEmail(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean
        ' If the item has no messageclass member, the error is skipped and the result keeps its
        ' default False.
        On Error Resume Next

        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' This is an exact comparison, so a class such as "IPM.Note.Custom" does not match
            ' here.
            If ribbonID.Context.currentitem.messageclass = "IPM.Note" Then
                MyTab_GetVisibleEmail = True
            End If
        End If



    End Function
    Public Function MyTab_GetVisiblePost(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean
        On Error Resume Next

        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' Only the first 8 characters are compared, so both "IPM.Post" and "IPM.Post.Rss" give
            ' True.
            If Mid(ribbonID.Context.currentitem.messageclass, 1, 8) = "IPM.Post" Then
                MyTab_GetVisiblePost = True
            End If
        End If



    End Function
    Public Function MyTab_GetVisibleFilter(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olFolder Then
            ' The folder name comes from the active explorer's current folder, not from the
            ' context object. The tab shows only when that name is exactly "System Folder".
            If Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder.Name = "System Folder" Then
                MyTab_GetVisibleFilter = True
            Else
                MyTab_GetVisibleFilter = False
            End If
        Else
            MyTab_GetVisibleFilter = False
        End If

    End Function
    Public Function MyTab_GetVisibleEmailBlast(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olSelection Then
            ' Or evaluates both sides, so ActiveExplorer is queried twice. The tab shows when the
            ' current folder holds contacts by default or is named "Opportunities".
            If Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder.DefaultMessageClass = "IPM.Contact" Or Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder.Name = "Opportunities" Then
                MyTab_GetVisibleEmailBlast = True
            Else
                MyTab_GetVisibleEmailBlast = False
            End If
        Else
            MyTab_GetVisibleEmailBlast = False
        End If

    End Function
    ''' <summary>
    ''' Only an inspector window showing an IPM.Note returns True. Every other path keeps the
    ''' default False.
    ''' </summary>
    Public Function MyTab_GetVisibleItem(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olExplorer Then
            MyTab_GetVisibleItem = False
        Else
            If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
                If ribbonID.Context.currentitem.messageclass = "IPM.Note" Then
                    MyTab_GetVisibleItem = True
                Else
                End If
            Else

            End If
        End If


    End Function
    Public Function MyTab_GetVisibleContact(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean
        On Error Resume Next
        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' Both custom contact classes, "Account Contact" and "Lead", enable the tab. Plain
            ' "IPM.Contact" and any other class give False.
            If ribbonID.Context.currentitem.messageclass = "IPM.Contact.Account Contact" Or ribbonID.Context.currentitem.messageclass = "IPM.Contact.Lead" Then
                MyTab_GetVisibleContact = True
            Else
                MyTab_GetVisibleContact = False
            End If
        Else

        End If

    End Function
    Public Function MyContactFolder(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean
        On Error Resume Next
        ' The control is stored in MyContactID on every call, before the context is checked.
        MyContactID = ribbonID
        If ribbonID.Context.Class = Outlook.OlObjectClass.olExplorer Then
            ' The test uses the folder's default item type, not the message class of any item. An
            ' explorer on a non-contact folder leaves the default False.
            If Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
                MyContactFolder = True
            End If
        Else
            MyContactFolder = False
        End If
    End Function

    Public Function MyTab_GetVisibleContactExplorer(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olSelection Then
            Dim oi As Outlook.ContactItem

            ' Only the first selected item (index 1) is checked. TryCast gives Nothing when
            ' that item is not a contact.
            oi = TryCast(Globals.SalesOutlook_AddIn.Application.ActiveExplorer().Selection.Item(1), Outlook.ContactItem)
            ' AndAlso stops MessageClass from being read when the cast gave Nothing. Either custom
            ' contact class then gives True.
            If oi IsNot Nothing AndAlso (oi.MessageClass = "IPM.Contact.Account Contact" Or oi.MessageClass = "IPM.Contact.Lead") Then
                MyTab_GetVisibleContactExplorer = True
            Else
                MyTab_GetVisibleContactExplorer = False
            End If
        Else

        End If

    End Function
    Public Function MyTab_GetVisiblePersonalContactExplorer(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olSelection Then
            Dim oi As Outlook.ContactItem

            oi = TryCast(Globals.SalesOutlook_AddIn.Application.ActiveExplorer().Selection.Item(1), Outlook.ContactItem)
            ' Only a plain "IPM.Contact" with an empty CustomerID gives True. A plain contact
            ' whose CustomerID is filled falls through to the default False.
            If oi IsNot Nothing AndAlso oi.MessageClass = "IPM.Contact" Then
                If oi.CustomerID = "" Then
                    MyTab_GetVisiblePersonalContactExplorer = True
                End If
            Else
                MyTab_GetVisiblePersonalContactExplorer = False
            End If
        Else

        End If

    End Function
    Public Function MyTab_GetVisibleCall(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' Unlike MyTab_GetVisibleContact, only "Account Contact" enables this tab, so a "Lead"
            ' item gives False.
            If ribbonID.Context.currentitem.messageclass = "IPM.Contact.Account Contact" Then
                MyTab_GetVisibleCall = True
            Else
                MyTab_GetVisibleCall = False
            End If
        Else

        End If

    End Function
    Public Function MyTab_GetVisibleAppt(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' This is an exact match, so a subclass such as "IPM.Appointment.X" gives False.
            If ribbonID.Context.currentitem.messageclass = "IPM.Appointment" Then
                MyTab_GetVisibleAppt = True
            Else
                MyTab_GetVisibleAppt = False
            End If
        Else

        End If

    End Function
    Public Function MyTab_GetVisibleTask(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' This is an exact match on the task class, so subclasses do not qualify.
            If ribbonID.Context.currentitem.messageclass = "IPM.Task" Then
                MyTab_GetVisibleTask = True
            Else
                MyTab_GetVisibleTask = False
            End If
        Else

        End If

    End Function
    Public Function MyTab_GetVisiblePersonalContact(ByRef ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean

        If ribbonID.Context.Class = Outlook.OlObjectClass.olInspector Then
            ' This mirrors the explorer version but reads the open item late-bound. A plain
            ' contact whose customerid is filled returns the default False.
            If ribbonID.Context.currentitem.messageclass = "IPM.Contact" Then
                If ribbonID.Context.currentitem.customerid = "" Then
                    MyTab_GetVisiblePersonalContact = True
                End If
            Else
                MyTab_GetVisiblePersonalContact = False
            End If
        Else
        End If

    End Function
    Public Function MyBackstageTab_GetVisible(ByVal ribbonID As Microsoft.Office.Core.IRibbonControl) As Boolean
        Dim sContext As String

        sContext = ""
        ' The backstage tab is shown only for explorer windows.
        If ribbonID.Context.Class = Outlook.OlObjectClass.olExplorer Then
            MyBackstageTab_GetVisible = True
        Else
            MyBackstageTab_GetVisible = False
        End If


    End Function
    Function getfolder(ByVal myfolder As String) As Outlook.Folder
        Dim Sections As Array
        Dim iPosition As Integer
        ' Split on "\" turns a path like "Accounts\Leads" into {"Accounts", "Leads"}, one segment
        ' per folder level.
        Sections = Split(myfolder, "\")
        iPosition = 0
        Dim regKey As RegistryKey
        Dim PropNum As String
        Dim PropNam As String
        ' CreateSubKey opens the key, or creates it if absent, so the GetValue calls below have a
        ' key to read.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        PropNum = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        PropNam = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        regKey.Close()
        ' Error skipping starts only here, so a failure in the registry reads above still raises.
        On Error Resume Next
        ' The two registry values are passed as the entry ID and the store ID. The walk starts
        ' from the parent of that folder.
        Dim oFolder As Outlook.MAPIFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(PropNum, PropNam)
        oFolder = oFolder.Parent
        getfolder = oFolder
        ' Each segment descends one level. For "Accounts\Leads", UBound is 1, so the result is
        ' parent.Folders("Accounts").Folders("Leads"). If a lookup fails, its assignment is
        ' skipped and the last folder found is kept.
        For iPosition = 0 To UBound(Sections, 1)
            getfolder = CType(getfolder.Folders(Sections(iPosition)), Outlook.Folder)
        Next
        Return getfolder
    End Function
    Function EmailBLast(ByVal ribbonID As Microsoft.Office.Core.IRibbonControl)
        On Error Resume Next
        ' ShowDialog blocks until the form closes. A form shown this way is not disposed
        ' automatically, so Dispose is called once it returns.
        Dim myform As New EmailBlast
        myform.ShowDialog()
        myform.Dispose()
    End Function


End Class
