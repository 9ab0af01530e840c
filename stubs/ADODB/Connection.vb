' Stand-in for the COM ADODB interop (Interop.ADODB.dll), backed by SQLite through Mono.Data.Sqlite.
' Connection: one SQLite connection; runs T-SQL after TSql.ToSqlite, and BACKUP/RESTORE DATABASE as file copies.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    ''' <summary>
    ''' An open SQLite database. Connection string: "Data Source=path[;...]" (Mono.Data.Sqlite keys). A relative path
    ''' is relative to AppDomain.CurrentDomain.BaseDirectory (the web root under ASP.NET); |DataDirectory| is
    ''' BaseDirectory/App_Data. Each connection waits up to 30 s on a locked database.
    ''' </summary>
    Public Class Connection
        Implements IDisposable

        Private _native As SqliteConnection
        Private ReadOnly _tables As New Dictionary(Of String, TableInfo)(StringComparer.OrdinalIgnoreCase)

        Public Property ConnectionString As String
        ''' <summary>Full path of the database file.</summary>
        Public ReadOnly Property DatabasePath As String

        Public ReadOnly Property State As Integer
            Get
                Return If(_native IsNot Nothing AndAlso _native.State = Data.ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        ''' <summary>The underlying Mono.Data.Sqlite connection.</summary>
        Public ReadOnly Property Native As SqliteConnection
            Get
                Return _native
            End Get
        End Property

        ''' <summary>
        ''' UserID, Password and Options are ignored in this stub; ADO passes the user name and
        ''' password on to the provider when opening.
        ''' </summary>
        Public Sub Open(Optional ByVal ConnectionString As String = Nothing, Optional ByVal UserID As String = Nothing,
                        Optional ByVal Password As String = Nothing, Optional ByVal Options As Integer = -1)
            If ConnectionString IsNot Nothing Then Me.ConnectionString = ConnectionString
            Dim cs As String = Me.ConnectionString
            Dim m As Match = Regex.Match(cs, "(?:Data Source|DataSource|Uri)\s*=\s*(?:file:)?([^;]+)", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New ArgumentException("Connection string without Data Source: " & cs)
            Dim p As String = m.Groups(1).Value.Trim().Replace("\", "/")
            Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
            p = p.Replace("|DataDirectory|", Path.Combine(baseDir, "App_Data") & "/")
            If p <> ":memory:" AndAlso Not Path.IsPathRooted(p) Then p = Path.GetFullPath(Path.Combine(baseDir, p))
            _DatabasePath = p
            cs = cs.Substring(0, m.Groups(1).Index) & p & cs.Substring(m.Groups(1).Index + m.Groups(1).Length)
            _native = New SqliteConnection(cs)
            _native.Open()
            RunRaw("PRAGMA busy_timeout=30000")
        End Sub

        ''' <summary>
        ''' Closing an already closed connection does nothing here, whereas ADO raises an error for
        ''' it.
        ''' </summary>
        Public Sub Close()
            If _native IsNot Nothing Then _native.Dispose()
            _native = Nothing
            _tables.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>Runs a statement; rows come back in a Recordset (closed when the statement returns none).</summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim rs As New Recordset()
            rs.Open(CommandText, Me)
            Return rs
        End Function

        ''' <summary>Runs a statement or batch (GO lines split batches); returns the rows changed.</summary>
        Public Function ExecuteNonQuery(ByVal sql As String) As Integer
            Dim n As Integer = 0
            For Each batch As String In Regex.Split(sql, "^\s*GO\s*;?\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If batch.Trim().Length = 0 Then Continue For
                If Special(batch) Then Continue For
                n += RunRaw(TSql.ToSqlite(batch))
            Next
            Return n
        End Function

        Friend Function RunRaw(ByVal sql As String, ByVal ParamArray args As Object()) As Integer
            Using cmd As SqliteCommand = NewCommand(sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Function NewCommand(ByVal sql As String, ByVal args As Object()) As SqliteCommand
            If _native Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Dim cmd As SqliteCommand = _native.CreateCommand()
            cmd.CommandText = sql
            If args IsNot Nothing Then
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & i, If(args(i), DBNull.Value)))
                Next
            End If
            Return cmd
        End Function

        ''' <summary>
        ''' The query a Recordset opens: a bare table name means SELECT * FROM it. Returns Nothing when the
        ''' statement was not a query (it has run then).
        ''' </summary>
        Friend Function Prepare(ByVal source As String, Optional ByVal values As Object() = Nothing) As String
            Dim s As String = source.Trim()
            If Regex.IsMatch(s, "^\[?\w+\]?$") Then s = "SELECT * FROM " & s
            If Regex.IsMatch(s, "master\.\.sysdatabases", RegexOptions.IgnoreCase) Then
                Return "SELECT '" & DatabasePath.Replace("'", "''") & "' AS fileName"
            End If
            If Not Regex.IsMatch(s, "^[\s(]*(select|with|pragma|values|explain)\b", RegexOptions.IgnoreCase) Then
                If values Is Nothing Then ExecuteNonQuery(s) Else RunRaw(TSql.ToSqlite(s), values)
                Return Nothing
            End If
            Return TSql.ToSqlite(s)
        End Function

        ''' <summary>BACKUP DATABASE x TO DISK='file' / RESTORE DATABASE x FROM DISK='file': the file is a copy of the database.</summary>
        Private Function Special(ByVal sql As String) As Boolean
            Dim m As Match = Regex.Match(sql, "^\s*(backup|restore)\s+database\s+\S+\s+(?:to|from)\s+disk\s*=\s*N?'([^']*)'?\s*;?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Return False
            Dim file As String = m.Groups(2).Value.Trim().Replace("\", "/")
            If Not Path.IsPathRooted(file) Then file = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file))
            If m.Groups(1).Value.ToLowerInvariant() = "backup" Then
                Dim dir As String = Path.GetDirectoryName(file)
                If dir <> "" Then Directory.CreateDirectory(dir)
                If System.IO.File.Exists(file) Then System.IO.File.Delete(file)
                RunRaw("VACUUM INTO @p0", file)
            Else
                If Not System.IO.File.Exists(file) Then Throw New FileNotFoundException("Backup file not found: " & file)
                RunRaw("ATTACH DATABASE @p0 AS bak", file)
                Try
                    Dim names As New List(Of String)
                    Using cmd = NewCommand("SELECT name FROM bak.sqlite_master WHERE type='table' AND name IN (SELECT name FROM main.sqlite_master WHERE type='table')", Nothing), r = cmd.ExecuteReader()
                        While r.Read() : names.Add(r.GetString(0)) : End While
                    End Using
                    RunRaw("BEGIN")
                    Try
                        For Each t As String In names
                            Dim cols As New List(Of String)
                            Using cmd = NewCommand("SELECT a.name FROM pragma_table_info(@p0, 'main') a JOIN pragma_table_info(@p0, 'bak') b ON a.name = b.name", {t}), r = cmd.ExecuteReader()
                                While r.Read() : cols.Add("""" & r.GetString(0) & """") : End While
                            End Using
                            RunRaw("DELETE FROM main.""" & t & """")
                            If cols.Count > 0 Then RunRaw("INSERT INTO main.""" & t & """ (" & String.Join(",", cols) & ") SELECT " & String.Join(",", cols) & " FROM bak.""" & t & """")
                        Next
                        RunRaw("COMMIT")
                    Catch
                        RunRaw("ROLLBACK")
                        Throw
                    End Try
                Finally
                    RunRaw("DETACH DATABASE bak")
                End Try
                _tables.Clear()
            End If
            Return True
        End Function

        ''' <summary>Columns (name -> declared type) and primary key of a table, Nothing if there is no such table.</summary>
        Friend Function GetTable(ByVal name As String) As TableInfo
            Dim t As TableInfo = Nothing
            If _tables.TryGetValue(name, t) Then Return t
            Using cmd = NewCommand("SELECT name, type, pk FROM pragma_table_info(@p0)", {name}), r = cmd.ExecuteReader()
                While r.Read()
                    If t Is Nothing Then t = New TableInfo With {.Name = name}
                    t.Columns(r.GetString(0)) = If(r.IsDBNull(1), "", r.GetString(1))
                    If Convert.ToInt64(r.GetValue(2)) = 1 Then t.Key = r.GetString(0)
                End While
            End Using
            If t Is Nothing Then Return Nothing
            ' datetime columns are declared TEXT without a collation (text columns are TEXT COLLATE NOCASE): typed DATETIME here
            Using cmd = NewCommand("SELECT * FROM """ & name & """ LIMIT 0", Nothing), r = cmd.ExecuteReader()
                For Each c As Data.DataRow In r.GetSchemaTable().Rows
                    If UCase(t.Columns(c("ColumnName"))) = "TEXT" AndAlso "" & c("CollationType") = "BINARY" Then t.Columns(c("ColumnName")) = "DATETIME"
                Next
            End Using
            _tables(name) = t
            Return t
        End Function
    End Class

    Friend Class TableInfo
        Public Name As String
        Public Key As String
        Public ReadOnly Columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    End Class

End Namespace
