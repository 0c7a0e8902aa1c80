' Holds add-in level state and helpers that query the remote service through Proxy.ClientProxy.
' explorerWrappersValue is the list that each ExplorerWrapper checks before it adds a side panel.
' GetMyEntry looks up the current Outlook user by name and stores the matching record fragment
' under ObjectEntryID in HKCU, which MyUserControl reads when it loads. OpenPipelineRecordList
' parses feed XML already held in strXMLSearchResults into a ListView, using the same row layout
' as LoadViews.
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Microsoft.Office.Tools.Ribbon
Imports Outlook = Microsoft.Office.Interop.Outlook


Partial Public Class ThisAddIn

#Region "Declarations"
    Dim WithEvents olInspector As Outlook.Inspector
    Dim WithEvents miInspNewItem As Outlook.Inspectors
    Dim iResponse As Integer
    Dim Inspector As Outlook.Inspector
    Dim WithEvents contactItem As Outlook.ContactItem
    Dim sSalesForce_BaseURI As String
    Dim sHttpBase As String
    Dim sMyName As String
    Dim sMyEmail As String
    Dim sEntryMajor As String
    Dim sEmailNavigator As String
    Dim bIsRibbonXLoaded As Boolean
    Dim strXMLSearchResults As String
    Public bReply As Boolean
    Dim bAvailable As Boolean
    Dim bAvailableKey As String
    Dim bAvailableKeyReal As Boolean
    Dim xnsAssemblyNamespace As XmlNamespaceManager
    Dim doc As XmlDocument
    ''' <summary>
    ''' ExplorerWrapper's constructor creates a task pane only when this list is non-empty at that
    ''' moment.
    ''' </summary>
    Public explorerWrappersValue As New List(Of ExplorerWrapper)
#End Region

#Region "AddIn Start"
    Private Sub ThisAddIn_Startup() Handles Me.Startup

        ' bReply is public and starts each session as False.
        bReply = False

    End Sub
#End Region

#Region "GetMyEntry"
    ''' <summary>
    ''' Resolves the current user's name and address, queries the service by owner name, and returns
    ''' the last matching entry's id fragment, or "" when there is none.
    ''' </summary>
    Private Function GetMyEntry() As String

        Dim clientProxyMe As New Proxy.ClientProxy
        Dim currentApplication As Outlook.Application
        currentApplication = Globals.ThisAddIn.Application
        Dim [NameSpace] As Outlook.NameSpace
        ' "MAPI" is the only namespace type that Outlook's GetNamespace accepts.
        [NameSpace] = currentApplication.GetNamespace("MAPI")
        Dim CurrentUser As Outlook.AddressEntry
        CurrentUser = [NameSpace].CurrentUser.AddressEntry
        sMyName = CurrentUser.Name
        sMyEmail = CurrentUser.Address

        ' Single quotes are doubled for the query literal, so the name O'Neil is sent as
        ' 'O''Neil'.
        Dim resultsMe As String = clientProxyMe.open("all?$filter=OwnerFull/Name eq '" & sMyName.Replace("'", "''") & "'", "application/atom+xml")

        doc = New XmlDocument
        doc.LoadXml(resultsMe)
        Dim xnResults As XmlNode
        xnResults = doc.SelectSingleNode("/*[local-name()='feed']")
        ' Starts as "", so a feed without entries returns "" and shows no message.
        GetMyEntry = ""

        If xnResults IsNot Nothing Then

            For Each childNode As XmlNode In xnResults.ChildNodes

                If childNode.Name = "entry" Then

                    For Each xnEntry As XmlNode In childNode.ChildNodes
                        If xnEntry.Name = "id" Then
                            ' Takes 18 characters starting at index 42, so the id must be at least
                            ' 60 characters long or Substring throws; with several entries each
                            ' one overwrites the last, and the final entry wins.
                            sEntryMajor = xnEntry.InnerText.Substring(42, 18)
                            GetMyEntry = sEntryMajor
                            ' Persisted so that MyUserControl_Load can read it back as
                            ' ObjectEntryID.
                            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "ObjectEntryID", sEntryMajor, RegistryValueKind.String)
                        End If

                    Next

                End If

            Next

        Else
            ' Shown only when the root element is not a feed; an empty feed skips this message.
            MessageBox.Show("No Account or Contact Record associated with " + sMyName + ". Please create a Record in SalesForce.com for yourself first.", "Account Not Found", MessageBoxButtons.OK, MessageBoxIcon.Information)

            GetMyEntry = ""
        End If

        Return GetMyEntry
    End Function
