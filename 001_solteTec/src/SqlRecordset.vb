''' <summary>
''' One page of a query: Get(sql, pageSize, page) counts the rows of sql and reads only the requested page
''' (LIMIT/OFFSET over the query's own ORDER BY, which gives the same page as paging on the key column).
''' Read it like a recordset: rs("col").Value, EOF, MoveNext; AppFun.Pagination reads the paging numbers.
''' </summary>
Public Class SqlRecordset
    Private _rs As ADODB.Recordset

    Public ReadOnly Property PageCount As Integer
    Public ReadOnly Property CurrentPage As Integer
    Public ReadOnly Property RecordCount As Integer
    Public ReadOnly Property PageSize As Integer
    ''' <summary>The key column named by the caller (the page order comes from the query's ORDER BY).</summary>
    Public ReadOnly Property KeyField As String

    ''' <param name="page">1-based; clamped to 1..PageCount.</param>
    Public Shared Function [Get](ByVal sql As String, ByVal pageSize As Integer, ByVal page As Integer, Optional ByVal keyField As String = "id") As SqlRecordset
        Dim r As New SqlRecordset()
        If pageSize < 1 Then pageSize = 10
        r._PageSize = pageSize
        r._KeyField = keyField
        r._RecordCount = CInt(DBMS.ExecScalar("SELECT COUNT(*) FROM (" & sql & ") AS sqlrecordset_count"))
        r._PageCount = (r._RecordCount + pageSize - 1) \ pageSize
        If page > r._PageCount Then page = r._PageCount
        If page < 1 Then page = 1
        r._CurrentPage = page
        r._rs = DBMS.ExecCommand(sql & " LIMIT ? OFFSET ?", pageSize, CLng(page - 1) * pageSize)
        Return r
    End Function

    Default Public ReadOnly Property Item(ByVal index As Object) As Object
        Get
            Return _rs(index)
        End Get
    End Property

    Public ReadOnly Property Fields As ADODB.Fields
        Get
            Return _rs.Fields
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            Return _rs.State <> ADODB.ObjectStateEnum.adStateOpen OrElse _rs.EOF
        End Get
    End Property

    Public Sub MoveNext()
        _rs.MoveNext()
    End Sub

    Public Sub Close()
        _rs.Close()
    End Sub
End Class
