' Lists Asean_xunjia records newest first, one page at a time, optionally filtered by a keyword
' matched against Formemail, toemail and title. When the request carries id, those ids are deleted
' first, so the list built afterwards already leaves them out. Rs stays open for the page and is
' closed with the connection in Page_Loaded.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB

Imports solteTec.Utils
Imports solteTec.AppConfig
Imports solteTec.AppFun
Imports solteTec.DBMS

Public Class Admin_Admin_xunjialist
    Inherits solteTec.AdminPurviewPage

    Protected Rs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Xunjia"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '//删除数据
        If Not IsNull(Request("id")) Then del()
        '//显示数据
        Dim keyword As Object = Request.QueryString("keyword")
        Dim sql As Object = "select * from Asean_xunjia"
        If Not IsNull(keyword) Then
            ' Single quotes are doubled so that the keyword stays inside the LIKE literals.
            keyword = Replace(keyword, "'", "''")
            sql = sql & " where Formemail like '%" & keyword & "%' or toemail like '%" & keyword & "%' or title like '%" & keyword & "%' "
        End If
        sql = sql & " order by id desc"
        Rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only when there are rows; IsNull is given 1 as the page fallback.
        If Not Rs.eof Then
            Rs.AbsolutePage = IsNull(Request("page"), 1)
        End If
    End Sub
    Public Sub del()
        Dim ids As Object = Request("id")
        If Not IsNull(ids) Then
            ' id may hold several comma-separated ids, so "3,7" deletes rows 3 and 7, and CLng
            ' makes each piece numeric.
            Dim arr_uid As Object = Split(ids, ",")
            For i As Object = 0 To UBound(arr_uid)
                DBMS.ExecNonQuery("delete from Asean_xunjia where id=" & CLng(arr_uid(i)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Next i
        End If
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
