' Admin page that edits one advertisement record. When action is "add", it checks that the named
' member exists, writes the submitted fields into the Asean_adlist row whose id matches, and
' redirects to the list with the typeid and unit it came from. Every load then opens eRs read-only
' on that row, and Page_Loaded later closes it along with DBMS.
Imports ADODB

Public Class Admin_Admin_adv_edit
    Inherits AdminPurviewPage
    Protected eRs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Adv"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim _typeid = AppFun.IsNull(Request("typeid"), 0), _unit = Request("unit"), value, rs
        If Request("action") = "add" Then
            ' Single quotes are doubled so the name stays a single SQL literal: O'Neil becomes
            ' O''Neil.
            value = DBMS.ExecScalar("select * from Asean_Member where M_userid='" & Replace(Request("A_userid"), "'", "''") & "'")
            If value = 0 Then
                Response.Write("<script language=javascript>alert(""输入的会员名不存在！"");history.go(-1)</script>")
                ' Stops the response, so no update is made when the member check yields 0.
                Response.End()
            End If
            rs = DBMS.Execute("select * from Asean_adlist where id=" & Val(Request("id")), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            rs("A_userid").Value = Request("A_userid")
            rs("A_typeid").Value = Request("typeid")
            rs("A_sortid").Value = Request("sortid")
            rs("A_jifen").Value = Request("A_jifen")
            rs("A_starttime").Value = Request("A_starttime")
            rs("A_endtime").Value = Request("A_endtime")
            rs("A_rebate").Value = Request("A_rebate")
            rs("A_pic").Value = Request("A_pic")

            rs("A_website").Value = Request("A_website")
            rs("A_explain").Value = Request("A_explain")
            rs("A_webname").Value = Request("A_webname")
            ' Only A_unit goes through AppFun.IsNull; the other fields take the request values as
            ' sent.
            rs("A_unit").Value = AppFun.IsNull(Request("A_unit"), 0)
            rs.update()
            rs.Close()
            rs = Nothing

            AppFun.ShowAlertMessage("广告修改成功", "Admin_Adv_list.aspx?typeid=" & _typeid & "&unit=" & _unit & "", True)
        End If
        eRs = DBMS.Execute("select * from Asean_adlist where id='" & Replace(CStr(AppFun.IsNull(Request("id"), 0)), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        eRs.Close()
        eRs = Nothing
        DBMS.Close()
    End Sub
End Class
