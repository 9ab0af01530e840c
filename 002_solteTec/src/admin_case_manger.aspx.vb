''' <summary>
''' Lists Asean_case rows page by page, first adding or deleting rows depending on the action
''' request value. For "save" it trims each field and strips single quotes. An empty title, siteurl
''' or unit gets a browser alert that goes back one page and ends the response. Otherwise it appends
''' a row through an optimistic keyset recordset, with updatetime set to now. "del" deletes the row
''' whose id, passed through Val, matches. "delall" takes the posted comma-separated ids, trims
''' surrounding commas, runs each piece through Val and deletes them all in one IN list, so ",3,7x,"
''' becomes IN (3,7), while an empty inner piece becomes 0. Whatever the action, Rs is then reopened
''' read-only over all rows, newest id first. Its PageSize comes from AppConst.SiteListnum, and only
''' when rows exist is AbsolutePage set from the page value, which defaults to 1. Page_Loaded closes
''' Rs and the DBMS connection.
''' </summary>
Public Class Admin_case_manger
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Case"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        If Me.Request("action") = "save" Then
            Dim casetitle, casecomment, casesiteurl, casenuit, caseontop, caseupphoto
            casetitle = Replace(Trim(Me.Request("title")), "'", "")
            casecomment = Replace(Trim(Me.Request("Comment")), "'", "")
            casesiteurl = Replace(Trim(Me.Request("siteurl")), "'", "")
            casenuit = Replace(Trim(Me.Request("unit")), "'", "")
            caseontop = Replace(Trim(Me.Request("ontop")), "'", "")
            caseupphoto = Replace(Trim(Me.Request("upphoto")), "'", "")
            If casetitle = "" Then
                Response.Write("<script>alert('请输入成功案例名称！！！');history.go(-1);</Script>")
                Response.End()
            Else
                If casesiteurl = "" Then
                    Response.Write("<script>alert('请输入链接地址！！！');history.go(-1);</Script>")
                    Response.End()
                Else
                    If casenuit = "" Then
                        Response.Write("<script>alert('是否为推荐成功案例？');history.go(-1);</Script>")
                        Response.End()
                    End If
                End If
            End If
            Rs = DBMS.Execute("select * from Asean_case", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Rs.AddNew()
            Rs("title").Value = casetitle
            Rs("Comment").Value = casecomment
            Rs("siteurl").Value = casesiteurl
            Rs("unit").Value = casenuit
            Rs("ontop").Value = caseontop
            Rs("upphoto").Value = caseupphoto
            Rs("updatetime").Value = Date.Now
            Rs.Update()
            rs.close()
            rs = Nothing
        Else
            If Me.Request("action") = "del" Then
                DBMS.ExecNonQuery("Delete From Asean_case Where id=" & Val(AppFun.IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Else
                If Me.Request("action") = "delall" Then '批量删除
                    Dim Idword = AppFun.IsNull(Me.Request.Form("id"), "").Trim()
                    Dim CId
                    CId = Idword.Trim(New Char() {","c})
                    If AppFun.NotNull(CId) Then
                        Dim SafeIds As String = String.Join(",", CStr(CId).Split(","c).Select(Function(s) Val(s).ToString()))
                        DBMS.ExecNonQuery("Delete From Asean_case Where id IN (" & SafeIds & ")", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                End If
            End If
        End If
        Rs = DBMS.Execute("select * from Asean_case order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rs.PageSize = AppConst.SiteListnum '设置每页显示记录数
        If Not Rs.EOF Then
            Rs.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
        End If
    End Sub

    Protected Sub Page_Loaded()
        Rs.close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
