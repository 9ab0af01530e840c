Imports System.Data.OleDb
Imports System

''' <summary>
''' Lets a logged-in member submit a feedback question. When the posted addnotepad field is "ok",
''' add inserts the form values into Asean_feedback. The page then loads the member's province,
''' city, email, phone and name into Rsm for the form. Page_Loaded closes Rsm and the connection, so
''' Rsm must have been opened first.
''' </summary>
Public Class user_user_question_add
    Inherits MemberLoginPage
    Protected Rsm As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Form("addnotepad") = "ok" Then
            add()
        End If

        Rsm = DBMS.Execute("select M_Province,M_city,M_email,M_tel,M_name from Asean_Member where m_userid='" + Replace(AppConst.CookieUserID, "'", "''") + "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

    End Sub
    Public Sub add()
        Dim rsx As Object = DBMS.Execute("select * from Asean_feedback", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        rsx.addnew()
        rsx("name").Value = Request.Form("name")
        rsx("comment").Value = Request.Form("comment")
        rsx("sender_email").Value = Request.Form("sender_email")
        rsx("title").Value = Request.Form("title")
        ' New entries start with pass and showye at 0, and the approved list only shows rows with
        ' pass='1', so a submission stays hidden there until pass changes.
        rsx("pass").Value = 0
        rsx("showye").Value = 0
        rsx("tel").Value = Request.Form("tel")
        rsx("f_datetime").Value = Date.Now
        rsx("uid").Value = AppConst.CookieUserID
        rsx.update()
        rsx.close()
        rsx = Nothing
        Response.Write("<script language=""javascript"">alert(""添加成功!\n我们会及时的给您审核！"");location.href=""user_question_all.aspx""</script>")
    End Sub
    Protected Sub Page_Loaded()
        Rsm.Close()
        Rsm = Nothing
        DBMS.Close()
    End Sub

End Class
