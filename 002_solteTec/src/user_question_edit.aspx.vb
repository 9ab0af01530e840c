Imports System.Data.OleDb
Imports System

''' <summary>
''' Edits one of the member's own feedback entries. When addnotepad is "ok", the entry whose id is
''' strid and whose uid matches the cookie user is overwritten from the form and reset to pass 0 and
''' showye 0, so it needs approval again. mRs then loads the entry named by the id parameter for
''' display, and Page_Loaded closes mRs and the connection.
''' </summary>
Public Class user_user_question_edit
    Inherits MemberLoginPage

    Protected mRs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request("addnotepad") = "ok" Then
            ' Val turns a non-numeric strid into 0. Because of the uid filter, another member's id
            ' matches no row, so the EOF check skips the update.
            Dim rsx As Object = DBMS.Execute("select * from Asean_feedback where uid='" + Replace(AppConst.CookieUserID, "'", "''") + "' And id=" & Val(AppFun.IsNull(Request("strid"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rsx.EOF Then
                rsx("comment").Value = Request.Form("comment")
                rsx("name").Value = Request.Form("name")
                rsx("sender_email").Value = Request.Form("sender_email")
                rsx("title").Value = Request.Form("title")
                rsx("tel").Value = Request.Form("tel")
                rsx("pass").Value = 0
                rsx("showye").Value = 0
                rsx("f_datetime").Value = Date.Now
                rsx("uid").Value = AppConst.CookieUserID
                rsx.update()
                Response.Write("<script language=javascript>" & vbCrLf & _
                "alert(""问答修改成功，点击返回我提交的问答页面！"");" & vbCrLf & _
                "location='user_question_list.aspx'" & vbCrLf & _
                "</script>")
            End If
            rsx.close()
            rsx = Nothing
        End If
        mRs = DBMS.Execute("select * from Asean_feedback where uid='" + Replace(AppConst.CookieUserID, "'", "''") + "' And id=" & Val(AppFun.IsNull(Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    Protected Sub Page_Loaded()
        mRs.Close()
        mRs = Nothing
        DBMS.Close()
    End Sub
End Class
