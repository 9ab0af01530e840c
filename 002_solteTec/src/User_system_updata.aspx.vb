' When the posted form field Strsend equals "isok", reg first saves an application row built from
' the form and the cookie user ID, then shows an alert that points to User_system_main.aspx.
' Page_Load then loads the member row and the company name and job title into mRs and cRs for the
' page to read. If no member row matches, it shows a login-timeout error. Page_Loaded later closes
' both recordsets and the connection.
Imports System.DateTime
Public Class user_User_system_updata
    Inherits MemberLoginPage
    Protected mRs As ADODB.Recordset
    Protected cRs As ADODB.Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.Request.Form("Strsend") = "isok" Then
            reg()
        End If
        ' Single quotes in the cookie user ID are doubled before it goes into the SQL literal, so
        ' O'Neil becomes O''Neil.
        mRs = DBMS.Execute("Select * from Asean_Member where M_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 1, 1)
        If mRs.EOF Then
            AppFun.ShowErrorMessage("登录超时或非法登录！")
        End If
        cRs = DBMS.Execute("Select C_name,C_jobs from Asean_Company where C_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 1, 1)
    End Sub
    Sub reg()
        Dim username, userpass
        Dim Rss
        username = Me.Request.Form("loginId")
        userpass = Me.Request.Form("password")
        ' Cursor type 2 with lock type 3 gives a dynamic, optimistic recordset, which AddNew and
        ' Update need.
        Rss = DBMS.Execute("select * from Asean_sendmember", 2, 3)
        Rss.addnew
        Rss("M_type").Value = Me.Request.Form("type")
        Rss("M_userid").Value = AppConst.CookieUserID
        Rss("M_name").Value = Me.Request.Form("firstName")
        Rss("M_sex").Value = Me.Request.Form("sex")
        Rss("M_company").Value = Me.Request.Form("companyName")
        Rss("M_job").Value = Me.Request.Form("jobTitle")
        ' Three form fields are joined with hyphens, so 86, 10 and 1234567 become "86-10-1234567";
        ' empty fields still leave "--".
        Rss("M_tel").Value = Me.Request.Form("phoneCountry") & "-" & Me.Request.Form("phoneArea") & "-" & Me.Request.Form("phoneNumber")
        Rss("M_mobile").Value = Me.Request.Form("mobileNo")
        Rss("M_email").Value = Me.Request.Form("Email")
        Rss.update()
        Rss.close()
        Rss = nothing
        AppFun.ShowAlertMessage("提示：您的申请表单已提交成功!", "User_system_main.aspx", True)
    End Sub
    ''' <summary>
    ''' Both recordsets must already be open here, because they are closed without any check.
    ''' </summary>
    Protected Sub Page_Loaded
        mRs.Close()
        mRs = nothing
        cRs.Close()
        cRs = nothing
        DBMS.Close()
    End Sub

End Class
