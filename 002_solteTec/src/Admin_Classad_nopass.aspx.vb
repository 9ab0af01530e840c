' Lists ads still waiting for approval (mark = 0) and lets an administrator delete or approve them
' in bulk. A "del" or "audit" action runs first, so the list query that follows already reflects
' the change. Both actions read a comma-separated "adid" value; approving sets mark to 1, which
' drops those ads from this list. Filtering, paging and cleanup follow the same
' keyword-before-type pattern as the other ad lists.
Imports ADODB
Imports System
Imports System.Web
Imports System.Web.UI.WebControls

Public Class Admin_Classad_nopass
    Inherits AdminPurviewPage
    Protected Rs_Lei As Recordset
    Protected Rs As Recordset
    Protected keyword
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Classad"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sql, Page, typeid
        If Request("action") = "del" Then
            Call DelAll()
        ElseIf Request("action") = "audit" Then
            Call Audit()
        End If
        keyword = Request.Form("keyword")
        typeid = Request("type")
        If keyword <> "" Then
            sql = "select * from Asean_classad where ( title like '%" & Replace(keyword, "'", "''") & "%' or text like '%" & Replace(keyword, "'", "''") & "%' ) and mark=0 order by adid desc"
        Else
            If AppFun.IsNull(typeid) Then
                sql = "select * from Asean_classad where mark=0 order by adid desc"
            Else
                sql = "select * from Asean_classad where type='" & Replace(typeid, "'", "''") & "' and mark=0 order by adid desc"
            End If
        End If
        Rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Page = AppFun.IsNull(Request("page"), 1)
        Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            Rs.AbsolutePage = Page
        End If
        Rs_Lei = DBMS.Execute("select * from Asean_classadtype", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub
    Public Sub DelAll()
        Dim sql, postids
        Dim rses As String()
        Dim id As String
        ' Outer spaces and stray edge commas are removed first, so "3,4,5," becomes "3,4,5".
        postids = AppFun.IsNull(Request("adid"), "").Trim().Trim(","c)
        If AppFun.IsNull(postids) Then
            Exit Sub
        End If
        rses = Split(postids, ",")
        For Each id In rses
            ' Pieces that are not numeric are skipped one by one, so "3,x,5" still deletes 3 and
            ' 5.
            If Not IsNumeric(id) Then Continue For
            sql = "delete from Asean_classad where adid=" & id
            DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            ' The generated detail page is removed together with the database row.
            MakeHtml.DeleteHtmlPage("Classad", "detail", id, Nothing)
        Next
        AppFun.ShowAlertMessage("删除成功！")
    End Sub
    Public Sub Audit()
        Dim sql, postids
        postids = AppFun.IsNull(Request("adid"), "").Trim().Trim(","c)
        If AppFun.IsNull(postids) Then
            Exit Sub
        End If
        ' Unlike DelAll, the list is accepted only as a whole: "3, 5" passes, but "3,x" fails and
        ' nothing is approved.
        If Not System.Text.RegularExpressions.Regex.IsMatch(postids, "^\s*\d+\s*(,\s*\d+\s*)*$") Then
            Exit Sub
        End If
        sql = "update Asean_classad set mark=1 where adid in (" & postids & ")"
        DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        AppFun.ShowAlertMessage("审核成功！")
    End Sub
    ''' <summary>
    ''' Expects Page_Load to have opened both recordsets; closes them and then the connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        Rs_Lei.Close()
        Rs_Lei = Nothing
        DBMS.Close()
    End Sub
End Class
