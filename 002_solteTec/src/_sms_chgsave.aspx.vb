Imports solteTec.DBMS, solteTec.AppFun
Imports solteTec.AppConst

''' <summary>
''' Saves the signed-in member's edited profile and an optional password change to Asean_Member,
''' then the company fields to Asean_Company.
''' </summary>
Public Class SMS_chgsave
    Inherits MemberSmsPage

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim rspwd As Object = Request.Form("pwd")
        Dim oldpwd As Object = MD5Encrypt(Request.Form("oldpwd"), CookieUserID)
        Dim rs As Object = Execute("select * from Asean_Member where M_userid='" & Replace(CStr(CookieUserID), "'", "''") & "'", 1, 3)
        ' A non-empty oldpwd whose hash differs from the stored one stops the request at
        ' Response.End, so none of the fields below are saved.
        If NotNull(Request.Form("oldpwd")) AndAlso oldpwd <> rs("M_Password").Value Then
            Response.Write("<script>alert('   旧密码验证错误，你无权更改该用户资料！');history.go(-1)</script>")
            rs.close()
            Response.End()
        ElseIf NotNull(Request.Form("oldpwd")) AndAlso oldpwd = rs("M_Password").Value AndAlso NotNull(rspwd) Then
            rs("M_Password").Value = MD5Encrypt(CStr(rspwd), CookieUserID)
            ' Puts the request's MemberLogin cookie into the response so that the new hash set
            ' next is sent back to the browser.
            Response.Cookies.Set(Request.Cookies("MemberLogin"))
            Response.Cookies("MemberLogin")("Dallerio_pass") = rs("M_Password").Value
        End If
        ' Runs on every path that reaches here, overwriting each column with the posted value.
        rs("M_name").Value = Request.Form("M_name")
        rs("M_qm").Value = Request.Form("M_qm")
        rs("M_sex").Value = Request.Form("M_sex")
        rs("M_old").Value = Request.Form("M_old")
        rs("M_star").Value = Request.Form("M_star")
        rs("M_Province").Value = Request.Form("M_Province")
        rs("M_city").Value = Request.Form("M_city")
        rs("M_Email").Value = Request.Form("M_email")
        rs("M_zipcode").Value = Request.Form("M_zipcode")
        rs("M_adder").Value = Request.Form("M_adder")
        rs("M_tel").Value = Request.Form("M_tel")
        rs.update()
        rs.close()
        ' The same user id keys the company row; rs is reused after the member recordset is
        ' closed.
        rs = Execute("select * from Asean_Company where C_userid='" & Replace(CStr(CookieUserID), "'", "''") & "'", 1, 3)
        rs("C_url").Value = Request.Form("C_url")
        rs("C_jobs").Value = Request.Form("C_jobs")
        rs("C_name").Value = Request.Form("C_name")
        rs.update()
        rs.close()
        rs = Nothing
        Response.Write("<script>alert('更改资料成功！');window.close();</script>")
    End Sub

    Protected Sub Page_Loaded()
        Close()
    End Sub

End Class
