' Stand-in for the NetSuite account that the NSClient library talks to: customers, contacts,
' opportunities, notes, e-mail messages, tasks, events, transactions, subsidiaries and employees
' kept as tables in one local XML file (NETSUITE_DATA, else %APPDATA%/NetSuite/netsuite.xml),
' read on each call and written after each change, so that every process sees the same account.
Imports System.Globalization
Imports System.IO
Imports NSClient.com.netsuite.webservices

Namespace NSClient

    Friend Class NSData
        ' table: columns in the order the searches return them (@ date, # number)
        Private Shared ReadOnly Layout As String() = {
            "customers:Company,Phone,Address,Status,AccountManager,Modified@,NetSuiteID,Subsidiary,Email,Web,Fax",
            "contacts:NetSuiteID,NSAccountID,FirstName,LastName,DisplayName,Email,Job Title,Phone,MobilePhone,Fax,Address,Street,City,State,Zip,Country,Company,Modified@",
            "opportunities:NSOppID,NSAccountID,OppName,AccountManager,Probability#,ExpectedClose@,ActualCloseDate@,WinLoss,LeadSource,Status,TotalAmount#,Address,Modified@",
            "notes:NSID,NSAccountID,Subject,Body,ActivityDate@,Type,Author,Email,AccountManager,NSContactID,NSOppID,Attachment,Modified@",
            "messages:NSID,NSAccountID,Subject,Body,ActivityDate@,Type,Author,Email,AccountManager,NSContactID,NSOppID,Attachment,Modified@",
            "tasks:NetSuiteID,Modified@,DueDate@,StartDate@,CompletedDate@,Title,Message,Status,Priority,NSAccountID,NSContactID",
            "events:NetSuiteID,Modified@,StartDate@,EndDate@,Title,Message,AllDay,Location,NSAccountID,NSContactID",
            "transactions:TSDate@,Type,TSAmount#,TSStatus,NSTXID,NSAccountID,AccountManager,Address,OppName,Modified@",
            "subsidiaries:Name,Address,NetSuiteID",
            "employees:NetSuiteID,Name,Email,SubsidiaryID"}

        Friend Shared ReadOnly Property PathName As String
            Get
                Dim p = Environment.GetEnvironmentVariable("NETSUITE_DATA")
                If String.IsNullOrEmpty(p) Then
                    Dim appData = Environment.GetEnvironmentVariable("APPDATA")
                    If String.IsNullOrEmpty(appData) Then appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    p = Path.Combine(appData, "NetSuite", "netsuite.xml")
                End If
                Return p
            End Get
        End Property

        Friend Shared Function Load() As DataSet
            Dim ds As New DataSet("NetSuite")
            For Each spec In Layout
                Dim t = ds.Tables.Add(spec.Split(":"c)(0))
                For Each c In spec.Split(":"c)(1).Split(","c)
                    Dim type = If(c.EndsWith("@"), GetType(Date), If(c.EndsWith("#"), GetType(Double), GetType(String)))
                    t.Columns.Add(c.TrimEnd("@"c, "#"c), type)
                Next
            Next
            If File.Exists(PathName) Then ds.ReadXml(PathName, XmlReadMode.IgnoreSchema)
            Return ds
        End Function

        Friend Shared Sub Save(ds As DataSet)
            Directory.CreateDirectory(Path.GetDirectoryName(PathName))
            ds.WriteXml(PathName)
        End Sub

        Private Shared Function IdColumn(t As DataTable) As String
            Return {"NetSuiteID", "NSID", "NSTXID", "NSOppID"}.First(Function(c) t.Columns.Contains(c))
        End Function

        Friend Shared Function Id(r As DataRow) As String
            Return Convert.ToString(r(IdColumn(r.Table)))
        End Function

        ' a new record with the next internal id (one sequence for the whole account)
        Friend Shared Function Insert(table As String, names As String, ParamArray values As Object()) As String
            Dim ds = Load()
            Dim last = 0
            For Each t As DataTable In ds.Tables
                For Each r As DataRow In t.Rows
                    Dim n As Integer
                    If Integer.TryParse(Id(r), n) Then last = Math.Max(last, n)
                Next
            Next
            Dim row = ds.Tables(table).NewRow()
            row(IdColumn(ds.Tables(table))) = CStr(last + 1)
            SetValues(row, names, values)
            ds.Tables(table).Rows.Add(row)
            Save(ds)
            Return CStr(last + 1)
        End Function

        ' changes the named fields of a record; False where the id is unknown
        Friend Shared Function Update(table As String, id As String, names As String, ParamArray values As Object()) As Boolean
            Dim ds = Load()
            Dim row = ds.Tables(table).Select().FirstOrDefault(Function(r) NSData.Id(r) = id)
            If row Is Nothing Then Return False
            SetValues(row, names, values)
            Save(ds)
            Return True
        End Function

        Private Shared Sub SetValues(row As DataRow, names As String, values As Object())
            Dim cols = names.Split(","c)
            For i = 0 To cols.Length - 1
                Dim c = row.Table.Columns(cols(i))
                Dim v = values(i)
                If v Is Nothing OrElse TypeOf v Is DBNull OrElse (c.DataType IsNot GetType(String) AndAlso Convert.ToString(v) = "") Then
                    row(c) = DBNull.Value
                Else
                    row(c) = Convert.ChangeType(v, c.DataType, CultureInfo.CurrentCulture)
                End If
            Next
            If row.Table.Columns.Contains("Modified") Then row("Modified") = Date.Now
        End Sub

        Friend Shared Function Rows(table As String, Optional where As Func(Of DataRow, Boolean) = Nothing) As DataRow()
            Dim t = Load().Tables(table)
            Return t.Select().Where(If(where, Function(r) True)).ToArray()
        End Function

        Friend Shared Function Field(table As String, id As String, name As String) As String
            Dim r = Rows(table, Function(x) NSData.Id(x) = id).FirstOrDefault()
            Return If(r Is Nothing, "", Convert.ToString(r(name)))
        End Function

        ' a search result of records of type T over the rows found
        Friend Shared Function Result(Of T As {Record, New})(found As IEnumerable(Of DataRow)) As SearchResult
            Dim list As New List(Of Record)
            For Each r In found
                Dim rec As New T()
                rec.Load(r)
                list.Add(rec)
            Next
            Return New SearchResult With {.recordList = list.ToArray(), .totalRecords = list.Count}
        End Function

        ' the rows behind a search result, as a table of the given layout
        Friend Shared Function Table(result As SearchResult, name As String) As DataTable
            Dim t = Load().Tables(name).Clone()
            If result IsNot Nothing AndAlso result.recordList IsNot Nothing Then
                For Each rec In result.recordList
                    t.ImportRow(rec.Row)
                Next
            End If
            Return t
        End Function

        Friend Shared Function Copy(name As String) As DataTable
            Return Load().Tables(name).Copy()
        End Function

        ' NetSuite's address text: addressee, street, "city state zip", country on <br> lines
        Friend Shared Function Address(addressee As Object, street As Object, city As Object, state As Object, zip As Object, country As Object) As String
            Return addressee & "<br>" & street & "<br>" & city & " " & state & " " & zip & "<br>" & country
        End Function

        Friend Shared Function ManagerOf(nsAccountID As Object) As String
            Return Field("customers", Convert.ToString(nsAccountID), "AccountManager")
        End Function
    End Class
End Namespace
