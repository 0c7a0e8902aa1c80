' Stand-in for Outlook's item filters (Items.Find/Restrict): evaluates the subset the parts use,
' Jet "[Name] = 'x'" and DASL "@SQL=""name"" = 'x'" with =, <>, <, >, <=, >=, LIKE, IS NULL,
' ci_startswith, ci_phrasematch, date macros (%today(…)%, %last7days(…)%, …), AND, OR, NOT and
' parentheses. DASL names (proptags, named properties, urn:schemas, DAV:) map to item fields;
' named string properties are user properties.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Friend Class ItemFilter
        Private ReadOnly _tokens As New List(Of String)
        Private ReadOnly _dasl As Boolean
        Private ReadOnly _sql As Boolean
        Private _pos As Integer
        Private _item As ItemBase

        ' sql: a WHERE clause (MAPITable.ExecSQL), where bare names on the left are fields too
        Friend Sub New(filter As String, Optional sql As Boolean = False)
            Dim text = If(filter, "").Trim()
            _sql = sql
            _dasl = sql OrElse text.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase)
            If text.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(5)
            For Each m As Match In Regex.Matches(text, "%\w+\(\s*(""[^""]*""|\[[^\]]*\])\s*\)%|\[[^\]]*\]|""[^""]*""|'(?:[^']|'')*'|<>|<=|>=|[=<>()]|[^\s=<>()]+")
                ' Outlook rejects a malformed DASL name such as "http: //…"
                If _dasl AndAlso Regex.IsMatch(m.Value, "^""\w+:\s") Then Throw New System.Runtime.InteropServices.COMException("Cannot parse condition. Error at " & m.Value & ".")
                _tokens.Add(m.Value)
            Next
        End Sub

        Friend Function Matches(item As ItemBase) As Boolean
            _item = item
            _pos = 0
            If _tokens.Count = 0 Then Return True
            Return OrExpr()
        End Function

        Private Function Peek() As String
            Return If(_pos < _tokens.Count, _tokens(_pos), "")
        End Function

        Private Function Take() As String
            _pos += 1
            Return If(_pos <= _tokens.Count, _tokens(_pos - 1), "")
        End Function

        Private Function OrExpr() As Boolean
            Dim r = AndExpr()
            While Peek().Equals("OR", StringComparison.OrdinalIgnoreCase)
                Take()
                Dim b = AndExpr()
                r = r Or b
            End While
            Return r
        End Function

        Private Function AndExpr() As Boolean
            Dim r = NotExpr()
            While Peek().Equals("AND", StringComparison.OrdinalIgnoreCase)
                Take()
                Dim b = NotExpr()
                r = r And b
            End While
            Return r
        End Function

        Private Function NotExpr() As Boolean
            If Peek().Equals("NOT", StringComparison.OrdinalIgnoreCase) Then
                Take()
                Return Not NotExpr()
            End If
            If Peek() = "(" Then
                Take()
                Dim r = OrExpr()
                If Peek() = ")" Then Take()
                Return r
            End If
            Return Comparison()
        End Function

        Private Function Comparison() As Boolean
            Dim first = Take()
            If first.StartsWith("%") Then Return DateMacro(first)
            Dim left = Operand(first, True)
            Dim op = Take().ToUpperInvariant()
            If op = "IS" Then
                Dim negate = Peek().Equals("NOT", StringComparison.OrdinalIgnoreCase)
                If negate Then Take()
                Take() ' NULL
                Dim isNull = left Is Nothing OrElse (TypeOf left Is String AndAlso CStr(left) = "") OrElse (TypeOf left Is Date AndAlso CDate(left) = ItemBase.NoDate)
                Return isNull Xor negate
            End If
            Dim right = Operand(Take(), False)
            If op = "LIKE" OrElse op = "CI_STARTSWITH" OrElse op = "CI_PHRASEMATCH" Then
                Dim pattern = CStr(right)
                If op = "CI_STARTSWITH" Then pattern &= "%"
                If op = "CI_PHRASEMATCH" Then pattern = "%" & pattern & "%"
                Dim rx = "^" & Regex.Escape(pattern).Replace("%", ".*").Replace("_", ".") & "$"
                Return Regex.IsMatch(If(Convert.ToString(left), ""), rx, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            End If
            Dim c = Compare(left, right)
            Select Case op
                Case "=" : Return c = 0
                Case "<>" : Return c <> 0
                Case "<" : Return c < 0
                Case ">" : Return c > 0
                Case "<=" : Return c <= 0
                Case ">=" : Return c >= 0
            End Select
            Throw New System.Runtime.InteropServices.COMException("Cannot parse condition. Error at """ & op & """.")
        End Function

        ' %today("field")%, %yesterday%, %tomorrow%, %last7days%, %next7days%, %thisweek%,
        ' %lastweek%, %nextweek%, %thismonth%, %lastmonth%, %nextmonth%
        Private Function DateMacro(tok As String) As Boolean
            Dim m = Regex.Match(tok, "^%(\w+)\(\s*(.*?)\s*\)%$")
            Dim v = Operand(m.Groups(2).Value, True)
            If Not TypeOf v Is Date OrElse CDate(v) = ItemBase.NoDate Then Return False
            Dim d = CDate(v).Date
            Dim today = Date.Today
            Dim weekStart = today.AddDays(-CInt(today.DayOfWeek))
            Dim monthStart = New Date(today.Year, today.Month, 1)
            Select Case m.Groups(1).Value.ToLowerInvariant()
                Case "today" : Return d = today
                Case "yesterday" : Return d = today.AddDays(-1)
                Case "tomorrow" : Return d = today.AddDays(1)
                Case "last7days" : Return d > today.AddDays(-7) AndAlso d <= today
                Case "next7days" : Return d >= today AndAlso d < today.AddDays(7)
                Case "thisweek" : Return d >= weekStart AndAlso d < weekStart.AddDays(7)
                Case "lastweek" : Return d >= weekStart.AddDays(-7) AndAlso d < weekStart
                Case "nextweek" : Return d >= weekStart.AddDays(7) AndAlso d < weekStart.AddDays(14)
                Case "thismonth" : Return d >= monthStart AndAlso d < monthStart.AddMonths(1)
                Case "lastmonth" : Return d >= monthStart.AddMonths(-1) AndAlso d < monthStart
                Case "nextmonth" : Return d >= monthStart.AddMonths(1) AndAlso d < monthStart.AddMonths(2)
            End Select
            Throw New System.Runtime.InteropServices.COMException("Cannot parse condition " & tok & ".")
        End Function

        ' a field's value for [Name] (and "name" in DASL); the literal for 'x', "x" (Jet) and numbers
        Private Function Operand(tok As String, isLeft As Boolean) As Object
            If tok.StartsWith("[") Then Return _item.FieldValue(JetName(tok.Substring(1, tok.Length - 2)))
            If tok.StartsWith("""") AndAlso (_dasl OrElse isLeft) Then
                Dim name = tok.Substring(1, tok.Length - 2)
                Return _item.FieldValue(DaslName(name), IsNamed(name))
            End If
            If _sql AndAlso isLeft AndAlso Not IsNumeric(tok) AndAlso Not tok.StartsWith("'") Then Return _item.FieldValue(JetName(tok))
            If tok.StartsWith("'") OrElse tok.StartsWith("""") Then Return tok.Substring(1, tok.Length - 2).Replace(tok.Substring(0, 1) & tok.Substring(0, 1), tok.Substring(0, 1))
            Return tok
        End Function

        Private Shared ReadOnly JetNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Modified", "LastModificationTime"}, {"Received", "ReceivedTime"}, {"Created", "CreationTime"}, {"Sent", "SentOn"},
            {"Company", "CompanyName"}, {"Full Name", "FullName"}, {"E-mail", "Email1Address"}, {"Due Date", "DueDate"},
            {"From", "SenderName"}, {"Read", "UnRead"}}

        Friend Shared Function JetName(name As String) As String
            Dim known As String = Nothing
            Return If(JetNames.TryGetValue(name, known), known, name)
        End Function

        ' MAPI property tags (without type) and named-property ids, and schema names, to fields
        Private Shared ReadOnly DaslNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"0037", "Subject"}, {"001a", "MessageClass"}, {"0e06", "ReceivedTime"}, {"0039", "SentOn"}, {"1000", "Body"}, {"1013", "HTMLBody"},
            {"0c1a", "SenderName"}, {"0c1e", "SenderEmailType"}, {"0c1f", "SenderEmailAddress"}, {"0042", "SentOnBehalfOfName"}, {"4031", "SentOnBehalfOfName"},
            {"003d", "SubjectPrefix"}, {"0e08", "Size"}, {"3007", "CreationTime"}, {"3008", "LastModificationTime"}, {"0017", "Importance"}, {"0036", "Sensitivity"},
            {"0e04", "To"}, {"0e03", "CC"}, {"0e02", "BCC"}, {"0fff", "EntryID"}, {"3001", "FullName"}, {"39fe", "Email1Address"}, {"3003", "Email1Address"},
            {"3a06", "FirstName"}, {"3a11", "LastName"}, {"3a44", "MiddleName"}, {"3a45", "Title"}, {"3a05", "Suffix"}, {"3a16", "CompanyName"},
            {"3a17", "JobTitle"}, {"3a18", "Department"}, {"3a08", "BusinessTelephoneNumber"}, {"3a09", "HomeTelephoneNumber"}, {"3a15", "MailingAddress"},
            {"3a1b", "Business2TelephoneNumber"}, {"3a1c", "MobileTelephoneNumber"}, {"3a1f", "OtherTelephoneNumber"}, {"3a24", "BusinessFaxNumber"},
            {"3a25", "HomeFaxNumber"}, {"3a26", "BusinessAddressCountry"}, {"3a27", "BusinessAddressCity"}, {"3a28", "BusinessAddressState"},
            {"3a29", "BusinessAddressStreet"}, {"3a2a", "BusinessAddressPostalCode"}, {"3a30", "AssistantName"}, {"3a48", "Spouse"}, {"3a4f", "NickName"},
            {"3a51", "BusinessHomePage"}, {"3a59", "HomeAddressCity"}, {"3a5a", "HomeAddressCountry"}, {"3a5b", "HomeAddressPostalCode"},
            {"3a5c", "HomeAddressState"}, {"3a5d", "HomeAddressStreet"}, {"3a5f", "OtherAddressCity"}, {"3a60", "OtherAddressCountry"},
            {"3a61", "OtherAddressPostalCode"}, {"3a62", "OtherAddressState"}, {"3a63", "OtherAddressStreet"}, {"3a4e", "ManagerName"}, {"3a00", "Account"},
            {"3a0a", "Initials"}, {"3a0c", "Language"}, {"3a07", "GovernmentIDNumber"}, {"3a4a", "CustomerID"}, {"3a42", "Birthday"}, {"3a41", "Anniversary"},
            {"8084", "Email1Address"}, {"8094", "Email2Address"}, {"80a4", "Email3Address"}, {"8080", "Email1DisplayName"}, {"8082", "Email1AddressType"},
            {"8045", "BusinessAddressStreet"}, {"8046", "BusinessAddressCity"}, {"8047", "BusinessAddressState"}, {"8048", "BusinessAddressPostalCode"},
            {"8049", "BusinessAddressCountry"}, {"804a", "BusinessAddressPostOfficeBox"}, {"801b", "BusinessAddress"}, {"8005", "FileAs"},
            {"801a", "HomeAddress"}, {"801c", "OtherAddress"}, {"804f", "User1"}, {"8050", "User2"}, {"8051", "User3"}, {"8052", "User4"}, {"811f", "Owner"},
            {"811c", "Complete"}, {"8105", "DueDate"}, {"8104", "StartDate"}, {"8101", "Status"}, {"8102", "PercentComplete"}, {"810f", "DateCompleted"},
            {"8503", "ReminderSet"}, {"8502", "ReminderTime"}, {"820d", "Start"}, {"820e", "End"}, {"8208", "Location"}, {"8215", "AllDayEvent"},
            {"8535", "BillingInformation"}, {"8534", "Mileage"}, {"8539", "Companies"}, {"9000", "Categories"},
            {"urn:schemas:httpmail:subject", "Subject"}, {"urn:schemas:httpmail:datereceived", "ReceivedTime"}, {"urn:schemas:httpmail:date", "SentOn"},
            {"urn:schemas:httpmail:textdescription", "Body"}, {"urn:schemas:httpmail:htmldescription", "HTMLBody"}, {"urn:schemas:httpmail:fromname", "SenderName"},
            {"urn:schemas:httpmail:fromemail", "SenderEmailAddress"}, {"urn:schemas:httpmail:messageflag", "FlagRequest"}, {"urn:schemas:httpmail:read", "Read"},
            {"urn:schemas:httpmail:hasattachment", "HasAttachment"}, {"urn:schemas:httpmail:importance", "Importance"}, {"urn:schemas:httpmail:to", "To"},
            {"urn:schemas:contacts:cn", "FullName"}, {"urn:schemas:contacts:sn", "LastName"}, {"urn:schemas:contacts:givenName", "FirstName"},
            {"urn:schemas:contacts:customerid", "CustomerID"}, {"urn:schemas:contacts:title", "JobTitle"}, {"urn:schemas:contacts:street", "BusinessAddressStreet"},
            {"urn:schemas:contacts:st", "BusinessAddressState"}, {"urn:schemas:contacts:postalcode", "BusinessAddressPostalCode"}, {"urn:schemas:contacts:o", "CompanyName"},
            {"urn:schemas:contacts:mailingcountry", "MailingAddressCountry"}, {"urn:schemas:contacts:l", "BusinessAddressCity"}, {"urn:schemas:contacts:fileas", "FileAs"},
            {"urn:schemas:contacts:billinginformation", "BillingInformation"}, {"urn:schemas:contacts:officetelephonenumber", "BusinessTelephoneNumber"},
            {"urn:schemas:contacts:governmentid", "GovernmentIDNumber"}, {"urn:schemas:contacts:email1", "Email1Address"}, {"urn:schemas:contacts:mobile", "MobileTelephoneNumber"},
            {"urn:schemas:calendar:dtstart", "Start"}, {"urn:schemas:calendar:dtend", "End"}, {"urn:schemas:calendar:location", "Location"},
            {"urn:schemas-microsoft-com:office:office#Keywords", "Categories"},
            {"DAV:getlastmodified", "LastModificationTime"}, {"DAV:creationdate", "CreationTime"}, {"DAV:displayname", "Subject"}}

        ' a named string property (…/mapi/string/{guid}/Name): a user property of that name
        Friend Shared Function IsNamed(name As String) As Boolean
            Return name.IndexOf("/mapi/string/", StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        ' a DASL property name as the field it stands for
        Friend Shared Function DaslName(name As String) As String
            Dim known As String = Nothing
            If DaslNames.TryGetValue(name, known) Then Return known
            Dim m = Regex.Match(name, "/mapi/(proptag/0x|id/\{[^}]*\}/)([0-9a-f]{4})[0-9a-f]{4}$", RegexOptions.IgnoreCase)
            If m.Success AndAlso DaslNames.TryGetValue(m.Groups(2).Value, known) Then Return known
            If IsNamed(name) Then
                ' …/string/{guid}/Name, or …/Name/0x0000001F with the type after it
                Dim n = Regex.Replace(name, "/0x[0-9a-f]{8}$", "", RegexOptions.IgnoreCase)
                Return Uri.UnescapeDataString(n.Substring(n.LastIndexOf("/"c) + 1))
            End If
            Return name
        End Function

        Private Shared Function Compare(left As Object, right As Object) As Integer
            If left Is Nothing Then Return If(right Is Nothing OrElse Convert.ToString(right) = "", 0, -1)
            Dim text = Convert.ToString(right, CultureInfo.InvariantCulture)
            If TypeOf left Is Date Then
                Dim d As Date
                If Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, d) OrElse Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return CDate(left).CompareTo(d)
            ElseIf TypeOf left Is Boolean Then
                Dim b = text.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse text = "1" OrElse text = "-1"
                Return CBool(left).CompareTo(b)
            ElseIf IsNumeric(left) AndAlso Not TypeOf left Is String Then
                Dim n As Double
                If Double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, n) Then Return Convert.ToDouble(left).CompareTo(n)
            End If
            Return String.Compare(Convert.ToString(left, CultureInfo.InvariantCulture), text, StringComparison.OrdinalIgnoreCase)
        End Function

        ' the order of Items.Sort: empty first, then by value (text case-insensitive)
        Friend Class ValueComparer
            Implements IComparer(Of Object)

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer(Of Object).Compare
                If x Is Nothing OrElse y Is Nothing Then Return If(x Is Nothing, If(y Is Nothing, 0, -1), 1)
                If TypeOf x Is String OrElse TypeOf y Is String Then Return String.Compare(CStr(x), CStr(y), StringComparison.OrdinalIgnoreCase)
                Return CType(x, IComparable).CompareTo(y)
            End Function
        End Class
    End Class
End Namespace
