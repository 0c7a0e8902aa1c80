Imports System.IO
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

' Each test of part 008 on a small CRM mailbox (the starter folder tree) and a small NetSuite file,
' made afresh per test; the CRM settings in the registry point at them.
Public MustInherit Class MailboxTest
    Implements IDisposable

    Protected Const Host = "FACCOUNTPROFILES000000000000000000000000"
    ' the Outlook stand-in keeps the mailbox file of the process's first use: one folder for all tests
    Protected Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t008-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly App As Outlook.Application
    Private ReadOnly NetSuite As New XElement("NetSuite")

    Protected Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("NETSUITE_DATA", Path.Combine(Dir, "netsuite.xml"))
        File.WriteAllText(Path.Combine(Dir, "store.xml"), File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "crm-store.xml")))
        Dim key = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")
        key.SetValue("AccountProfileFolderID", Host)
        key.SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        key.SetValue("UserName", "Bob")
        key.SetValue("OneDrivePath", "")
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\SalesOutlook\NetSuite", False)
        Dim ns = Registry.CurrentUser.CreateSubKey("SOFTWARE\SalesOutlook\NetSuite")
        ns.SetValue("NetSuite SubsidiaryID", "1")
        ns.SetValue("NetSuiteEmployeeID", "2")
        App = New Outlook.Application()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        DirectCast(App, Outlook._Application).Quit()
    End Sub

    ' a NetSuite record ("Column=value" pairs) in the NetSuite file
    Protected Sub Record(table As String, ParamArray fields As String())
        NetSuite.Add(New XElement(table, fields.Select(Function(f) New XElement(Xml.XmlConvert.EncodeName(f.Split("="c)(0)), f.Substring(f.IndexOf("="c) + 1)))))
        NetSuite.Save(Path.Combine(Dir, "netsuite.xml"))
    End Sub

    Protected Function Rows(table As String) As List(Of XElement)
        Return XElement.Load(Path.Combine(Dir, "netsuite.xml")).Elements(table).ToList()
    End Function

    ' a CRM folder as the mailbox file holds it now
    Protected Function Saved(Optional name As String = Nothing) As Outlook.MAPIFolder
        Dim f = New Outlook.Application().Session.GetFolderFromID(Host)
        Return If(name Is Nothing, f, f.Folders(name))
    End Function

    Protected Function Folder(Optional name As String = Nothing) As Outlook.MAPIFolder
        Dim f = App.Session.GetFolderFromID(Host)
        Return If(name Is Nothing, f, f.Folders(name))
    End Function

    ' an item with its user properties ("Name=value") and built-in ones (".Name=value"), saved
    Protected Function Item(items As Outlook.Items, messageClass As String, ParamArray props As String()) As Object
        Dim it As Object = items.Add(messageClass)
        For Each p In props
            Dim name = p.Split("="c)(0), value As Object = p.Substring(p.IndexOf("="c) + 1)
            If name.StartsWith(".") Then
                If IsDate(value) AndAlso Not IsNumeric(value) Then value = CDate(value)
                CallByName(it, name.Substring(1), CallType.Let, value)
            Else
                If it.UserProperties(name) Is Nothing Then it.UserProperties.Add(name, Outlook.OlUserPropertyType.olText)
                it.UserProperties(name).Value = value
            End If
        Next
        it.Save()
        Return it
    End Function

    Protected Function Prop(it As Object, name As String) As String
        Return Convert.ToString(it.UserProperties(name).Value)
    End Function

End Class
