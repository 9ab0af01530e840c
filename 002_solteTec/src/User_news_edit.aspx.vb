Option Explicit On 
Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports System.Web.HttpContext
Public Class user_User_news_edit
    Inherits MemberLoginPage

    ''' <summary>
    ''' This holds the article being edited, opened with a pessimistic lock so the same row can be
    ''' written on post, and it is closed in Page_Loaded.
    ''' </summary>
    Protected ers As Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim id As Object = IsNull(Me.Request.QueryString("id"), 0)
        ' An id of 0 covers a missing query string value through the IsNull fallback.
        If id = 0 Then ShowErrorMessage("ID号不正确！")
        ers = execute("select * from Asean_CoNews where id=" & CLng(id), adOpenKeyset, adLockPessimistic)
        ' The stored userid is compared as text with the cookie user, so an unknown id and another
        ' member's article get the same not-found message.
        If ers.eof OrElse ers.Fields("userid").value.ToString() <> CookieUserID.ToString() Then ShowErrorMessage("没有找到相应的新闻记录！|")
        ' Without a Send=ok post, the loaded row only fills the form.
        If Me.Request.Form("Send") = "ok" Then
            ' hits, Passed and the other flags are left as stored, unlike the add page, which sets
            ' them to zero.
            ers.Fields("BigClassID").value = CLng(Me.Request.Form("BigClassID"))
            ers.Fields("Title").value = Me.Request.Form("Title")
            ers.Fields("Author").value = IsNull(Me.Request.Form("Author"), "不详")
            ers.Fields("Source").value = IsNull(Me.Request.Form("Source"), "不详")
            ers.Fields("EditAuthor").value = IsNull(Me.Request.Form("EditAuthor"), "不详")
            ers.Fields("keyword").value = Me.Request.Form("keyword")
            ers.Fields("Content").value = Me.Request.Form("Content")
            ers.Fields("Rate").value = Me.Request.Form("Rate")
            ers.Fields("SmlClassid").value = IsNull(Me.Request.Form("SmlClassid"), 0)
            ers.Fields("Isphoto").value = IsNull(Me.Request.Form("Isphoto"), 0)
            ers.Fields("photo").value = Me.Request.Form("Photo")
            ers.Fields("Biaoticolor").value = Me.Request.Form("Biaoticolor")
            ers.Fields("userid").value = CookieUserID
            ers.update
            ers.close
            ers = Nothing
            ShowAlertMessage("新闻添加成功，将在管理员审核之后发布出来！", "user_news_list.aspx", true)
        End If
    End Sub

    Protected Overloads Sub Page_Loaded()
        ers.close
        ers = Nothing
        DBMS.close()
    End Sub

End Class
