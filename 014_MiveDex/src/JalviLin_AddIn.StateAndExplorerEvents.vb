Imports Redemption
Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Partial Public Class SalesOutlook_AddIn

    Public SetDatabase As Boolean = True
    Public MyRibbon As New Ribbon2
    Public IsKeyValid As Boolean = False
    Public Event SyncEnd()
    Dim myform As New frmWait
    Public PersonalContactUpdated As Boolean = False
    Public AccountContactUpdated As Boolean = False
    Public formopen As Boolean = False
    Public ContactSyncCopy As Integer = 0
    Public CurrentTaskID As String = ""
    Public CurrentApptID As String = ""
    Public SaveAttachmentsToOneDrive As String = "0"
    Public OneDrivePath As String = ""
    Dim OneDriveIsLoaded As Boolean = False
    Public messageid As String = ""
    Dim whoami As String
    Public GlobalTask As Boolean
    Public GlobalCalendar As Boolean
    Public NoGCNeeded As Integer
    Dim CurrentTaskSec As Integer
    Dim CurrentTaskMin As Integer
    Dim CurrentTaskHour As Integer
    Dim CurrentTaskSubject As String
    Dim CurrentApptMin As Integer
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

#Region "Events"

    Private Sub goAlternateInbox_ItemChange(ByVal Item As Object) Handles goAlternateInbox.ItemChange

        On Error Resume Next

        Dim myString As String
        Dim myStart As Integer
        Dim myEnd As Integer
        Dim myBound1 As Integer
        Dim myBound2 As Integer
        Dim mystart2 As Integer
        Dim myend2 As Integer


        Dim KeyOne As String
        Dim Keytwo As String
        Dim Keythree As String
        Dim keyfour As String
        Dim UserProperties As Object
        Dim CellTree As Object
        Dim MyBody As String
        Dim keyfive As String
        Dim keysix As String
        Dim mystart3 As Integer
        Dim myend3 As Integer
        Dim RootFolder As Outlook.Folder
        Dim filter As String
        Dim objNote As Object

        Dim path As String
        Dim logFile As String
        path = String.Format("{0}\JalviLin", System.Environment.GetEnvironmentVariable("APPDATA"))
        logFile = String.Format(path & "\JalviLin-ItemChange.log")
        Kill(logFile)
        File.AppendAllText(logFile, $"Alternate Inbox Log Started-- {Date.Now}{Environment.NewLine}")
        If Item.MessageClass = "IPM.Note" And Item.UnRead = False Then

            ' Check the registry for use Importance or Flagged status when pinning a note

            Dim MyImportance As String = ""
            Dim MyKey As Microsoft.Win32.RegistryKey
            MyKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            MyImportance = Convert.ToString(MyKey.GetValue("UseImportance"))

            If MyImportance <> "1" Then
                If Item.Sensitivity = Outlook.OlSensitivity.olNormal Then
                    MyRibbon.AutomaticCreateNote(Item)
                End If
            ElseIf Item.Sensitivity = Outlook.OlSensitivity.olNormal And Item.Importance = Outlook.OlImportance.olImportanceNormal Then
                MyRibbon.AutomaticCreateNote(Item)
            End If

            Dim AccountProfileFolderID As String = Convert.ToString(MyKey.GetValue("AccountProfileFolderID"))
            Dim JalviLinStoreID As String = Convert.ToString(MyKey.GetValue("JalviLinStoreID"))


            RootFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileFolderID, JalviLinStoreID)

            If Mid(Item.Subject, 1, 21) = "LICENSE: JalviLin" Then
                MyBody = Item.Body
                myStart = InStr(1, MyBody, "Customer Name")
                myStart = InStr(myStart, MyBody, ":")
                myEnd = InStr(myStart + 1, MyBody, vbCr)

                myBound1 = InStr(1, MyBody, "License Key")
                myBound1 = InStr(myBound1, MyBody, ":")
                myBound2 = InStr(myBound1 + 1, MyBody, "-")
                mystart2 = myBound2
                myend2 = InStr(mystart2 + 1, MyBody, vbCr)

                mystart3 = InStr(1, MyBody, "Number of users")
                mystart3 = InStr(mystart3, MyBody, ":")
                myend3 = InStr(mystart3 + 1, MyBody, vbCr)

                Dim mystart4 As Integer = InStr(1, MyBody, "64 License Key")
                mystart4 = InStr(mystart4, MyBody, ":")
                Dim myend4 As Integer = InStr(mystart4 + 1, MyBody, vbCr)

                Dim mystart6 As Integer = InStr(1, MyBody, "Expiration Date")
                mystart6 = InStr(mystart6, MyBody, ":")
                Dim myend6 As Integer = InStr(mystart6 + 1, MyBody, vbCr)


                KeyOne = Mid(MyBody, myStart + 1, myEnd - myStart - 1)
                Keytwo = Mid(MyBody, myBound1 + 1, myBound2 - myBound1 - 1)
                Keythree = Mid(MyBody, mystart2 + 1, myend2 - mystart2 - 1)
                keyfour = Mid(MyBody, mystart3 + 1, myend3 - mystart3 - 1)
                keyfive = Mid(MyBody, mystart4 + 1, myend4 - mystart4 - 1)
                keysix = Mid(MyBody, mystart6 + 1, myend6 - mystart6 - 1)

                CellTree = RootFolder.Parent

                filter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/proptag/0x001a001e" & Chr(34) & " = 'IPM.Post.JalviLinSetup'"

                UserProperties = CellTree.Items.Restrict(filter)
                If TypeName(UserProperties) = "Nothing" Then Exit Sub
                If UserProperties.Count > 0 And KeyOne <> "" Then

                    objNote = UserProperties(1)
                    If Trim(objNote.UserProperties("Account Name").value) = Trim(KeyOne) Then
                        objNote.UserProperties("Account Name").value = Trim(KeyOne)
                        objNote.UserProperties("License Key 1").value = Trim(Keytwo)
                        objNote.UserProperties("License Key 2").value = Trim(Keythree)
                        objNote.UserProperties("Number of users").value = Trim(keyfour)
                        objNote.UserProperties("License Key Web1").value = Trim(keyfive)
                        objNote.UserProperties("License Key Web2").value = Trim(keysix)
                        objNote.Save()
                    End If
                    If Trim(objNote.UserProperties("Account Name").value) = "JalviLin Demo" Then
                        objNote.UserProperties("Account Name").value = Trim(KeyOne)
                        objNote.UserProperties("License Key 1").value = Trim(Keytwo)
                        objNote.UserProperties("License Key 2").value = Trim(Keythree)
                        objNote.UserProperties("Number of users").value = Trim(keyfour)
                        objNote.UserProperties("License Key Web1").value = Trim(keyfive)
                        objNote.UserProperties("License Key Web2").value = Trim(keysix)
                        objNote.Save()
                        objNote.close()
                    End If
                End If

                Dim MSG As Outlook.MailItem

                MSG = Globals.JalviLin_AddIn.Application.CreateItem(Outlook.OlItemType.olMailItem)
                MSG.Subject = KeyOne & " License key updated"
                MSG.Body = Item.htmlbody
                MSG.To = "License@licensing.example"
                MSG.Send()
                MSG.Close(Outlook.OlInspectorClose.olDiscard)
                MSG = Nothing
                formopen = False
                UserProperties.close(1)
                CellTree = Nothing
                UserProperties = Nothing
                objNote = Nothing
                If TypeName(UserProperties) <> "Nothing" Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objNote)

                Exit Sub
            End If
        End If

    End Sub

    Public Sub UpdateDate(ByVal myitem As Object)
        On Error Resume Next

        Dim rdoApp As RDOSession = CreateObject("JalviLinOMG.RDOSession")
        rdoApp.Logon(, , , True, , True)

        Dim rdoItem As Object

        Select Case myitem.messageclass
            'handle IPM.Contact.Account Contact
            Case "IPM.Contact.Account Contact"
                Dim myrdoaccount As RDOContactItem = CObj(rdoApp)

        End Select
        With rdoItem
            .item = myitem
            .Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/4501#
            .Save()

        End With
        rdoApp.Logoff()
        rdoItem = Nothing
        rdoApp = Nothing

    End Sub

    Private Function GetCompanyName() As String
        'Using the name of the company in INI file, prefix the subject
        Dim st As New System.Text.StringBuilder(300)

        Dim ConfigFilePath = String.Format("{0}\SalesOutlook", System.Environment.GetEnvironmentVariable("APPDATA"))

        'Get the company name
        GetPrivateProfileString("SalesOutlookSetup Form", "Account Name", "", st, st.Capacity, ConfigFilePath & "\SOSetup.ini")
        Return st.ToString()

    End Function

    Private Sub goSentItems_ItemChange(ByVal Item As Object) Handles goSentItems.ItemChange

    End Sub

    Private Sub Application_BeforeFolderSharingDialog(FolderToShare As Microsoft.Office.Interop.Outlook.MAPIFolder, ByRef Cancel As Boolean) Handles Application.BeforeFolderSharingDialog

    End Sub

    Private Sub explorers_NewExplorer(ByVal Explorer As Outlook.Explorer) Handles explorers.NewExplorer

    End Sub

    Private Sub CurrentExplorer_FolderSwitch() Handles CurrentExplorer.FolderSwitch
        On Error Resume Next

        Mapping.MyContactUI.InvalidateControl(Mapping.MyContactID.Id)
    End Sub

    Private Sub AddfiltertoFolder(ByVal currentexplorer As Outlook.Explorer)

        Dim currentfolder As String = currentexplorer.CurrentFolder.Name
        If currentfolder = "Account Profiles" Then
            Dim filter As String
            Dim view As Outlook.View = Nothing
            Dim xml As New System.Xml.XmlDocument()
            Dim filters As System.Xml.XmlNodeList
            Dim views As System.Xml.XmlNodeList

            Dim userkey As Microsoft.Win32.RegistryKey

            '*** take the list of accounts and add a filter based on the account manager

            userkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            If TypeName(Hostfolder) = "Nothing" Then
                Dim AccountProfileFolderID As String = Convert.ToString(userkey.GetValue("AccountProfileFolderID"))
                Dim JalviLinStoreID As String = Convert.ToString(userkey.GetValue("JalviLinStoreID"))

                Hostfolder = Application.Session.GetFolderFromID(AccountProfileFolderID, JalviLinStoreID)
            End If

            Dim myitem As Outlook.PostItem = Hostfolder.Folders("Drop Downs").Items.Find("[Subject] = 'Filter'")

            If TypeName(myitem) <> "Nothing" Then
                'check the folder user against the user name
                whoami = Convert.ToString(userkey.GetValue("UserName"))


                If InStr(myitem.Body, whoami) > 0 Then

                    filter = Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager" & Chr(34) & " = '" & whoami.Replace("'", "''") & "'"
                    'first see if there is already a filter.

                    If Not currentexplorer Is Nothing Then
                        view = currentexplorer.CurrentView
                        If Not view Is Nothing Then
                            Try
                                xml.LoadXml(view.XML)
                                filters = xml.GetElementsByTagName("filter")
                                If filters.Count > 0 Then
                                    For filterlist As Integer = 0 To filters.Count - 1
                                        Dim myfilter As System.Xml.XmlNode = filters(filterlist)
                                        Dim nofilter As Boolean = True
                                        If myfilter.HasChildNodes Then
                                            For nodecount As Integer = myfilter.ChildNodes.Count - 1 To 0 Step -1
                                                If InStr(myfilter.ChildNodes(nodecount).InnerText, filter) > 0 Then
                                                    nofilter = False
                                                    Exit For
                                                End If
                                            Next
                                            If nofilter Then
                                                myfilter = filters(0)
                                                myfilter.AppendChild(xml.CreateTextNode(" AND " & filter))
                                            End If
                                        Else
                                            myfilter = filters(0)
                                            myfilter.AppendChild(xml.CreateTextNode(filter))
                                        End If
                                    Next
                                Else
                                    views = xml.GetElementsByTagName("view")
                                    If Not views Is Nothing Then
                                        Dim xmlviewnode As System.Xml.XmlNode
                                        xmlviewnode = views(0)
                                        Dim element As System.Xml.XmlElement
                                        element = xml.CreateElement("filter")
                                        xmlviewnode.AppendChild(element)
                                        element.AppendChild(xml.CreateTextNode(filter))
                                    End If

                                End If


                                view.XML = xml.InnerXml
                                view.Apply()

                            Finally
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(view)
                            End Try
                        End If

                    End If
                End If


            End If

        End If

    End Sub


    Private Sub CurrentExplorer_ViewSwitch() Handles CurrentExplorer.ViewSwitch

    End Sub

    Private Sub mySync_SyncEnd() Handles mySync.SyncEnd


    End Sub
#End Region

End Class
