' Edits one Asean_feedback row, opened by the id value with an optimistic-lock keyset cursor. An
' id that is absent becomes 0, and a non-numeric id makes CLng throw. When act is save, the posted
' comment, title, pass and recontent fields are copied in and the reply time is set. The row is
' then updated, and an alert is shown before returning to the list page.
Partial Public Class Admin_Admin_questionedit
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Guestbook"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Rs = DBMS.Execute("select * from Asean_feedback where ID=" & CLng(AppFun.IsNull(Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Request("act") = "save" Then
            Rs.Fields("comment").Value = Request.Form("comment")
            Rs.Fields("title").Value = Request.Form("title")
            ' Every save sets retime to the current time; f_datetime is only filled in when it is empty.
            If IsDBNull(Rs.Fields("f_datetime").Value) Then Rs.Fields("f_datetime").Value = DateTime.Now
            Rs.Fields("pass").Value = Request.Form("pass")
            Rs.Fields("recontent").Value = Request.Form("recontent")
            Rs.Fields("retime").Value = DateTime.Now
            Rs.Update()
            Rs.Close()
            Rs = Nothing
            AppFun.ShowAlertMessage("修改成功！", "Admin_questionlist.aspx", True)
        End If
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