#End Region

#Region "Data Access Proxy"

    ''' <summary>
    ''' Rebuilds the given ListView from strXMLSearchResults, which must already hold well-formed
    ''' XML, because LoadXml here has no Try around it.
    ''' </summary>
    Private Sub OpenPipelineRecordList(ByVal varNoteType As Object, ByVal pipelineView As ListView, ByVal searchType As String, ByVal objectEntryID As String, ByVal recipientType As String)
        Dim currentApplication As Outlook.Application
        currentApplication = Globals.ThisAddIn.Application

        'set the NoteType Lookupfield
        Dim objectTypeColumn As String
        objectTypeColumn = "Contact"


        setNoteLookupType(objectTypeColumn)

        ' searchType is overwritten with "Contact" whatever the caller passed, so setSearchType
        ' and setShortSubjectLine both receive "Contact".
        searchType = objectTypeColumn
        setSearchType(searchType)


        ''-----convert to xml format and put values into dataviews: start

        doc = New XmlDocument

        doc.LoadXml(strXMLSearchResults)

        ' Existing rows are removed, so each call replaces the list rather than adding to it.
        pipelineView.Items.Clear()

            Dim ResultsCount As Boolean = False
            Dim xnResults As XmlNode


        xnResults = doc.SelectSingleNode("/*[local-name()='feed']")


        If xnResults IsNot Nothing Then

            For Each currentChildnode As XmlNode In xnResults.ChildNodes
                If currentChildnode.Name = "entry" Then

                    ResultsCount = False

                    For Each currentEntryNode As XmlNode In currentChildnode.ChildNodes

                        If currentEntryNode.Name = "id" Then

                            Dim News As String = currentEntryNode.InnerText



                            ' An id ending in "(abc)" gives BaseId(1) = "abc", which is later
                            ' stored as the row tooltip.
                            Dim BaseId() As String = News.Split(New Char() {"("c, ")"c})

                            Dim listItem As New ListViewItem()



                                Dim subItem2 As New ListViewItem.ListViewSubItem()
                                subItem2.Text = setShortSubjectLine(searchType)

                                listItem.SubItems.Add(subItem2)



                                For Each childNode As XmlNode In New XmlNode() {currentChildnode}

                                    If childNode.Name = "entry" Then

                                        For Each xnEntry As XmlNode In childNode.ChildNodes
                                            If xnEntry.Name = "content" Then

                                                For Each xnContent As XmlNode In xnEntry.ChildNodes
                                                    If xnContent.Name = "m:properties" Then

                                                        For Each xnProperties As XmlNode In xnContent.ChildNodes
                                                            If xnProperties.Name = "d:SubjectLine" Then

                                                                Dim subItem3 As New ListViewItem.ListViewSubItem()

                                                                Dim NewSubj As String = xnProperties.InnerText
                                                                subItem3.Text = NewSubj

                                                                listItem.SubItems.Add(subItem3)

                                                            ElseIf xnProperties.Name = "d:ActivityDate" Then

                                                                ' Culture-aware VB conversion; text that cannot be
                                                                ' parsed as a date throws out of this method.
                                                                Dim NewDate As DateTime = xnProperties.InnerText

                                                                Dim subItem5 As New ListViewItem.ListViewSubItem()
                                                                subItem5.Text = NewDate

                                                                listItem.SubItems.Add(subItem5)

                                                                Dim NoteIdentity As String = BaseId(1)

                                                                listItem.ToolTipText = NoteIdentity

                                                            End If
                                                        Next

                                                    End If
                                                Next

                                            End If
                                        Next

                                    End If

                                Next


                                ' One row is added for each id element, whether or not any
                                ' properties matched.
                                pipelineView.Items.Add(listItem)



                        End If

                    Next


                End If


            Next


        End If


    End Sub

#End Region


    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown

    End Sub

End Class
