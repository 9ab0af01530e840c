' Lists the classified ads whose mark is not zero, newest adid first, and loads the whole category
' table beside them for the page's markup. The list is filtered by a posted keyword matched
' against title and text, or, when no keyword is posted, by a category name taken from the "type"
' request value. Rs is left positioned on the requested page, and CheckHtml reads whichever row Rs
' is currently on. Page_Loaded closes both recordsets and the connection that Page_Load opened.
Imports ADODB
Imports System
Imports System.Web
Imports System.Web.UI.WebControls

Public Class Admin_Classad_MakeHtml
    Inherits AdminPurviewPage
    Protected Rs As Recordset
    Protected Rs_Lei As Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Classad"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim keyword, typeid, sql
        keyword = Request.Form("keyword")
        ' A posted keyword takes priority, so any "type" value is ignored while one is present;
        ' single quotes are doubled to keep each value inside its SQL literal.
        If Not AppFun.IsNull(keyword) Then
            sql = "select * from Asean_classad where ( title like '%" & Replace(keyword, "'", "''") & "%' or text like '%" & Replace(keyword, "'", "''") & "%' )  and mark<>0 order by adid desc"
        Else
            If AppFun.IsNull(Request("type")) Then
                sql = "select * from Asean_classad where mark<>0 order by adid desc"
            Else
                sql = "select * from Asean_classad where type='" & Replace(Request("type"), "'", "''") & "' and mark<>0 order by adid desc"
            End If
        End If
        Rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            ' AbsolutePage is set only when rows exist, and defaults to page 1 when "page" is
            ' absent.
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
        Rs_Lei = DBMS.Execute("select * from Asean_classadtype", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub
    ''' <summary>
    ''' Looks for the detail file generated for the current ad under the Classad folder; if it is
    ''' missing, the generate link is drawn in red to mark a first-time generation.
    ''' </summary>
    Protected Function CheckHtml()
        Dim id As Integer, filepath As String
        id = Rs.Fields("adid").Value
        filepath = MakeHtml.GetDetailHtml(id, Nothing)
        filepath = IO.Path.Combine(AppConst.SiteRootPath, "Classad/" & filepath)
        If System.IO.File.Exists(filepath) Then
            Return String.Format("<a href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}' title='重新生成该企业信息'>生成</a>", "Classad", id)
        Else
            Return String.Format("<a style='color:red' href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}' title='首次生成该企业信息'>生成</a>", "Classad", id)
        End If
    End Function
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        Rs_Lei.Close()
        Rs_Lei = Nothing
        DBMS.Close()
    End Sub
End Class
