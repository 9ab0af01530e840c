' Stand-in for the COM ADODB interop (Interop.ADODB.dll), backed by SQLite through Mono.Data.Sqlite.
' Recordset: the whole result is read into memory on Open; AddNew/Update/Delete write back to the first table
' of the SELECT (by its rowid, else its primary key, else the row's original values).
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    <ProgId("ADODB.Recordset")>
    Public Class Recordset
        Private _conn As Connection
        Private _rows As New List(Of Object())
        Private _names As New List(Of String)
        Private _types As New List(Of Type)
        Private ReadOnly _index As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private _pos As Integer
        Private _open As Boolean
        Private _table As String
        Private _fields As Fields
        ' pending edit: 0 none, 1 edit, 2 addnew
        Private _mode As Integer
        Private _original As Object()
        Private ReadOnly _changed As New HashSet(Of Integer)
        Private _deleted As Boolean
        Private _pageSize As Integer = 10
        Private _rowidCol As Integer = -1   ' index of the hidden rowid in a row, -1 when not read

        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly
        Public ReadOnly Property Source As String
        ''' <summary>The values a Command binds to the ? marks of Source.</summary>
        Friend Values As Object()

        Public ReadOnly Property ActiveConnection As Connection
            Get
                Return _conn
            End Get
        End Property

        ''' <summary>Opens (or reopens, on the last connection) a query; a statement without rows runs and leaves it closed.</summary>
        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing,
                        Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified,
                        Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
            If TypeOf ActiveConnection Is Connection Then
                _conn = DirectCast(ActiveConnection, Connection)
            ElseIf TypeOf ActiveConnection Is String Then
                _conn = New Connection() : _conn.Open(CStr(ActiveConnection))
            End If
            If _conn Is Nothing Then Throw New InvalidOperationException("The connection cannot be used to perform this operation.")
            If Source IsNot Nothing Then _Source = CStr(Source)
            If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
            If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
            Close()
            Dim sql As String = _conn.Prepare(_Source, Values)
            If sql Is Nothing Then Return
            Dim m As Match = Regex.Match(sql, "\bfrom\s+(?:main\.)?[\[""]?(\w+)[\]""]?(?:\s+(?:as\s+)?(?!(?:where|order|group|having|limit|left|right|inner|outer|cross|full|natural|join)\b)(\w+))?", RegexOptions.IgnoreCase)
            _table = If(m.Success, m.Groups(1).Value, Nothing)
            ' a plain SELECT also reads its table's rowid (a hidden last column) to write rows back by it
            Dim pre As String = If(m.Success, sql.Substring(0, m.Index), "")
            If Regex.IsMatch(pre, "^\s*select\s", RegexOptions.IgnoreCase) AndAlso Not Regex.IsMatch(sql, "\b(distinct|union|intersect|except)\b", RegexOptions.IgnoreCase) AndAlso
               pre.Split("'"c).Length Mod 2 = 1 AndAlso pre.Split("("c).Length = pre.Split(")"c).Length Then
                Try
                    If Not Read(pre & ", " & If(m.Groups(2).Success, m.Groups(2).Value, _table) & ".rowid AS __rowid " & sql.Substring(m.Index)) Then Return
                Catch ex As SqliteException
                    If Not Read(sql) Then Return
                End Try
            ElseIf Not Read(sql) Then
                Return
            End If
            _fields = New Fields(Me)
            _pos = 0
            _open = True
        End Sub

        ''' <summary>Reads a query's rows; False when it returns no columns. A last column __rowid is kept out of the fields.</summary>
        Private Function Read(ByVal sql As String) As Boolean
            _names = New List(Of String) : _types = New List(Of Type) : _rows = New List(Of Object()) : _index.Clear() : _rowidCol = -1
            Using cmd As SqliteCommand = _conn.NewCommand(sql, Values), r As SqliteDataReader = cmd.ExecuteReader()
                If r.FieldCount = 0 Then Return False
                For i As Integer = 0 To r.FieldCount - 1
                    _names.Add(r.GetName(i))
                    Dim t As Type = Nothing
                    Try
                        t = r.GetFieldType(i)
                    Catch
                    End Try
                    _types.Add(If(t, GetType(Object)))
                    If Not _index.ContainsKey(r.GetName(i)) Then _index(r.GetName(i)) = i
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    For i As Integer = 0 To r.FieldCount - 1
                        row(i) = ReadValue(r, i)
                    Next
                    _rows.Add(row)
                End While
            End Using
            If _names(_names.Count - 1) = "__rowid" Then
                _rowidCol = _names.Count - 1
                _index.Remove("__rowid") : _names.RemoveAt(_rowidCol) : _types.RemoveAt(_rowidCol)
            End If
            Return True
        End Function

        Private Shared Function ReadValue(ByVal r As SqliteDataReader, ByVal i As Integer) As Object
            Try
                ' SQLite integers come back as Long; ADO gives Integer for the int columns the code expects
                ' (late-bound overloads such as GetCompanyUrl(Integer, Integer, String) need it)
                Dim v As Object = r.GetValue(i), d As DateTime
                ' datetimes are stored as text 'yyyy-MM-dd HH:mm:ss'; ADO gives them as Date
                If TypeOf v Is String AndAlso CStr(v).Length = 19 AndAlso DateTime.TryParseExact(CStr(v), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                If TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue Then Return CInt(v)
                Return v
            Catch
                ' e.g. a DATETIME column holding text that is no date
                Try
                    Return Convert.ToString(r.GetString(i))
                Catch
                    Return DBNull.Value
                End Try
            End Try
        End Function

        Public Sub Close()
            ' Close on a recordset that is already closed is accepted here, and a pending edit is
            ' silently dropped. ADO raises an error in both cases.
            _open = False
            _rows = New List(Of Object())
            _mode = 0 : _changed.Clear() : _deleted = False
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return If(_open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Private Sub CheckOpen()
            If Not _open Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                CheckOpen()
                Return _fields
            End Get
        End Property

        ''' <summary>rs("col"), rs(i), rs!col: the Field; assigning sets its Value.</summary>
        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return Fields(Index)
            End Get
            Set(ByVal value As Object)
                Fields(Index).Value = value
            End Set
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                CheckOpen()
                Return _pos >= _rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                CheckOpen()
                Return _pos < 0 OrElse _rows.Count = 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                ' This is always the real row count here, since every row is read on Open. ADO
                ' returns -1 for the default server-side forward-only cursor.
                Return _rows.Count
            End Get
        End Property

        Public Property PageSize As Integer
            Get
                Return _pageSize
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then Throw New ArgumentException("PageSize must be at least 1.")
                _pageSize = value
            End Set
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                CheckOpen()
                Return (_rows.Count + _pageSize - 1) \ _pageSize
            End Get
        End Property

        ''' <summary>Moves to the first row of a page; reads -3 at EOF, -2 at BOF (as ADO).</summary>
        Public Property AbsolutePage As Integer
            Get
                CheckOpen()
                If _pos >= _rows.Count Then Return -3
                If _pos < 0 Then Return -2
                Return _pos \ _pageSize + 1
            End Get
            Set(ByVal value As Integer)
                CheckOpen()
                FinishEdit()
                If value < 1 Then value = 1
                _pos = CInt(Math.Min(CLng(value - 1) * _pageSize, _rows.Count))
            End Set
        End Property

        Public Sub MoveNext()
            CheckOpen()
            FinishEdit()
            If _deleted Then
                _deleted = False
            ElseIf _pos < _rows.Count Then
                _pos += 1
            End If
        End Sub

        Public Sub MovePrevious()
            ' Moving back works here whatever CursorType says, and at BOF it just stays put. ADO
            ' rejects MovePrevious on a forward-only cursor and when BOF is already True.
            CheckOpen() : FinishEdit() : _deleted = False
            If _pos >= 0 Then _pos -= 1
        End Sub

        Public Sub MoveFirst()
            CheckOpen() : FinishEdit() : _deleted = False
            _pos = 0
        End Sub

        Public Sub MoveLast()
            CheckOpen() : FinishEdit() : _deleted = False
            _pos = Math.Max(0, _rows.Count - 1)
        End Sub

        ' ---- field access -----------------------------------------------------------------------------

        Friend ReadOnly Property FieldCount As Integer
            Get
                Return _names.Count
            End Get
        End Property

        Friend Function FieldIndex(ByVal Index As Object) As Integer
            If TypeOf Index Is Field Then Index = DirectCast(Index, Field).Value
            If TypeOf Index Is String Then
                Dim i As Integer
                If _index.TryGetValue(CStr(Index), i) Then Return i
            ElseIf Index IsNot Nothing AndAlso IsNumericType(Index) Then
                Dim i As Integer = Convert.ToInt32(Index)
                If i >= 0 AndAlso i < _names.Count Then Return i
            End If
            ' This and the other errors of this stub are .NET exceptions carrying ADO's message
            ' text. Through the interop, ADO errors arrive as COMException, so a Catch written for
            ' that type will not see these.
            Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & Convert.ToString(Index))
        End Function

        Private Shared Function IsNumericType(ByVal o As Object) As Boolean
            Select Case Type.GetTypeCode(o.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Double, TypeCode.Single, TypeCode.Decimal
                    Return True
            End Select
            Return False
        End Function

        Friend Function FieldName(ByVal i As Integer) As String
            Return _names(i)
        End Function

        Friend Function FieldType(ByVal i As Integer) As Type
            Return _types(i)
        End Function

        Private Function CurrentRow() As Object()
            CheckOpen()
            If _deleted Then Throw New InvalidOperationException("Row handle referred to a deleted row.")
            If _pos < 0 OrElse _pos >= _rows.Count Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Return _rows(_pos)
        End Function

        Friend Function GetValue(ByVal i As Integer) As Object
            Return CurrentRow()(i)
        End Function

        Friend Sub SetValue(ByVal i As Integer, ByVal value As Object)
            Dim row As Object() = CurrentRow()
            If TypeOf value Is Field Then value = DirectCast(value, Field).Value
            If _mode = 0 Then
                _mode = 1
                _original = DirectCast(row.Clone(), Object())
            End If
            row(i) = If(value, DBNull.Value)
            _changed.Add(i)
        End Sub

        ' ---- writes ----------------------------------------------------------------------------------

        Public Sub AddNew(Optional ByVal FieldList As Object = Nothing, Optional ByVal Values As Object = Nothing)
            ' FieldList and Values are ignored, so the new row starts all NULL. ADO's AddNew
            ' assigns the given values to the new row.
            CheckOpen()
            FinishEdit()
            Dim row(If(_rowidCol >= 0, _rowidCol, _names.Count - 1)) As Object
            For i As Integer = 0 To row.Length - 1 : row(i) = DBNull.Value : Next
            _rows.Add(row)
            _pos = _rows.Count - 1
            _deleted = False
            _mode = 2
            _changed.Clear()
        End Sub

        Public Sub CancelUpdate()
            If _mode = 2 Then
                _rows.RemoveAt(_pos)
            ElseIf _mode = 1 Then
                _rows(_pos) = _original
            End If
            _mode = 0 : _changed.Clear()
        End Sub

        Private Sub FinishEdit()
            If _mode <> 0 Then Update()
        End Sub

        ''' <summary>Writes the pending AddNew/edit to the table; after an AddNew the row is read back (new id).</summary>
        Public Sub Update(Optional ByVal Fields As Object = Nothing, Optional ByVal Values As Object = Nothing)
            ' Fields and Values are ignored, so only values already set through Field.Value or
            ' Item are written. ADO's Update assigns the passed values first.
            CheckOpen()
            If _mode = 0 Then Return
            ' LockType is never checked before writing, so the default adLockReadOnly still lets
            ' AddNew, Update and Delete reach the table. ADO refuses these on a read-only
            ' recordset.
            Dim t As TableInfo = WriteTable()
            Dim row As Object() = _rows(_pos)
            Dim cols As New List(Of String), args As New List(Of Object)
            For Each i As Integer In _changed
                Dim decl As String = Nothing
                If Not t.Columns.TryGetValue(_names(i), decl) Then Continue For
                cols.Add(Quote(_names(i)))
                args.Add(ToDb(row(i), decl))
            Next
            If _mode = 2 Then
                Dim sql As String
                If cols.Count = 0 Then
                    sql = "INSERT INTO " & Quote(t.Name) & " DEFAULT VALUES"
                Else
                    Dim ps As New List(Of String)
                    For k As Integer = 0 To cols.Count - 1 : ps.Add("@p" & k) : Next
                    sql = "INSERT INTO " & Quote(t.Name) & " (" & String.Join(",", cols) & ") VALUES (" & String.Join(",", ps) & ")"
                End If
                _conn.RunRaw(sql, args.ToArray())
                ReadBack("rowid = last_insert_rowid()", Nothing)
            ElseIf cols.Count > 0 Then
                Dim sets As New List(Of String)
                For k As Integer = 0 To cols.Count - 1 : sets.Add(cols(k) & "=@p" & k) : Next
                Dim where As String = RowWhere(t, _original, args)
                _conn.RunRaw("UPDATE " & Quote(t.Name) & " SET " & String.Join(",", sets) & " WHERE " & where, args.ToArray())
                If t.Key IsNot Nothing AndAlso _index.ContainsKey(t.Key) Then ReadBack(Quote(t.Key) & "=@p0", {row(_index(t.Key))})
            End If
            _mode = 0 : _changed.Clear()
        End Sub

        ''' <summary>Deletes the current row from the table; MoveNext then goes to the row after it.</summary>
        Public Sub Delete(Optional ByVal AffectRecords As Integer = 1)
            ' AffectRecords is ignored, so only the current row is deleted. ADO's adAffectGroup
            ' and adAffectAll choices have no effect here.
            Dim row As Object() = CurrentRow()
            If _mode = 2 Then CancelUpdate() : Return
            Dim t As TableInfo = WriteTable()
            Dim args As New List(Of Object)
            _conn.RunRaw("DELETE FROM " & Quote(t.Name) & " WHERE " & RowWhere(t, If(_mode = 1, _original, row), args), args.ToArray())
            _mode = 0 : _changed.Clear()
            _rows.RemoveAt(_pos)
            _deleted = True
        End Sub

        Private Function WriteTable() As TableInfo
            Dim t As TableInfo = If(_table Is Nothing, Nothing, _conn.GetTable(_table))
            If t Is Nothing Then Throw New InvalidOperationException("The recordset is not updatable (no table): " & _Source)
            Return t
        End Function

        ''' <summary>WHERE for one row: its rowid, else its primary key, else all its original values (first matching row).</summary>
        Private Function RowWhere(ByVal t As TableInfo, ByVal values As Object(), ByVal args As List(Of Object)) As String
            If _rowidCol >= 0 AndAlso values(_rowidCol) IsNot DBNull.Value Then
                args.Add(values(_rowidCol))
                Return "rowid=@p" & (args.Count - 1)
            End If
            If t.Key IsNot Nothing AndAlso _index.ContainsKey(t.Key) AndAlso values(_index(t.Key)) IsNot DBNull.Value Then
                args.Add(values(_index(t.Key)))
                Return Quote(t.Key) & "=@p" & (args.Count - 1)
            End If
            Dim conds As New List(Of String)
            For i As Integer = 0 To _names.Count - 1
                Dim decl As String = Nothing
                If Not t.Columns.TryGetValue(_names(i), decl) OrElse _index(_names(i)) <> i Then Continue For
                args.Add(ToDb(values(i), decl))
                conds.Add(Quote(_names(i)) & " IS @p" & (args.Count - 1))
            Next
            Return "rowid = (SELECT rowid FROM " & Quote(t.Name) & " WHERE " & If(conds.Count = 0, "1", String.Join(" AND ", conds)) & " LIMIT 1)"
        End Function

        ''' <summary>Re-reads the current row from its table (defaults, new id, stored types).</summary>
        Private Sub ReadBack(ByVal where As String, ByVal args As Object())
            Dim row As Object() = _rows(_pos)
            Using cmd As SqliteCommand = _conn.NewCommand("SELECT *, rowid AS __rowid FROM " & Quote(_table) & " WHERE " & where, args), r As SqliteDataReader = cmd.ExecuteReader()
                If Not r.Read() Then Return
                For i As Integer = 0 To r.FieldCount - 1
                    Dim k As Integer = If(r.GetName(i) = "__rowid", _rowidCol, -1)
                    If k >= 0 OrElse _index.TryGetValue(r.GetName(i), k) Then row(k) = ReadValue(r, i)
                Next
            End Using
        End Sub

        Private Shared Function Quote(ByVal name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        ''' <summary>
        ''' How a VB value is stored: Boolean as 1/0, dates as 'yyyy-MM-dd HH:mm:ss' (a number in a date column is an
        ''' OLE day number, date-like text is normalised), "" in a numeric column as 0.
        ''' </summary>
        Friend Shared Function ToDb(ByVal v As Object, ByVal decl As String) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            decl = If(decl, "").ToUpperInvariant()
            Dim isDate As Boolean = decl.Contains("DATE") OrElse decl.Contains("TIME")
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            If TypeOf v Is DateTime Then Return TSql.FormatDate(CDate(v))
            If isDate AndAlso IsNumericType(v) Then Return TSql.FormatDate(DateTime.FromOADate(Convert.ToDouble(v)))
            If TypeOf v Is String Then
                Dim s As String = CStr(v)
                If isDate Then Return TSql.NormaliseDate(s)
                If s.Trim().Length = 0 AndAlso (decl.Contains("INT") OrElse decl.Contains("REAL") OrElse decl.Contains("FLOA") OrElse
                                               decl.Contains("DOUB") OrElse decl.Contains("NUM") OrElse decl.Contains("DEC") OrElse
                                               decl.Contains("MONEY") OrElse decl.Contains("BIT")) Then Return 0L
                Return s
            End If
            If TypeOf v Is Char Then Return CStr(v)
            Return v
        End Function
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly _rs As Recordset
        Private ReadOnly _items As New List(Of Field)

        Friend Sub New(ByVal rs As Recordset)
            _rs = rs
            For i As Integer = 0 To rs.FieldCount - 1 : _items.Add(New Field(rs, i)) : Next
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return _items(_rs.FieldIndex(Index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

End Namespace
