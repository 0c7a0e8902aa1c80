' Stand-in for Redemption's MAPITable over a folder's items: ExecSQL runs the
' "SELECT col, … FROM Folder [WHERE …] [ORDER BY col [ASC|DESC], …]" subset the parts use and
' returns the rows as a disconnected ADODB Recordset. Columns are field names or DASL names.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    <ComVisible(True), ProgId("Redemption.MAPITable")>
    Public Class MAPITable
        Private _items As _Items

        ' the rows: an Outlook or RDO Items collection, or a folder's items
        Public Property Item As Object
            Get
                Return _items
            End Get
            Set(value As Object)
                Dim v = MessageItem.Unwrap(value)
                _items = If(TypeOf v Is MAPIFolder, CType(v, MAPIFolder).Items, CType(v, _Items))
            End Set
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return If(_items Is Nothing, 0, _items.Count)
            End Get
        End Property

        Public Function ExecSQL(SQL As String) As ADODB.Recordset
            Dim m = Regex.Match(SQL.Trim(), "^SELECT\s+(.+?)\s+FROM\s+\S+(?:\s+WHERE\s+(.+?))?(?:\s+ORDER\s+BY\s+(.+?))?\s*;?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New COMException("Cannot parse the SQL statement: " & SQL)
            Dim cols = Split(m.Groups(1).Value)
            ' "column As name": the field is called by its name
            Dim names = cols.Select(Function(c) c.Trim(""""c)).ToList()
            For c = 0 To cols.Count - 1
                Dim named = Regex.Match(cols(c), "^(.+?)\s+As\s+(\w+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If named.Success Then
                    cols(c) = named.Groups(1).Value
                    names(c) = named.Groups(2).Value
                End If
            Next
            Dim rows = _items.View.AsEnumerable()
            If m.Groups(2).Success Then
                Dim where = New ItemFilter(m.Groups(2).Value, True)
                rows = rows.Where(Function(i) where.Matches(i)).ToList()
            End If
            If m.Groups(3).Success Then
                Dim ordered As IOrderedEnumerable(Of ItemBase) = Nothing
                For Each key In Split(m.Groups(3).Value)
                    Dim desc = Regex.IsMatch(key, "\s+DESC$", RegexOptions.IgnoreCase)
                    Dim col = Regex.Replace(key, "\s+(ASC|DESC)$", "", RegexOptions.IgnoreCase)
                    Dim f = Function(i As ItemBase) Value(i, col)
                    Dim cmp = New ItemFilter.ValueComparer()
                    If ordered Is Nothing Then
                        ordered = If(desc, rows.OrderByDescending(f, cmp), rows.OrderBy(f, cmp))
                    Else
                        ordered = If(desc, ordered.ThenByDescending(f, cmp), ordered.ThenBy(f, cmp))
                    End If
                Next
                rows = ordered.ToList()
            End If
            Dim table = rows.Select(Function(i) cols.Select(Function(c) Value(i, c)).ToArray()).ToList()
            Dim rs As New ADODB.Recordset()
            For c = 0 To cols.Count - 1
                Dim sample = table.Select(Function(r) r(c)).FirstOrDefault(Function(v) v IsNot Nothing)
                Dim type = ADODB.DataTypeEnum.adVarWChar
                If TypeOf sample Is Date Then type = ADODB.DataTypeEnum.adDate
                If TypeOf sample Is Boolean Then type = ADODB.DataTypeEnum.adBoolean
                If TypeOf sample Is Integer Then type = ADODB.DataTypeEnum.adInteger
                If TypeOf sample Is Double Then type = ADODB.DataTypeEnum.adDouble
                rs.Fields.Append(names(c), type, 255)
            Next
            rs.Open()
            For Each r In table
                rs.AddNew()
                For c = 0 To cols.Count - 1
                    rs.Fields(c).Value = If(r(c), DBNull.Value)
                Next
                rs.Update()
            Next
            If table.Count > 0 Then rs.MoveFirst()
            Return rs
        End Function

        Private Shared Function Value(item As ItemBase, col As String) As Object
            Dim name = col.Trim().Trim(""""c)
            Return item.FieldValue(ItemFilter.DaslName(name), ItemFilter.IsNamed(name))
        End Function

        ' a comma-separated list, commas inside "…" kept
        Private Shared Function Split(text As String) As List(Of String)
            Return Regex.Matches(text, "(""[^""]*""|[^,])+").Cast(Of Match)().Select(Function(x) x.Value.Trim()).ToList()
        End Function
    End Class
End Namespace
