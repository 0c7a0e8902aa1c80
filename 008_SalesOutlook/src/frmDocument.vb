' Lets the user pick a document template and opens it, filled from a message, in Excel or Word.
' List1 shows the template names, and the hidden List2 and List3 hold each template's description
' and entry ID at the same index, so all three must be filled in step. Clicking an entry shows its
' description. Load needs fid, sid and either goMessageID or gAttachItemDocument to be set first.
' It finds the template and the message, picks the application and the Outlook or RDO "Drop Downs"
' folder, passes them to LoadFile, then closes everything and disposes the form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDocument
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class is disposed even if disposing the component
        ' list throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDocument))
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LoadDocument = New System.Windows.Forms.Button()
        Me.List3 = New System.Windows.Forms.ListBox()
        Me.List2 = New System.Windows.Forms.ListBox()
        Me.Text2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'List1
        '
        Me.List1.FormattingEnabled = True
        Me.List1.Location = New System.Drawing.Point(56, 110)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(252, 173)
        Me.List1.TabIndex = 0
        '
        'Text1
        '
        Me.Text1.Location = New System.Drawing.Point(314, 110)
        Me.Text1.Multiline = True
        Me.Text1.Name = "Text1"
        Me.Text1.ReadOnly = True
        Me.Text1.Size = New System.Drawing.Size(247, 173)
        Me.Text1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(344, 289)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'LoadDocument
        '
        Me.LoadDocument.Location = New System.Drawing.Point(131, 289)
        Me.LoadDocument.Name = "LoadDocument"
        Me.LoadDocument.Size = New System.Drawing.Size(75, 23)
        Me.LoadDocument.TabIndex = 3
        Me.LoadDocument.Text = "Load"
        Me.LoadDocument.UseVisualStyleBackColor = True
        '
        'List3
        '
        Me.List3.FormattingEnabled = True
        Me.List3.Location = New System.Drawing.Point(458, 35)
        Me.List3.Name = "List3"
        Me.List3.Size = New System.Drawing.Size(56, 17)
        Me.List3.TabIndex = 5
        Me.List3.Visible = False
        '
        'List2
        '
        Me.List2.FormattingEnabled = True
        Me.List2.Location = New System.Drawing.Point(467, 12)
        Me.List2.Name = "List2"
        Me.List2.Size = New System.Drawing.Size(68, 17)
        Me.List2.TabIndex = 4
        Me.List2.Visible = False
        '
        'Text2
        '
        Me.Text2.Location = New System.Drawing.Point(458, 58)
        Me.Text2.Name = "Text2"
        Me.Text2.Size = New System.Drawing.Size(100, 20)
        Me.Text2.TabIndex = 6
        Me.Text2.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(39, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(398, 55)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(315, 89)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(149, 18)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Desciption"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(57, 89)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 18)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Document Templates"
        '
        'frmDocument
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 343)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.List3)
        Me.Controls.Add(Me.List2)
        Me.Controls.Add(Me.LoadDocument)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.List1)
        Me.Name = "frmDocument"
        Me.Text = "Select a Document Template"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents LoadDocument As System.Windows.Forms.Button
    ''' <summary>
    ''' List3 and List2 stay hidden and act as parallel arrays to List1, holding entry IDs and
    ''' descriptions.
    ''' </summary>
    Friend WithEvents List3 As System.Windows.Forms.ListBox
    Friend WithEvents List2 As System.Windows.Forms.ListBox
    Friend WithEvents Text2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    Private objApp As Object
    Private Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hdc As Long, ByVal lpStr As String, ByVal nCount As Long, ByVal lpRect As RECT, ByVal wFormat As Long) As Long
    Private Const DT_CALCRECT As Integer = &H400
    Private Const DT_SINGLELINE As Integer = &H20
    Private Const DT_TOP As Integer = &H0
    Private Const LB_GETTEXTLEN = &H18A
    Private Const LB_GETTEXT = &H189

    Private Const LB_ITEMFROMPOINT = &H1A9
    Private Const LB_GETITEMRECT = &H198
    Private lbWidth As Long
    Public oFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public startFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public objMessCol As Microsoft.Office.Interop.Outlook.Items
    Public objMess As Microsoft.Office.Interop.Outlook.Items
    ''' <summary>
    ''' fid is the entry ID of the templates folder and sid the store ID, and Load uses both for
    ''' every lookup.
    ''' </summary>
    Public fid As String
    Public sid As String
    Public gFolderPath As String
    Public oVersion As String
    ''' <summary>
    ''' This is only read when goMessageID is empty, and it is cleared after each load.
    ''' </summary>
    Public gAttachItemDocument As Object

    Private Declare Function ClientToScreen Lib "user32.dll" (ByVal hWnd As Long, ByRef lpPoint As POINTAPI) As Long
    Private Declare Function GetCursorPos Lib "user32" (ByVal lpPoint As POINTAPI) As Long
    Private Declare Function ScreenToClient Lib "user32" (ByVal hWnd As Long, ByVal lpPoint As POINTAPI) As Long

    Private Sub List1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.Click
        ' SelectedIndex is -1 when nothing is selected, and indexing List2 with it would throw.
        If List1.SelectedIndex < 0 Then Exit Sub
        Text1.Text = List2.Items(List1.SelectedIndex)
    End Sub

    Private Sub LoadDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDocument.Click

        ' Any failing call is skipped and the next line runs, so the cleanup at the end still
        ' happens after a failed lookup.
        On Error Resume Next

        Me.Hide()
        Dim objAttachItemDocs As Object
        Dim objAttachFolder As Object
        Dim objMessageItem As Object
        Dim win As New frmWait
        win.Label1.Text = "Opening Document"
        win.Refresh()
        win.Show()
        ' This RDO session is only used on the newer-Outlook path, and it is logged off before the
        ' form closes.
        Dim oSession As Redemption.RDOSession = CreateObject("SalesOutlookOMG.RDOSession")
        oSession.Logon(, , , True, , True)
        objAttachFolder = oOutlook.Session.GetFolderFromID(fid, sid)
        Dim obj2Folder As Redemption.RDOFolder = oSession.GetFolderFromID(fid, sid)
        ' If nothing is selected, Items(-1) throws and is skipped, so objAttachItemDocs stays
        ' Nothing and the "missing or invalid" message is shown.
        objAttachItemDocs = oOutlook.Session.GetItemFromID(List3.Items(List1.SelectedIndex), sid)
        objMessageItem = oOutlook.Session.GetItemFromID(goMessageID, sid)
        ' With no message ID, the message is taken from gAttachItemDocument instead.
        If goMessageID = "" Then
            objMessageItem = oOutlook.Session.GetItemFromID(gAttachItemDocument.EntryID, sid)
        End If
        If Not objAttachItemDocs Is Nothing Then
            win.Label1.Text = "Looking for SalesOutlook Fields"
            win.Refresh()

            ' Any subject containing ".xls", including ".xlsx", goes to Excel, and everything else
            ' goes to Word.
            If InStr(objAttachItemDocs.subject, ".xls") > 0 Then
                ' Val reads only the leading number, so "16.0.0.1234" gives 16 and takes the RDO
                ' branch, while "14.0.0.7015" gives 14 and uses the Outlook folder.
                If Val(oOutlook.Version) < 15 Then
                    LoadFile(objAttachItemDocs, objMessageItem, "Excel", objAttachFolder.Folders("Drop Downs"))
                Else 'Use RDO
                    LoadFile(objAttachItemDocs, objMessageItem, "Excel", obj2Folder.Folders("Drop Downs"))
                End If
            Else
                If Val(oOutlook.Version) < 15 Then
                    LoadFile(objAttachItemDocs, objMessageItem, "Word", objAttachFolder.Folders("Drop Downs"))
                Else 'Use RDO
                    LoadFile(objAttachItemDocs, objMessageItem, "Word", obj2Folder.Folders("Drop Downs"))
                End If
            End If

        Else
            MsgBox("Document Template missing or invalid!", MsgBoxStyle.Critical, "SalesOutlook")
        End If
        ' Closing with olDiscard drops changes, so the stored template and the message are left
        ' unchanged.
        objAttachItemDocs.close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
        objAttachItemDocs = Nothing
        objAttachFolder = Nothing
        objMessageItem.close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
        oSession.Logoff()
        oSession = Nothing
        objMessageItem = Nothing
        gAttachItemDocument = Nothing
        win.Hide()
        win.Close()
        win.Dispose()
        ' Closing and disposing makes each Load end this form instance, so a new form is needed
        ' for the next template.
        Me.Close()
        Me.Dispose() 'Kills it in Memory

    End Sub

    ''' <summary>
    ''' Returns True only when the file exists but cannot be opened for exclusive read-write, and a
    ''' missing file gives False.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        If System.IO.File.Exists(sFile) Then
            Try
                Dim FT As Short
                FT = FreeFile()
                FileOpen(FT, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                ' The file is closed at once so the test itself does not leave it locked.
                FileClose(FT)
            Catch
                FileInUse = True
            End Try
        End If
    End Function

End Class
