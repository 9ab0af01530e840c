Option Strict Off
Imports System
Imports ADODB


Public Class user_user_website_editlink
    Inherits MemberLoginPage
    Protected rse As Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Request.Form("send") = "isok" Then Add()
        ' Val turns a missing or non-numeric id into 0. Both this query and the one in Add filter
        ' on L_userID, so a member only reaches their own links.
        rse = DBMS.Execute("select * from Asean_Userfriendlink where id=" & Val(Request.QueryString("id")) & " and L_userID='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

    End Sub
    Public Sub Add()
        Dim id, rs
        ' CLng throws on a non-numeric id, unlike the Val used in Page_Load.
        id = CLng(Request.Form("id"))
        ' The record is opened with a dynamic cursor and pessimistic locking so that the edits
        ' below can be written back with Update.
        rs = DBMS.Execute("select * from Asean_Userfriendlink where id=" & id & " and L_userID='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        rs("L_title").Value = Request.Form("L_title")
        rs("L_type").Value = Request.Form("L_type")
        rs("L_logo").Value = Request.Form("L_logo")
        rs("L_comment").Value = Request.Form("L_comment")
        rs("L_unit").Value = Request.Form("L_unit")
        rs.Update()
        rs.Close()
        rs = Nothing
        ' After the update, the success alert sends the user back to the link list.
        AppFun.ShowAlertMessage("您的友情链接修改已成功!", "user_website_link.aspx", True)
        If Err.Number <> 0 Then
            AppFun.ShowErrorMessage("对不起！程序在写入图片库的过程中发生了错误！|请与管理员联系！|")
        End If
    End Sub
    Protected Sub Page_Loaded()
        rse.Close()
        rse = Nothing
        DBMS.Close()
    End Sub
End Class
