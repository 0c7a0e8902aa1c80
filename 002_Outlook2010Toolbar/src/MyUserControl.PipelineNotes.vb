' Fills the PipelineView list with note rows linked to the contact selected in the active Outlook
' explorer. On load the control checks an availability flag in the registry, caches identity,
' endpoint and address settings from HKCU, and then calls LoadViews. LoadViews sets up the
' columns, reads the single selected item, builds a query filter from the contact's EntryID, and
' sends it through Proxy.ClientProxy.open. It then parses the returned feed into rows whose
' tooltip carries the note identifier. Column clicks flip the sort direction, and activating a row
' rebuilds an entry ID from its tooltip and displays that item.
Imports System.Text.UTF8Encoding
Imports System.Net.Mail
Imports System.Xml
Imports Outlook = Microsoft.Office.Interop.Outlook



Partial Public Class MyUserControl

#Region "Declarations"
    Dim Inspector As Outlook.Inspector
    Dim WithEvents contactItem As Outlook.ContactItem
    Dim WithEvents contactItemName As Outlook.ContactItem
    Dim WithEvents SelObject As Outlook.Selection
    Dim WithEvents olItems As Outlook.Items
    Dim WithEvents label As Label
    Dim WithEvents ViewItem As System.Windows.Forms.Form

    Public m_objselection As Outlook.Selection

    Dim sItemBody As String
    Dim sMyNameXAP As String
    Dim sMyEmailXAP As String
    Dim sEntryMajorObject As String
    Dim sHttpBaseX As String
    Dim sHttpBaseObject As String
    Dim xmlParaObject As String
    Dim xmlToObject As String
    Dim xmlCCObject As String
    Dim xmlBTamanhoDoObject As String
    Dim xmlParaImageObject As String
    Dim xmlParaImageMenuObject As String
    Dim bAvailableKey As String
    Dim bAvailableKeyReal As Boolean
    Dim bAvailable As Boolean
    Dim testeMsg As String

    Dim fullTeste As Boolean
    Dim bEnabledItems As Boolean
    Dim iNoteType As String

    Dim doc As System.Xml.XmlDocument

    Dim appliedColor As Drawing.Font
    Dim CurItem As String

    Dim RegLocal As String = "SOFTWARE\SalesOutlook"
    Dim RegLocalX As String = "SOFTWARE\\Microsoft\\Office\\14.0\\Outlook\\Options"
    Dim RegLocalM As String = "SOFTWARE\Microsoft\Office\14.0"

    Dim Arraynvrml As Array

    ''' <summary>
    ''' Win32 region functions: CreateRoundRectRgn builds a rounded-rectangle region handle, and
    ''' SetWindowRgn applies a region to a window handle.
    ''' </summary>
    Private Declare Auto Function CreateRoundRectRgn Lib "gdi32.dll" (ByVal nLeftRect As Integer, ByVal nTopRect As Integer, ByVal nRightRect As Integer, ByVal nBottomRect As Integer, ByVal nWidthEllipse As Integer, ByVal nHeightEllipse As Integer) As IntPtr
    Declare Function SetWindowRgn Lib "user32.dll" (ByVal hWnd As System.IntPtr, ByVal hRgn As System.IntPtr, ByVal bRedraw As Boolean) As Integer
    Dim ListViewRegion As IntPtr

#End Region

