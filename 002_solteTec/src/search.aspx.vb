Imports ADODB

Public Class jobs_searchs
    Inherits ChannelPage

    Protected rs As Recordset

    ''' <summary>
    ''' Holds the raw stype request value; "company" searches SQL_works by job, and anything else
    ''' searches person by iname.
    ''' </summary>
    Protected stype
    ' 取查询类型名称，仅在HTML中用到
    Protected ReadOnly Property SearchTypeName() As String
        Get
            Return IIf(stype = "company", "招聘信息", "求职简历")
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Buffer = True
        stype = Request("stype")
        ' Single quotes are doubled so the value fits inside the quoted SQL literal, e.g. O'Neil
        ' becomes O''Neil.
        Dim key = Replace(Trim(Request("key")), "'", "''")
        Dim gzdd = Replace(Request("gzdd"), "'", "''")
        Dim pageno = IsNull(Request("page"), 1)
        Dim strsql
        If stype = "company" Then
            ' The value "noxz" means no gzdd filter, so only the keyword condition applies.
            If gzdd = "noxz" Then
                strsql = "select * from SQL_works  where job  like '%" & key & "%' order by id desc"
            Else
                strsql = "select * from SQL_works where job  like '%" & key & "%' and gzdd='" & gzdd & "' order by id desc"
            End If
        Else
            If gzdd = "noxz" Then
                strsql = "select * from person where  iname like '%" & key & "%' order by id desc"
            Else
                strsql = "select * from person where  iname like '%" & key & "%' and gzdd='" & gzdd & "' order by id desc"
            End If
        End If
        ' A keyset, read-only cursor is opened so that PageSize and AbsolutePage can be set below.
        rs = DBMS.Execute(strsql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' When EOF and BOF are both true there are no rows, so the script alerts, closes the
        ' window, and Response.End stops the page before paging is set.
        If rs.EOF And rs.BOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('对不起，没有符合搜索条件的记录！');")
            Response.Write("javascript:window.close();</SCRIPT>")
            Response.End()
        End If
        ' Each page holds SiteListnum rows; with 10 per page, page 3 starts at row 21.
        rs.PageSize = SiteListnum
        rs.AbsolutePage = pageno     '指定为pageno页面
    End Sub

    ''' <summary>
    ''' Releases the recordset and connection opened in Page_Load, so it must run only after the
    ''' markup has finished reading rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
