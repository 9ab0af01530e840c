''' <summary>
''' Edits one Asean_case row identified by the id request value. When a non-empty send value
''' arrives, modify opens that row with a dynamic, pessimistic cursor and copies title, Comment,
''' siteurl, unit, ontop and upphoto from the form. It then stamps updatetime with the current time,
''' saves and closes the recordset, and shows a success alert leading to case_manger.aspx. Page_Load
''' afterwards reads the same row read-only into Rs for display. Page_Loaded closes Rs and the
''' connection.
''' </summary>
Public Class Admin_case_edit
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Case"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Request("send") <> "" Then
            modify()
        End If
        Rs = DBMS.Execute("select * from Asean_case where id=" & Val(AppFun.IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

    End Sub

    Public Sub modify()
        Dim datainfo
        datainfo = DBMS.Execute("SELECT * from Asean_case where id=" & Val(AppFun.IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        datainfo("title").Value = Me.Request.Form("title")
        datainfo("Comment").Value = Me.Request.Form("Comment")
        datainfo("siteurl").Value = Me.Request.Form("siteurl")
        datainfo("unit").Value = Me.Request.Form("unit")
        datainfo("ontop").Value = Me.Request.Form("ontop")
        datainfo("upphoto").Value = Me.Request.Form("upphoto")
        datainfo("updatetime").Value = Date.Now()
        datainfo.update()
        datainfo.close()
        datainfo = Nothing
        AppFun.ShowAlertMessage("修改成功！", "case_manger.aspx", True)
    End Sub

    Protected Sub Page_Loaded()
        Rs.close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
