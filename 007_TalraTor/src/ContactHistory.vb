' Adds a Windows Forms region below Outlook contact items that lists the contact's campaign
' history in a grid. When the region is shown, a token is read from the current user's registry.
' With a token, the contact's first email address goes to Utils.GetHistory and each returned row
' fills one grid row. Without one, the token-entry controls appear: GetToken opens a login page,
' and SaveToken stores the typed token in the same registry value. The nested factory fills the
' manifest, creates each region and lets FormRegionInitializing handlers veto display per item.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms
Imports CTCT

Partial Public Class ContactHistory

    ''' <summary>
    ''' Set, with _accesstoken, to the typed token by SaveButton_Click.
    ''' </summary>
    Public MyToken As String = ""
    Public _accesstoken As String = ""

    ''' <summary>
    ''' Called by the factory's CreateFormRegion for each region Outlook asks for.
    ''' </summary>
    Public Sub New(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion)
        MyBase.New(Globals.Factory, formRegion)
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs from the factory constructor, so the manifest is filled before Outlook reads it through
    ''' the Manifest property.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Sub InitializeManifest(ByVal manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest, ByVal factory As Microsoft.Office.Tools.Outlook.Factory)
        manifest.FormRegionName = "Constant Contact History"
        manifest.FormRegionType = Microsoft.Office.Tools.Outlook.FormRegionType.Adjoining

        manifest.LoadLegacyForm = True
    End Sub

    Private Sub ConstactHistory_FormRegionShowing(ByVal sender As Object, ByVal e As EventArgs) Handles Me.FormRegionShowing
        ' Any error, from the registry, the history lookup or a short result row, is reported in
        ' Label1. Rows added before the error stay in the grid.
        On Error GoTo ShowError
        ' Get Token - if no token then prompt for new token - else load Constant History
        Dim MyToken As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "ConstantContactToken", "")

        ' Clearing first keeps a region that is shown again from adding its rows to the old ones.
        ContactHistoryGrid.Rows.Clear()

        ' The registry read yields "" both when the value is missing and when an empty token was
        ' saved, so both cases lead to the token-entry controls.
        If Not (MyToken = "") Then

            Dim Item As Outlook.ContactItem = Me.OutlookItem
            ' A missing address and an empty one both end in the same not-found message.
            If Not (TypeName(Item.Email1Address) = "Nothing") Then
                If Not (Item.Email1Address = "") Then
                    Dim CampaignRows As List(Of IList(Of String))
                    CampaignRows = Utils.GetHistory(MyToken, Item.Email1Address)

                    ' An empty list is reported as not found, and the grid stays empty.
                    If (CampaignRows.Count > 0) Then
                        Dim LastIndex = CampaignRows.Count - 1
                        For RowIndex = 0 To LastIndex
                            ' Only entries 0 to 7 of a row are used, one per column in order. For
                            ' three rows, LastIndex is 2 and RowIndex takes 0, 1 and 2, adding
                            ' three grid rows; a ninth entry in a row would not be shown.
                            ContactHistoryGrid.Rows.Add(CampaignRows(RowIndex)(0), CampaignRows(RowIndex)(1), CampaignRows(RowIndex)(2), CampaignRows(RowIndex)(3), CampaignRows(RowIndex)(4), CampaignRows(RowIndex)(5), CampaignRows(RowIndex)(6), CampaignRows(RowIndex)(7))
                        Next
                    Else
                        Label1.Text = "Contact was not found in Constant Contact History"
                        Label1.Refresh()
                    End If
                Else
                    Label1.Text = "Contact was not found in Constant Contact History"
                    Label1.Refresh()
                End If
            Else
                Label1.Text = "Contact was not found in Constant Contact History"
                Label1.Refresh()
            End If
            ' The grid is shown and enabled whenever a token exists, even when only the not-found
            ' message applies.
            ContactHistoryGrid.Visible = True
            ContactHistoryGrid.Enabled = True

        Else
            ' These four controls stay visible until SaveButton_Click hides them.
            GetToken.Visible = True
            ConstantContactToken.Visible = True
            TokenText.Visible = True
            SaveToken.Visible = True
        End If
        ' Keeps the normal path from running into the error handler below.
        Exit Sub
ShowError:
        Label1.Text = "Constant Contact History could not be loaded: " & Err.Description
        Label1.Refresh()
    End Sub

    ''' <summary>
    ''' Nothing is held between showing and closing, so there is nothing to release here.
    ''' </summary>
    Private Sub ConstactHistory_FormRegionClosed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.FormRegionClosed

    End Sub

    Private Sub GetTokenButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GetToken.Click
        Dim ClientURL = "https://login.constantcontact.com/login/?goto=https://oauth2.constantcontact.com/oauth2/callback.htm?client_id=YOUR_CLIENT_ID&wb=false&oauthflow=true"
        ' Process.Start hands the address to the default browser, and the user then types the
        ' resulting token into ConstantContactToken.
        Process.Start(ClientURL)
    End Sub

    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToken.Click
        ' A failing registry write does not stop the fields being set or the controls being
        ' hidden. The grid is not loaded here; history appears the next time the region is shown.
        On Error Resume Next
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "ConstantContactToken", ConstantContactToken.Text)
        MyToken = ConstantContactToken.Text
        _accesstoken = ConstantContactToken.Text

        ' hide controls
        GetToken.Visible = False
        ConstantContactToken.Visible = False
        TokenText.Visible = False
        SaveToken.Visible = False
    End Sub

    ''' <summary>
    ''' These attributes tie the factory to contact items and to the region name Outlook looks up.
    ''' </summary>
    <Microsoft.Office.Tools.Outlook.FormRegionMessageClassAttribute(Microsoft.Office.Tools.Outlook.FormRegionMessageClassAttribute.Contact)>
    <Microsoft.Office.Tools.Outlook.FormRegionNameAttribute("JalviLin ConstantContact History.ConstactHistory")>
    Public Class ConstactHistoryFactory
        Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory

        Public Event FormRegionInitializing As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventHandler Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.FormRegionInitializing

        ''' <summary>
        ''' Created when the factory is constructed; the constructor then fills it through
        ''' InitializeManifest.
        ''' </summary>
        Private ReadOnly _Manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest = Globals.Factory.CreateFormRegionManifest

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()
            ContactHistory.InitializeManifest(Me._Manifest, Globals.Factory)
        End Sub

        Public ReadOnly Property Manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Manifest
            <System.Diagnostics.DebuggerNonUserCode()> _
            Get
                Return Me._Manifest
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function CreateFormRegion(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion) As Microsoft.Office.Tools.Outlook.IFormRegion Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.CreateFormRegion
            Dim form As New ContactHistory(formRegion)
            ' Links the new region back to the factory that made it.
            form.Factory = Me
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function GetFormRegionStorage(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Byte() Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.GetFormRegionStorage
            ' Regions come only from CreateFormRegion; any call here raises NotSupportedException.
            Throw New System.NotSupportedException
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function IsDisplayedForItem(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Boolean Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.IsDisplayedForItem
            ' The arguments start uncancelled, and the region is shown unless a
            ' FormRegionInitializing handler sets Cancel.
            Dim cancelArgs As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs = Globals.Factory.CreateFormRegionInitializingEventArgs(outlookItem, formRegionMode, formRegionSize, False)
            cancelArgs.Cancel = False
            RaiseEvent FormRegionInitializing(Me, cancelArgs)
            Return Not (cancelArgs.Cancel)
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public ReadOnly Property Kind As Microsoft.Office.Tools.Outlook.FormRegionKindConstants Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Kind
            Get
                ' A Windows Forms region; the manifest makes it adjoining, below the contact form's default page.
                Return Microsoft.Office.Tools.Outlook.FormRegionKindConstants.WindowsForms
            End Get
        End Property

        ''' <summary>
        ''' With this handler empty, nothing sets Cancel, so every contact item gets the region.
        ''' </summary>
        Private Sub ConstactHistoryFactory_FormRegionInitializing(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs) Handles Me.FormRegionInitializing

        End Sub
    End Class

End Class
