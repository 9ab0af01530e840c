' Stand-in for the COM ADODB interop (Interop.ADODB.dll), backed by SQLite through Mono.Data.Sqlite.
' TSql: rewrites the SQL Server dialect the portal sends into SQLite (no user functions: Mono.Data.Sqlite's
' registered functions break when ASP.NET unloads its AppDomain).
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace ADODB

    ''' <summary>
    ''' One pass over a T-SQL statement (or batch) that makes it run on SQLite:
    ''' SELECT [DISTINCT] TOP n -> LIMIT n (per statement); getdate() -> datetime('now','localtime');
    ''' isnull( -> ifnull(; convert(varchar, getdate(), 102|111|23) -> today 00:00:00; convert(varchar, x) and
    ''' CAST(x AS varchar(n)) -> CAST(x AS TEXT); dateadd/datediff/datepart(part, ...) -> SQLite date functions;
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
            m = DateFunctions(m)
            m = Regex.Replace(m, "\blen\s*\(", "length(", Opt)
            m = Regex.Replace(m, "\bwith\s*\(\s*nolock\s*\)", "", Opt)
            ' SQL Server reads "id=5and ..." / "5order by" (a number glued to a keyword); SQLite does not
            m = Regex.Replace(m, "(?<![\w.])(\d+)(?=(?:and|or|order|group)\b)", "$1 ", Opt)

            ' statement-level rewrites
            Dim stmts As String() = m.Split(";"c)
            For i As Integer = 0 To stmts.Length - 1
                Dim s As String = stmts(i)
                If s.Trim().Length = 0 Then Continue For
                s = Regex.Replace(s, "^(\s*)delete\s+(?!\s|from\b)", "$1DELETE FROM ", Opt)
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

        ''' <summary>select [*,] pid = (select ...), * -> select [*,] (select ...) AS pid, *</summary>
        Private Shared Function AliasSubquery(ByVal s As String) As String
            Dim a As Match = Regex.Match(s, "\bselect\s+(\*\s*,\s*)?(\w+)\s*=\s*\(", Opt)
            If Not a.Success Then Return s
            Dim open As Integer = a.Index + a.Length - 1, depth As Integer = 0, close As Integer = -1
            For k As Integer = open To s.Length - 1
                If s(k) = "("c Then depth += 1
                If s(k) = ")"c Then depth -= 1 : If depth = 0 Then close = k : Exit For
            Next
            If close < 0 Then Return s
            Return s.Substring(0, a.Index) & "SELECT " & a.Groups(1).Value & s.Substring(open, close - open + 1) & " AS " & a.Groups(2).Value & s.Substring(close + 1)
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

        ''' <summary>
        ''' dateadd/datediff/datepart(part, ...) -> SQLite's date functions (right to left, so nested calls go first).
        ''' datediff counts crossed boundaries as T-SQL does (weeks start on Sunday).
        ''' </summary>
        Private Shared Function DateFunctions(ByVal m As String) As String
            Dim calls As MatchCollection = Regex.Matches(m, "\b(dateadd|datediff|datepart)\s*\(\s*(\w+)\s*,", Opt)
            For k As Integer = calls.Count - 1 To 0 Step -1
                Dim c As Match = calls(k), args As New List(Of String)
                Dim start As Integer = c.Index + c.Length, depth As Integer = 0, j As Integer
                For j = start To m.Length - 1
                    If depth = 0 AndAlso (m(j) = ","c OrElse m(j) = ")"c) Then
                        args.Add(m.Substring(start, j - start)) : start = j + 1
                        If m(j) = ")"c Then Exit For
                    End If
                    If m(j) = "("c Then depth += 1
                    If m(j) = ")"c Then depth -= 1
                Next
                Dim fn As String = c.Groups(1).Value.ToLowerInvariant(), p As String = Part(c.Groups(2).Value), e As String
                If j >= m.Length OrElse args.Count <> If(fn = "datepart", 1, 2) Then Continue For
                If fn = "dateadd" Then
                    Dim u As String() = Split(If(p = "y", "1 years", If(p = "q", "3 months", If(p = "m", "1 months", If(p = "wk", "7 days",
                                              If(p = "h", "1 hours", If(p = "n", "1 minutes", If(p = "s", "1 seconds", "1 days"))))))), " ")
                    e = String.Format("datetime({1}, (({0})*{2})||' {3}')", args(0), args(1), u(0), u(1))
                ElseIf fn = "datediff" Then
                    e = "(" & Boundary(p, args(1)) & "-" & Boundary(p, args(0)) & ")"
                Else
                    e = String.Format(If(p = "q", "((strftime('%m',{0})+2)/3)", If(p = "wk", "((strftime('%j',{0})+strftime('%w',{0},'start of year')+6)/7)",
                                      If(p = "dw", "(strftime('%w',{0})+1)", "(strftime('%{1}',{0})+0)"))), args(0),
                                      If(p = "y", "Y", If(p = "m", "m", If(p = "dy", "j", If(p = "h", "H", If(p = "n", "M", If(p = "s", "S", "d")))))))
                End If
                m = m.Substring(0, c.Index) & e & m.Substring(j + 1)
            Next
            Return m
        End Function

        ''' <summary>The number of part boundaries from a fixed origin to date d (an SQL expression).</summary>
        Private Shared Function Boundary(ByVal p As String, ByVal d As String) As String
            Select Case p
                Case "y" : Return String.Format("(strftime('%Y',{0})+0)", d)
                Case "q" : Return String.Format("(strftime('%Y',{0})*4+(strftime('%m',{0})+2)/3)", d)
                Case "m" : Return String.Format("(strftime('%Y',{0})*12+strftime('%m',{0}))", d)
                Case "wk" : Return String.Format("((strftime('%s',date({0}))/86400+4)/7)", d)
                Case "h" : Return String.Format("(strftime('%s',{0})/3600)", d)
                Case "n" : Return String.Format("(strftime('%s',{0})/60)", d)
                Case "s" : Return String.Format("(strftime('%s',{0})+0)", d)
                Case Else : Return String.Format("(strftime('%s',date({0}))/86400)", d)
            End Select
        End Function

        Private Shared Function Part(ByVal p As String) As String
            Select Case LCase(p)
                Case "yy", "yyyy", "year" : Return "y"
                Case "qq", "q", "quarter" : Return "q"
                Case "mm", "m", "month" : Return "m"
                Case "dy", "y", "dayofyear" : Return "dy"
                Case "wk", "ww", "week" : Return "wk"
                Case "dw", "w", "weekday" : Return "dw"
                Case "hh", "hour" : Return "h"
                Case "mi", "n", "minute" : Return "n"
                Case "ss", "s", "second" : Return "s"
                Case Else : Return "d"
            End Select
        End Function
    End Class

End Namespace
