''' <summary>
''' Stores a job seeker's letter to the owner of a job posting. The posting's uname becomes the
''' recipient and the logged-in person's iname the sender name. The HTML-encoded text is inserted as
''' a new Asean_worksbox row with newmail=0 and the current time.
''' </summary>
Public Class jobs_person_sendmail
    Inherits JobLoginPage
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '求职者从职位页给招聘单位发求职信（Asean_worksbox）
        Dim reid, sendname, mailtext, cs
        Response.Buffer = True
        cs = DBMS.ExecCommand("select uname from Asean_works where id=?", Val(Request("id")))
        If Not cs.EOF Then reid = cs("uname").Value
        If AppFun.IsNull(reid) Then AppFun.ShowAlertMessage("对不起，该职位不存在或已被删除！", "history.go(-1)", True)
        cs = DBMS.ExecCommand("select iname from person where uname=?", PersonId)
        If Not cs.EOF Then sendname = cs("iname").Value

        mailtext = Server.HtmlEncode(Request("mailtext"))
        ' An empty letter ends the response without inserting anything.
        If mailtext = "" Then
            Response.End()
        End If

        ' Selecting id=0 gives an empty updatable recordset that is used only to add the new row.
        cs = DBMS.Execute("select * from Asean_worksbox where id=0", ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        cs.addnew()
        cs("reid").value = reid
        cs("senduid").value = PersonId
        cs("sendname").value = sendname
        cs("title").value = Request("title")
        cs("mailtext").value = mailtext
        cs("newmail").value = 0
        cs("sdate").value = Now
        cs.update()
        cs.close()

        AppFun.ShowAlertMessage("求职信发送成功！", "main.aspx", True)
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
