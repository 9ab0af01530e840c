''' <summary>
''' Database access for the whole site, over the ADODB stand-in (SQLite; T-SQL is rewritten there).
''' Connection string: web.config &lt;connectionStrings&gt; entry "DBMS", e.g. "Data Source=App_Data/b2b.db"; a
''' relative Data Source is relative to the web root (AppDomain.CurrentDomain.BaseDirectory).
''' One connection per request (kept in HttpContext.Items, opened on first use, closed by Close(); Mono lacks
''' HttpContext.DisposeOnPipelineCompleted); without an HttpContext (worker and timer threads) one connection per thread.
''' </summary>
Public Module DBMS
    Private Const ItemKey As String = "solteTec.DBMS.Connection"

    <System.ThreadStatic> Private _threadConnection As ADODB.Connection

    Private Function OpenConnection() As ADODB.Connection
        Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim c As ADODB.Connection = If(ctx IsNot Nothing, TryCast(ctx.Items(ItemKey), ADODB.Connection), _threadConnection)
        If c IsNot Nothing AndAlso c.State = ADODB.ObjectStateEnum.adStateOpen Then Return c
        c = New ADODB.Connection()
        c.Open(System.Configuration.ConfigurationManager.ConnectionStrings("DBMS").ConnectionString)
        If ctx IsNot Nothing Then
            ctx.Items(ItemKey) = c
        Else
            _threadConnection = c
        End If
        Return c
    End Function

    ''' <summary>
    ''' Opens a recordset on sql (or a bare table name). Cursor and lock types are accepted for ADO's sake: every
    ''' recordset is in memory, scrollable, pageable and updatable. A statement without rows runs and
    ''' returns a closed recordset.
    ''' </summary>
    Public Function Execute(ByVal sql As String, Optional ByVal cursorType As ADODB.CursorTypeEnum = ADODB.CursorTypeEnum.adOpenKeyset,
                            Optional ByVal lockType As ADODB.LockTypeEnum = ADODB.LockTypeEnum.adLockReadOnly) As ADODB.Recordset
        Dim rs As New ADODB.Recordset()
        rs.Open(sql, OpenConnection(), cursorType, lockType)
        Return rs
    End Function

    ''' <summary>Execute(String.Format(sqlFormat, args), ...).</summary>
    Public Function Execute(ByVal sqlFormat As String, ByVal args As Object(), Optional ByVal cursorType As ADODB.CursorTypeEnum = ADODB.CursorTypeEnum.adOpenKeyset,
                            Optional ByVal lockType As ADODB.LockTypeEnum = ADODB.LockTypeEnum.adLockReadOnly) As ADODB.Recordset
        Return Execute(FormatSql(sqlFormat, args), cursorType, lockType)
    End Function

    ''' <summary>
    ''' Runs sql with its values bound as parameters, in order, to the ? marks in its text (an ADO Command); rows come
    ''' back in a recordset, closed when the statement returns none.
    ''' </summary>
    Public Function ExecCommand(ByVal sql As String, ByVal ParamArray values As Object()) As ADODB.Recordset
        Dim cmd As New ADODB.Command()
        cmd.ActiveConnection = OpenConnection()
        cmd.CommandText = sql
        Return cmd.Execute(, values)
    End Function

    ''' <summary>First column of the first row, Nothing when there is none.</summary>
    Public Function ExecScalar(ByVal sql As String, ByVal ParamArray args As Object()) As Object
        Dim rs As ADODB.Recordset = Execute(FormatSql(sql, args))
        If rs.State <> ADODB.ObjectStateEnum.adStateOpen Then Return Nothing
        Try
            If rs.EOF OrElse rs.Fields.Count = 0 Then Return Nothing
            Return rs.Fields(0).Value
        Finally
            rs.Close()
        End Try
    End Function

    ''' <summary>Runs a statement or a batch (GO lines separate batches); returns the rows changed.</summary>
    Public Function ExecNonQuery(ByVal sql As String, ByVal ParamArray args As Object()) As Integer
        Return OpenConnection().ExecuteNonQuery(FormatSql(sql, args))
    End Function

    ''' <summary>Closes this request's (or thread's) connection; harmless when none is open.</summary>
    Public Sub Close()
        Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim c As ADODB.Connection
        If ctx IsNot Nothing Then
            c = TryCast(ctx.Items(ItemKey), ADODB.Connection)
            ctx.Items.Remove(ItemKey)
        Else
            c = _threadConnection
            _threadConnection = Nothing
        End If
        If c IsNot Nothing Then c.Close()
    End Sub

    ''' <summary>
    ''' String.Format only with real format arguments: cursor/lock enums and leftovers such as "1, 1" passed to
    ''' ExecScalar/ExecNonQuery are dropped, and text without {n} placeholders is left as it is.
    ''' </summary>
    Private Function FormatSql(ByVal sql As String, ByVal args As Object()) As String
        If args Is Nothing OrElse args.Length = 0 Then Return sql
        If Not System.Text.RegularExpressions.Regex.IsMatch(sql, "\{\d+\s*(,[^{}]*)?(:[^{}]*)?\}") Then Return sql
        Dim real As New System.Collections.Generic.List(Of Object)
        For Each a As Object In args
            If Not (TypeOf a Is ADODB.CursorTypeEnum OrElse TypeOf a Is ADODB.LockTypeEnum) Then real.Add(a)
        Next
        If real.Count = 0 Then Return sql
        Return String.Format(sql, real.ToArray())
    End Function
End Module
