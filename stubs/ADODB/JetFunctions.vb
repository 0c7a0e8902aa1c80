' Stand-in for the Access/Jet expression service under ADO: the Jet functions the given SQL uses,
' registered as SQLite functions (NOW, Format), and the Jet syntax SQLite reads otherwise,
' rewritten as a command reaches SQLite: "+" beside a string literal joins strings (||), and
' NOW() ± n days is date arithmetic. Dates are text "yyyy-MM-dd HH:mm:ss", as the reports
' database keeps them, so they compare in order.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module Jet
    Private ReadOnly Syntax As New Regex("(?<lit>'(?:[^']|'')*')(?<join>\s*\+)?|\bNOW\(\)\s*(?<op>[+-])\s*(?<days>\d+(?:\.\d+)?)|\+(?=\s*')", RegexOptions.IgnoreCase)

    Private registered As Boolean

    ' before a connection opens: SQLite binds the registered functions to it
    Sub Register()
        If registered Then Return
        SqliteFunction.RegisterFunction(GetType(JetNow))
        SqliteFunction.RegisterFunction(GetType(JetFormat))
        registered = True
    End Sub

    ' the command as SQLite reads it
    Function Sql(commandText As String) As String
        Return Syntax.Replace(commandText, Function(m)
                                               If m.Groups("lit").Success Then Return m.Groups("lit").Value & If(m.Groups("join").Success, " ||", "")
                                               If m.Groups("op").Success Then Return "datetime(NOW(), '" & m.Groups("op").Value & m.Groups("days").Value & " days')"
                                               Return "||"
                                           End Function)
    End Function
End Module

<SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class JetNow
    Inherits SqliteFunction

    Public Overrides Function Invoke(args As Object()) As Object
        Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function
End Class

' Format(date, format) with Jet's date format characters (d, m, q, yy, h, n, s …, \ and "…" literal)
<SqliteFunction(Name:="FORMAT", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class JetFormat
    Inherits SqliteFunction
    Private Shared ReadOnly Parts As New Regex("\\(.)|""([^""]*)""|AM/PM|d{1,4}|m{1,4}|yyyy|yy|q|hh?|nn?|ss?|.", RegexOptions.IgnoreCase)
    Private Shared ReadOnly Net As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"d", "%d"}, {"dd", "dd"}, {"ddd", "ddd"}, {"dddd", "dddd"}, {"m", "%M"}, {"mm", "MM"}, {"mmm", "MMM"}, {"mmmm", "MMMM"},
        {"yy", "yy"}, {"yyyy", "yyyy"}, {"h", "%H"}, {"hh", "HH"}, {"n", "%m"}, {"nn", "mm"}, {"s", "%s"}, {"ss", "ss"}, {"AM/PM", "tt"}}

    Public Overrides Function Invoke(args As Object()) As Object
        If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
        Dim d As Date
        If args.Length < 2 OrElse Not Date.TryParse(Convert.ToString(args(0), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return Convert.ToString(args(0), CultureInfo.InvariantCulture)
        Return Parts.Replace(CStr(args(1)), Function(m)
                                                If m.Groups(1).Success Then Return m.Groups(1).Value
                                                If m.Groups(2).Success Then Return m.Groups(2).Value
                                                If m.Value.ToLowerInvariant() = "q" Then Return ((d.Month + 2) \ 3).ToString()
                                                If Net.ContainsKey(m.Value) Then Return d.ToString(Net(m.Value), CultureInfo.CurrentCulture)
                                                Return m.Value
                                            End Function)
    End Function
End Class
