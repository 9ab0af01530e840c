Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Public Class user_User_news_add
    Inherits MemberLoginPage

    ''' <summary>
    ''' On a post with Send=ok, one news row owned by the current member is appended; any other
    ''' request only renders the form.
    ''' </summary>
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Request.Form("Send") = "ok" Then
            ' The whole table is opened only so AddNew can be used on it; no existing row is read.
            Dim rs As Object = execute("select * from Asean_CoNews", adOpenKeyset, adLockPessimistic)
            rs.addnew
            ' CLng raises an error when BigClassID is empty or not numeric, before Update is
            ' reached.
            rs("BigClassID").value = CLng(Me.Request.Form("BigClassID"))
            rs("Title").value = Me.Request.Form("Title")
            ' Author, Source and EditAuthor fall back to 不详 through IsNull.
            rs("Author").value = IsNull(Me.Request.Form("Author"), "不详")
            rs("Source").value = IsNull(Me.Request.Form("Source"), "不详")
            rs("EditAuthor").value = IsNull(Me.Request.Form("EditAuthor"), "不详")
            rs("keyword").value = Me.Request.Form("keyword")
            ' New articles start with zero hits and every flag cleared; Passed=0 is what keeps
            ' them hidden until an administrator approves them, as the success message says.
            rs("hits").value = 0
            rs("Content").value = Me.Request.Form("Content")
            rs("Rate").value = Me.Request.Form("Rate")
            rs("SmlClassid").value = IsNull(Me.Request.Form("SmlClassid"), 0)
            rs("Passed").value = 0
            rs("Toutiao").value = 0
            rs("Binpai").value = 0
            rs("Tuijian").value = 0
            rs("Guding").value = 0
            rs("Isphoto").value = IsNull(Me.Request.Form("Isphoto"), 0)
            rs("photo").value = Me.Request.Form("Photo")
            rs("Biaoticolor").value = Me.Request.Form("Biaoticolor")
            rs("Deled").value = 0
            ' userid ties the row to the member; the edit, list and delete pages all filter on it.
            rs("userid").value = CookieUserID
            rs("inputtime").value = DateTime.Now
            rs.update
            rs.close
            rs = Nothing
            ShowAlertMessage("新闻添加成功，将会在管理员审核通过之后显示出来！", "user_news_list.aspx", true)
        End If

    End Sub
    
    Protected Overloads Sub Page_Loaded()
        DBMS.close()
    End Sub
End Class
