Imports ADODB
Public Class user_User_company_html
    Inherits MemberLoginPage
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Members whose GetMemberHabitus value is above 3 get their index built at once; the rest
        ' are queued through MakeHtml when it is usable, or else get an alert.
        If AppFun.GetMemberHabitus(Nothing) > 3 then
            ' This lets a failure in CreateMemberIndex fall through to the Err.Number check, so
            ' the page writes an error message and does not redirect.
            On Error Resume Next
            AppFun.CreateMemberIndex(AppConst.CookieUserID)
            If err.Number<>0 Then
                Response.Write("生成时产生错误!" )
            Else
                Response.Redirect("User_company_htmlok.aspx")
            End If	
        Else
            if MakeHtml.IsUsable then
                Dim id as Integer 
                Dim mt as New MakeTask("生成会员" & AppConst.CookieUserID & "的企业信息")
                id=CInt(AppFun.GetMemberInfo(AppConst.CookieUserID,"ID"))
                ' Queues a render of the member's Company/detail.aspx page, keyed by the numeric
                ' ID from their member record.
                mt.AddMakeEntity("Company/detail.aspx?id=" & id,MakeHtml.GetDetailHtml(id, Nothing), True, False, Nothing) 
                MakeHtml.AddTask(mt, True) 
            Else
                AppFun.ShowAlertMessage("您的会员级别不够，请与"&AppConst.SiteName &"联系！","User_system_error.aspx?Action=system",True)               
            End If
        End if
    End Sub

End Class
