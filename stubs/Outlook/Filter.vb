' Stand-in for Outlook's item filters (Items.Find/Restrict): evaluates the subset the parts use,
' Jet "[Name] = 'x'" and DASL "@SQL=""name"" = 'x'" with =, <>, <, >, <=, >=, LIKE, IS NULL,
' AND, OR, NOT and parentheses.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Friend Class ItemFilter
        Private ReadOnly _tokens As New List(Of String)
        Private _pos As Integer
        Private _item As ItemBase

        Friend Sub New(filter As String)
            Dim text = If(filter, "").Trim()
            If text.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(5)
            For Each m As Match In Regex.Matches(text, "\[[^\]]*\]|""[^""]*""|'(?:[^']|'')*'|<>|<=|>=|[=<>()]|[^\s=<>()]+")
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
            Return _tokens(_pos - 1)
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
            Dim left = Operand(Take())
            Dim op = Take().ToUpperInvariant()
            If op = "IS" Then
                Dim negate = Peek().Equals("NOT", StringComparison.OrdinalIgnoreCase)
                If negate Then Take()
                Take() ' NULL
                Dim isNull = left Is Nothing OrElse (TypeOf left Is String AndAlso CStr(left) = "")
                Return isNull Xor negate
            End If
            Dim right = Operand(Take())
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
            Throw New ArgumentException("Unknown operator " & op & " in filter")
        End Function

        ' a field's value for [Name] and "dasl/name" tokens; the literal for 'x' and numbers
        Private Function Operand(tok As String) As Object
            If tok.StartsWith("[") Then Return _item.FieldValue(tok.Substring(1, tok.Length - 2))
            If tok.StartsWith("""") Then Return _item.FieldValue(DaslName(tok.Substring(1, tok.Length - 2)))
            If tok.StartsWith("'") Then Return tok.Substring(1, tok.Length - 2).Replace("''", "'")
            Return tok
        End Function

        Private Shared ReadOnly DaslNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"urn:schemas:httpmail:subject", "Subject"}, {"http://schemas.microsoft.com/mapi/proptag/0x0037001f", "Subject"},
            {"http://schemas.microsoft.com/mapi/proptag/0x001a001f", "MessageClass"}}

        ' a DASL property name: a known schema name, else the last part of a named property
        Friend Shared Function DaslName(name As String) As String
            Dim known As String = Nothing
            If DaslNames.TryGetValue(name, known) Then Return known
            Dim i = name.LastIndexOf("/"c)
            Return If(i >= 0, name.Substring(i + 1), name)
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
    End Class
End Namespace
