Imports ADODB

Public Class Sitemb_Products_Detail
    Inherits SafePage
    '产品详细信息

    Protected rsp As Recordset
    Protected pageUrl As String

    Public Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Val turns the id parameter, which defaults to 0, into a number, so only a numeric value
        ' reaches the SQL.
        Dim sql = "SELECT P_name,id,P_smallPic,P_pattern,p_userid,P_pic,P_Explain,P_from,P_safe from Asean_Productscn where id=" & Val(AppFun.IsNull(Request("id"), 0))
        rsp = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If (rsp.EOF) Then AppFun.ShowAlertMessage("产品代码无效！")

        ' Protected products require a cookie whose decrypted forms ticket name matches the owner
        ' id, compared case-insensitively; otherwise the visitor is sent to the password page.
        If AppFun.IsTrue(rsp("P_safe").Value) Then

            Dim userid = rsp("p_userid").Value
            Dim tuserid = AppFun.GetCookie("Strsafe_pwd", Nothing)

            If AppFun.IsNull(tuserid) OrElse LCase(System.Web.Security.FormsAuthentication.Decrypt(tuserid).Name) <> LCase(userid) Then
                Response.Redirect("New_ProductsPwd.aspx?userid=" & userid & "&Strerr=想要查看本公司的加密产品？", True)
            End If

        End If

        ' pageUrl joins the site URL with the raw request path and query.
        pageUrl = AppConst.SiteUrl & Request.RawUrl

    End Sub

    Protected Sub Page_Loaded()
        rsp.Close()
        rsp = Nothing
        DBMS.Close()
    End Sub
End Class
