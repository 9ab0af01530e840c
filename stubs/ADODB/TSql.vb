' Stand-in for the COM ADODB interop (Interop.ADODB.dll), backed by SQLite through Mono.Data.Sqlite.
' TSql: rewrites the SQL Server dialect the portal sends into SQLite, plus the SQLite user functions it needs.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    ''' <summary>
    ''' One pass over a T-SQL statement (or batch) that makes it run on SQLite:
    ''' SELECT [DISTINCT] TOP n -> LIMIT n (per statement); getdate() -> datetime('now','localtime');
    ''' isnull( -> ifnull(; convert(varchar, getdate(), 102|111|23) -> today 00:00:00; convert(varchar, x) and
    ''' CAST(x AS varchar(n)) -> CAST(x AS TEXT); dateadd/datediff/datepart(part, ...) -> user functions;
    ''' DELETE T -> DELETE FROM T; '+' next to a string literal -> '||'; len( -> length(; N'..' -> '..';
    ''' WITH (NOLOCK) dropped; "select a = (subquery)" -> "select (subquery) AS a"; Aldano_ -> Asean_;
    ''' quoted date literals (yyyy.M.d, yyyy/M/d, yyyy-M-d, M/d/yyyy, with optional time) -> 'yyyy-MM-dd HH:mm:ss'.
    ''' [bracket] identifiers and case-insensitive identifiers are native to SQLite. Text inside literals,
    ''' "quoted" identifiers and comments is left alone.
    ''' </summary>
    Public NotInheritable Class TSql
        Private Sub New()
        End Sub

        Private Const StrMark As Char = ChrW(1)   ' placeholder for a 'string literal'
        Private Const RawMark As Char = ChrW(2)   ' placeholder for "identifier"
        Private Const RemMark As Char = ChrW(3)   ' placeholder for a comment
        Private Shared ReadOnly Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant

        Public Shared Function ToSqlite(ByVal sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            Dim parts As New List(Of String)
            Dim m As String = Mask(sql, parts)

            ' '+' concatenation next to a string literal
            m = Regex.Replace(m, "(?<=" & StrMark & "\d+" & StrMark & ")\s*\+|\+(?=\s*N?" & StrMark & "\d+" & StrMark & ")", " || ")
            m = Regex.Replace(m, "\bN(?=" & StrMark & ")", "")
            m = Regex.Replace(m, "\bAldano_", "Asean_", Opt)
            m = Regex.Replace(m, "\bisnull\s*\(", "ifnull(", Opt)
            m = Regex.Replace(m, "\bconvert\s*\(\s*n?(?:var)?char\s*(?:\(\s*\d+\s*\))?\s*,\s*getdate\s*\(\s*\)\s*,\s*(?:102|111|23|112)\s*\)",
                              "(date('now','localtime')||' 00:00:00')", Opt)
            m = Regex.Replace(m, "\bconvert\s*\(\s*n?(?:var)?char\s*(?:\(\s*\d+\s*\))?\s*,\s*getdate\s*\(\s*\)\s*(?:,\s*\d+\s*)?\)",
                              "datetime('now','localtime')", Opt)
            m = Regex.Replace(m, "\bconvert\s*\(\s*n?(?:var)?char\s*(?:\(\s*\d+\s*\))?\s*,\s*([^,()]+?)\s*(?:,\s*\d+\s*)?\)", "CAST($1 AS TEXT)", Opt)
            m = Regex.Replace(m, "\bcast\s*\(\s*([^()]+?)\s+as\s+n?(?:var)?char\s*(?:\(\s*(?:\d+|max)\s*\))?\s*\)", "CAST($1 AS TEXT)", Opt)
            m = Regex.Replace(m, "\bgetdate\s*\(\s*\)", "datetime('now','localtime')", Opt)
            m = Regex.Replace(m, "\b(dateadd|datediff|datepart)\s*\(\s*([a-z]+)\s*,", "$1('$2',", Opt)
            m = Regex.Replace(m, "\blen\s*\(", "length(", Opt)
            m = Regex.Replace(m, "\bwith\s*\(\s*nolock\s*\)", "", Opt)
            ' SQL Server reads "id=5and ..." / "5order by" (a number glued to a keyword); SQLite does not
            m = Regex.Replace(m, "(?<![\w.])(\d+)(?=(?:and|or|order|group)\b)", "$1 ", Opt)

            ' statement-level rewrites
            Dim stmts As String() = m.Split(";"c)
            For i As Integer = 0 To stmts.Length - 1
                Dim s As String = stmts(i)
                If s.Trim().Length = 0 Then Continue For
                s = Regex.Replace(s, "^(\s*)delete\s+(?!from\b)", "$1DELETE FROM ", Opt)
                Dim top As Match = Regex.Match(s, "\bselect\s+(distinct\s+)?top\s+\(?\s*(\d+)\s*\)?\s+", Opt)
                If top.Success Then
                    s = s.Substring(0, top.Index) & "SELECT " & top.Groups(1).Value & s.Substring(top.Index + top.Length)
                    Dim body As String = Regex.Replace(s, "(\s|" & RemMark & "\d+" & RemMark & ")*$", "")
                    s = body & " LIMIT " & top.Groups(2).Value & s.Substring(body.Length)
                End If
                s = AliasSubquery(s)
                stmts(i) = s
            Next
            m = String.Join(";", stmts)
            Return Unmask(m, parts)
        End Function

        ''' <summary>select pid = (select ...), * -> select (select ...) AS pid, *</summary>
        Private Shared Function AliasSubquery(ByVal s As String) As String
            Dim a As Match = Regex.Match(s, "\bselect\s+(\w+)\s*=\s*\(", Opt)
            If Not a.Success Then Return s
            Dim open As Integer = a.Index + a.Length - 1, depth As Integer = 0, close As Integer = -1
            For k As Integer = open To s.Length - 1
                If s(k) = "("c Then depth += 1
                If s(k) = ")"c Then depth -= 1 : If depth = 0 Then close = k : Exit For
            Next
            If close < 0 Then Return s
            Return s.Substring(0, a.Index) & "SELECT " & s.Substring(open, close - open + 1) & " AS " & a.Groups(1).Value & s.Substring(close + 1)
        End Function

        ''' <summary>Replaces 'literals', "identifiers" and comments by numbered placeholders.</summary>
        Private Shared Function Mask(ByVal sql As String, ByVal parts As List(Of String)) As String
            Dim sb As New StringBuilder(sql.Length)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim j As Integer
                If c = "'"c Then
                    Dim lit As New StringBuilder
                    j = i + 1
                    While j < sql.Length
                        If sql(j) = "'"c Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then
                                lit.Append("''") : j += 2 : Continue While
                            End If
                            Exit While
                        End If
                        lit.Append(sql(j)) : j += 1
                    End While
                    ' an unterminated literal (BACKUP ... DISK=N'{1}) is closed
                    sb.Append(StrMark).Append(parts.Count).Append(StrMark)
                    parts.Add("'" & NormaliseDate(lit.ToString()) & "'")
                    i = j + 1
                    Continue While
                ElseIf c = """"c Then
                    j = sql.IndexOf(""""c, i + 1)
                ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                    j = sql.IndexOf(ControlChars.Lf, i)
                    If j >= 0 Then j -= 1
                ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                    j = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    If j >= 0 Then j += 1
                Else
                    sb.Append(c) : i += 1
                    Continue While
                End If
                If j < 0 Then j = sql.Length - 1
                Dim mark As Char = If(c = """"c, RawMark, RemMark)
                sb.Append(mark).Append(parts.Count).Append(mark)
                parts.Add(sql.Substring(i, j - i + 1))
                i = j + 1
            End While
            Return sb.ToString()
        End Function

        Private Shared Function Unmask(ByVal m As String, ByVal parts As List(Of String)) As String
            Return Regex.Replace(m, "[" & StrMark & RawMark & RemMark & "](\d+)[" & StrMark & RawMark & RemMark & "]",
                                 Function(x) parts(Integer.Parse(x.Groups(1).Value)))
        End Function

        Private Shared ReadOnly YmdRe As New Regex("^\s*(\d{4})[-./](\d{1,2})[-./](\d{1,2})(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2}))?(?:\.\d+)?)?\s*$")
        Private Shared ReadOnly MdyRe As New Regex("^\s*(\d{1,2})/(\d{1,2})/(\d{4})(?: +(\d{1,2}):(\d{1,2})(?::(\d{1,2}))?\s*([AaPp][Mm])?)?\s*$")

        ''' <summary>A date written the ways VB formats it becomes ISO 'yyyy-MM-dd HH:mm:ss' (how dates are stored).</summary>
        Public Shared Function NormaliseDate(ByVal s As String) As String
            If s.Length < 8 OrElse s.Length > 26 OrElse Not Char.IsDigit(s.Trim()(0)) Then Return s
            Dim y, mo, d As Integer
            Dim g As GroupCollection
            Dim x As Match = YmdRe.Match(s)
            If x.Success Then
                g = x.Groups : y = CInt(g(1).Value) : mo = CInt(g(2).Value) : d = CInt(g(3).Value)
            Else
                x = MdyRe.Match(s)
                If Not x.Success Then Return s
                g = x.Groups : y = CInt(g(3).Value) : mo = CInt(g(1).Value) : d = CInt(g(2).Value)
            End If
            Try
                Dim h As Integer = If(g(4).Success, CInt(g(4).Value), 0)
                If g.Count > 7 AndAlso g(7).Success Then
                    If h = 12 Then h = 0
                    If g(7).Value.ToUpperInvariant() = "PM" Then h += 12
                End If
                Dim dt As New DateTime(y, mo, d, h, If(g(5).Success, CInt(g(5).Value), 0), If(g(6).Success, CInt(g(6).Value), 0))
                Return FormatDate(dt)
            Catch
                Return s
            End Try
        End Function

        Public Shared Function FormatDate(ByVal d As DateTime) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ToDate(ByVal v As Object) As DateTime
            If TypeOf v Is DateTime Then Return CDate(v)
            If TypeOf v Is Double OrElse TypeOf v Is Long OrElse TypeOf v Is Integer Then Return DateTime.FromOADate(CDbl(v))
            Return DateTime.Parse(NormaliseDate(CStr(v)), CultureInfo.InvariantCulture)
        End Function

        Private Shared Registered As Boolean
        ''' <summary>Registers the user functions (once, before connections open).</summary>
        Friend Shared Sub RegisterFunctions()
            If Registered Then Return
            Registered = True
            SqliteFunction.RegisterFunction(GetType(FnGetDate))
            SqliteFunction.RegisterFunction(GetType(FnDateAdd))
            SqliteFunction.RegisterFunction(GetType(FnDateDiff))
            SqliteFunction.RegisterFunction(GetType(FnDatePart))
        End Sub

        Private Shared Function Part(ByVal p As Object) As String
            Select Case LCase(CStr(p))
                Case "yy", "yyyy", "year" : Return "y"
                Case "qq", "q", "quarter" : Return "q"
                Case "mm", "m", "month" : Return "m"
                Case "dy", "y", "dayofyear" : Return "dy"
                Case "wk", "ww", "week" : Return "w"
                Case "dw", "weekday" : Return "dw"
                Case "hh", "hour" : Return "h"
                Case "mi", "n", "minute" : Return "n"
                Case "ss", "s", "second" : Return "s"
                Case Else : Return "d"
            End Select
        End Function

        <SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
        Public Class FnGetDate : Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                Return FormatDate(DateTime.Now)
            End Function
        End Class

        <SqliteFunction(Name:="dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
        Public Class FnDateAdd : Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If args(1) Is DBNull.Value OrElse args(2) Is DBNull.Value Then Return DBNull.Value
                Dim d As DateTime = ToDate(args(2)), n As Integer = CInt(args(1))
                Select Case Part(args(0))
                    Case "y" : d = d.AddYears(n)
                    Case "q" : d = d.AddMonths(3 * n)
                    Case "m" : d = d.AddMonths(n)
                    Case "w" : d = d.AddDays(7 * n)
                    Case "h" : d = d.AddHours(n)
                    Case "n" : d = d.AddMinutes(n)
                    Case "s" : d = d.AddSeconds(n)
                    Case Else : d = d.AddDays(n)
                End Select
                Return FormatDate(d)
            End Function
        End Class

        <SqliteFunction(Name:="datediff", Arguments:=3, FuncType:=FunctionType.Scalar)>
        Public Class FnDateDiff : Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If args(1) Is DBNull.Value OrElse args(2) Is DBNull.Value Then Return DBNull.Value
                Dim a As DateTime = ToDate(args(1)), b As DateTime = ToDate(args(2))
                ' T-SQL counts crossed boundaries
                Select Case Part(args(0))
                    Case "y" : Return CLng(b.Year - a.Year)
                    Case "q" : Return CLng((b.Year - a.Year) * 4 + ((b.Month - 1) \ 3 - (a.Month - 1) \ 3))
                    Case "m" : Return CLng((b.Year - a.Year) * 12 + b.Month - a.Month)
                    Case "w" : Return CLng((b.Date.AddDays(-b.DayOfWeek) - a.Date.AddDays(-a.DayOfWeek)).TotalDays / 7)
                    Case "h" : Return CLng(Math.Floor((b.Date.AddHours(b.Hour) - a.Date.AddHours(a.Hour)).TotalHours))
                    Case "n" : Return CLng(Math.Floor((b.Date.AddHours(b.Hour).AddMinutes(b.Minute) - a.Date.AddHours(a.Hour).AddMinutes(a.Minute)).TotalMinutes))
                    Case "s" : Return CLng(Math.Floor((b.AddMilliseconds(-b.Millisecond) - a.AddMilliseconds(-a.Millisecond)).TotalSeconds))
                    Case Else : Return CLng((b.Date - a.Date).TotalDays)
                End Select
            End Function
        End Class

        <SqliteFunction(Name:="datepart", Arguments:=2, FuncType:=FunctionType.Scalar)>
        Public Class FnDatePart : Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If args(1) Is DBNull.Value Then Return DBNull.Value
                Dim d As DateTime = ToDate(args(1))
                Select Case Part(args(0))
                    Case "y" : Return CLng(d.Year)
                    Case "q" : Return CLng((d.Month - 1) \ 3 + 1)
                    Case "m" : Return CLng(d.Month)
                    Case "dy" : Return CLng(d.DayOfYear)
                    Case "dw" : Return CLng(d.DayOfWeek) + 1
                    Case "w" : Return CLng(CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
                    Case "h" : Return CLng(d.Hour)
                    Case "n" : Return CLng(d.Minute)
                    Case "s" : Return CLng(d.Second)
                    Case Else : Return CLng(d.Day)
                End Select
            End Function
        End Class
    End Class

End Namespace