#Region "Form Load"
    ''' <summary>
    ''' Every exception in the load is swallowed, so a failing registry read, decryption or
    ''' LoadViews call leaves the panel empty with no message.
    ''' </summary>
    Private Sub MyUserControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            bAvailable = True
            bAvailableKey = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "AvailableKey", "Null")

            ' A missing value returns the default "Null", which has the same four characters as
            ' "True", so neither is decrypted and the panel stays available; only a longer stored
            ' value goes through decryption.
            If (bAvailableKey.Length > "True".Length) Then
                ' Decrypted text "False" turns the panel off; text that VB cannot convert to
                ' Boolean throws, and the outer Catch ends the load.
                bAvailableKeyReal = CType(PipelineRijndael.Decrypt(bAvailableKey, "<encryption-key>", System.Security.Cryptography.CipherMode.CBC, "<encryption-salt>"), Boolean)


                If (bAvailableKeyReal = False) Then
                    bAvailable = False
                Else
                    bAvailable = True
                End If

            End If

            ' Only an unavailable state stops the load here, before any settings are read or
            ' LoadViews runs.
            If Not (bAvailable = False) Then

            Else
                Exit Sub

            End If
            sMyNameXAP = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "MyName", "Null")

            sMyEmailXAP = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "MyEmail", "Null")

            sEntryMajorObject = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "ObjectEntryID", "Null")

            sHttpBaseX = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "HttpBase", "Null")

            ' Each setting falls back to the literal "Null" when missing, so with neither value
            ' stored this becomes "NullNull".
            sHttpBaseObject = sHttpBaseX & sEntryMajorObject


            xmlParaObject = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "ParaField", "Null")

            xmlToObject = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "ToField", "Null")

            xmlCCObject = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "CCField", "Null")

            ' With ToField "a@x" and CCField "b@y" this gives "a@x;b@y"; with neither stored it
            ' gives "Null;Null".
            xmlBTamanhoDoObject = xmlToObject & ";" & xmlCCObject

            Me.LoadViews(sEntryMajorObject)

        Catch ex As Exception


        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Any exception in here, whether from the selection, the proxy call, XML parsing or a
    ''' conversion, ends in the "No results found." message box.
    ''' </summary>
    Public Sub LoadViews(ByVal sEntryMajorObject As String)

        Try

            PipelineView.View = Windows.Forms.View.Details
            PipelineView.SmallImageList = PanelImage
            PipelineView.FullRowSelect = True
            PipelineView.GridLines = True
            PipelineView.MultiSelect = False
            PipelineView.HeaderStyle = ColumnHeaderStyle.Clickable
            PipelineView.ShowItemToolTips = True
            Me.PipelineView.Columns.Clear()

            ' Row text (sub-item 0) is never set, so the first column stays blank; added sub-items
            ' fill the Subject column, then the Activity column, and any further sub-item has no
            ' header to show under.
            Me.PipelineView.Columns.Add("", -2, HorizontalAlignment.Left)
            Me.PipelineView.Columns(0).TextAlign = "4"
            Me.PipelineView.Columns(0).Width = 60
            Me.PipelineView.Columns.Add("Subject", 140, HorizontalAlignment.Left)
            Me.PipelineView.Columns(1).TextAlign = "4"
            Me.PipelineView.Columns.Add("Activity", 135, HorizontalAlignment.Left)
            Me.PipelineView.Columns(2).TextAlign = "4"

            Dim currentApplication As Outlook.Application
            currentApplication = Globals.ThisAddIn.Application
            Dim activeExplorer As Outlook.Explorer
            activeExplorer = currentApplication.ActiveExplorer()
            Dim selection As Outlook.Selection
            selection = activeExplorer.Selection

            ' Only a single selection is handled; zero or several selected items leave the list as
            ' it is.
            If selection.Count = 0 Then

            ElseIf selection.Count = 1 Then

                Dim MainselObject As Object = selection.Item(1)


                ' The late-bound MessageClass must equal "IPM.Contact" exactly; other classes,
                ' including derived ones such as "IPM.Contact.X", add no rows.
                Select Case MainselObject.MessageClass
                    Case "IPM.Contact"
                        Dim contact As Outlook.ContactItem = selection.Item(1)

                        Dim selentry As Object = contact.EntryID
                        Dim doNotAddResults As String = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SalesOutlook", "DoNotAddResults", "Null")
                        Dim searchString As String
                        Dim searchType As String

                        Dim processedID As String
                        ' This drops the first nine characters of the EntryID, so a 20-character
                        ' ID keeps its last 11 characters.
                        processedID = selentry.Remove(0, 9)

                        Dim recipientType As String
                        recipientType = "BuyingCenter"

                        Dim objectTypeColumn As String
                        objectTypeColumn = "Contact"
                        setNoteLookupType(objectTypeColumn)

                        searchType = objectTypeColumn
                        setSearchType(searchType)
                        ' With a processedID of "abc" this builds "all?$filter=ContactId/Id eq
                        ' (guid'abc')".
                        searchString = "all?$filter=" & objectTypeColumn & "Id/Id eq (guid'" & processedID & "')"

                        Dim clientProxyNameAccount As New Proxy.ClientProxy
                        Dim resultsNameAccount As String = clientProxyNameAccount.open(searchString)

                        Dim ResultsCount As Boolean = False
                        doc = New XmlDocument
                        ' LoadXml throws unless the proxy returned well-formed XML, which sends
                        ' control to the Catch and its message box.
                        doc.LoadXml(resultsNameAccount)
                        Dim xnResults As XmlNode
                        ' The root element named feed is matched in any namespace. Otherwise no
                        ' rows are added.
                        xnResults = doc.SelectSingleNode("/*[local-name()='feed']")

                        If (xnResults IsNot Nothing) Then

                                ' For every "id" child of an entry a new row is built, and then
                                ' the single-element loop below walks that same entry to find
                                ' content and m:properties. Names are compared with their
                                ' prefixes, so other prefixes leave the row with only its first
                                ' sub-item.
                                For Each currentChildnode As XmlNode In xnResults.ChildNodes
                                    If currentChildnode.Name = "entry" Then
                                        doNotAddResults = True
                                        ResultsCount = False
                                        For Each currentEntryNode As XmlNode In currentChildnode.ChildNodes

                                            If currentEntryNode.Name = "id" Then
                                                Dim News As String = currentEntryNode.InnerText

                                                ' An id ending in "Notes(abc)" splits into
                                                ' "...Notes", "abc" and "", so BaseId(1) is the text
                                                ' inside the first parentheses; an id without "("
                                                ' leaves one element, and BaseId(1) throws.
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
                                                                                ' VB converts the text using the current culture;
                                                                                ' text it cannot parse throws, and the Catch shows
                                                                                ' its message.
                                                                                Dim NewDate As DateTime = xnProperties.InnerText
                                                                                Dim subItem5 As New ListViewItem.ListViewSubItem()
                                                                                subItem5.Text = NewDate
                                                                                listItem.SubItems.Add(subItem5)

                                                                                ' The tooltip is set only when an ActivityDate
                                                                                ' property is present, and Pipeline_ItemActivate
                                                                                ' builds the entry ID to open from it.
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

                                                ' A row is added for each id element even when none
                                                ' of its properties matched.
                                                PipelineView.Items.Add(listItem)
                                            End If

                                        Next
                                    End If

                            Next


                        Else

                        End If


                End Select

            Else

            End If


        Catch ex As Exception
            MessageBox.Show("No results found.", "Sevices Unavailable", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#Region "List View Sort, Item Activate and Item Highlight"

    Private Sub PipelineView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles PipelineView.ColumnClick

        ' Static keeps the flag between clicks, so the first click on any column passes True and
        ' each later click flips it, whichever column is clicked.
        Static descending As Boolean

        descending = Not descending

        ' Assigning ListViewItemSorter makes the ListView sort at once with the new comparer.
        PipelineView.ListViewItemSorter = New ListViewItemSorter(e.Column, descending)

    End Sub

    Private Sub PipelineView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PipelineView.Enter


    End Sub

    Private Sub Pipeline_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles PipelineView.ItemActivate

        Dim entryToOpen As String
        Dim selenttype As String

        ' Eight zeros are prefixed to the tooltip, so a tooltip of "abc" opens the ID
        ' "00000000abc".
        entryToOpen = "00000000" & PipelineView.SelectedItems(0).ToolTipText
        ' The type is fixed, so the Select always runs the IPM.Note branch.
        selenttype = "IPM.Note"

        Select Case selenttype
            Case "IPM.Note"

                Dim openEntry As Object = Globals.ThisAddIn.Application.Session.GetItemFromID(entryToOpen)

                    ' The active window must be an Explorer for this assignment to work; it is
                    ' activated first so that the explorer is in front before the item window
                    ' opens.
                    Dim olExplorer As Outlook.Explorer = Globals.ThisAddIn.Application.ActiveWindow
                    olExplorer.Activate()
                    openEntry.Display()

        End Select

    End Sub

    Private Sub PipelineView_ItemSelectionChanged(ByVal sender As Object, ByVal e As ListViewItemSelectionChangedEventArgs) Handles PipelineView.ItemSelectionChanged

        Try

        Catch ex As Exception

        End Try

    End Sub

#End Region

    Private Sub PipelineView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PipelineView.MouseMove

        ' Walking from the last selected index down means that clearing a selection inside the
        ' loop does not shift the indices still to be visited.
        For index As Integer = PipelineView.SelectedIndices.Count - 1 To 0 Step -1

            If PipelineView.Items(PipelineView.SelectedIndices(index)).Selected = True Then

            Else

                PipelineView.Items(PipelineView.SelectedIndices(index)).Focused = False
                PipelineView.Items(PipelineView.SelectedIndices(index)).Selected = False
                PipelineView.Items(PipelineView.SelectedIndices(index)).BackColor = Color.White
                PipelineView.Items(PipelineView.SelectedIndices(index)).ForeColor = Color.Black

            End If
        Next

    End Sub

End Class
