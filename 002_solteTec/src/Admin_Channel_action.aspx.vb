''' <summary>
''' Runs one channel command chosen by the Action query value, then sends the browser elsewhere.
''' Action is compared numerically. Action 1 adds one to the row's ordernum and Action 2 subtracts
''' one, and both then redirect to channel_manage.aspx. Action 3 sets Isdisabled to 1 and Action 4
''' sets it to 0, and both then reload the top window with Admin_index.aspx so that enclosing frames
''' refresh. Any other number, or no Action at all, writes an error message and ends the response.
''' Each handler reads Id through AppFun.IsNull with 0 as the default. On 0 it shows an alert
''' pointing at channel_manage.aspx instead of updating. Otherwise the Id goes through Val before
''' being joined into the SQL, so only its leading number is used: "12abc" becomes 12. PurviewLevel
''' reports "Channel", and Page_Loaded closes the DBMS connection.
''' </summary>
Public Class Admin_Channel_action
    Inherits AdminPurviewPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Channel"
        End Get
    End Property

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim page As Object = Me.Request.QueryString("page")
        Dim Action As Object = Me.Request.QueryString("Action")
        Select Case Action
            Case 1
                up()
            Case 2
                down()
            Case 3
                Isdisabled()
            Case 4
                Nodisabled()
            Case Else
                Response.Write("参数错误!")
                Response.End()
        End Select
    End Sub

    Sub up()
        '上移
        Dim ID = AppFun.IsNull(Me.Request.QueryString("Id"), 0)
        If ID = 0 Then
            AppFun.ShowAlertMessage("找不到相应记录！", "channel_manage.aspx", True)
        Else
            DBMS.ExecNonQuery("UPDATE Asean_channel SET ordernum = ordernum + 1 Where Id=" & Val(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Me.Response.Redirect("channel_manage.aspx", True)
        End If
    End Sub
    Sub down()
        '下移
        Dim ID = AppFun.IsNull(Me.Request.QueryString("Id"), 0)
        If ID = 0 Then
            AppFun.ShowAlertMessage("找不到相应记录！", "channel_manage.aspx", True)
        Else
            DBMS.ExecNonQuery("UPDATE Asean_channel SET ordernum = ordernum - 1 Where Id=" & Val(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Me.Response.Redirect("channel_manage.aspx", True)
        End If
    End Sub
    Sub Isdisabled()
        '停用
        Dim ID = AppFun.IsNull(Me.Request.QueryString("Id"), 0)
        If ID = 0 Then
            AppFun.ShowAlertMessage("找不到相应记录！", "channel_manage.aspx", True)
        Else
            DBMS.ExecNonQuery("UPDATE Asean_channel SET Isdisabled=1 Where Id=" & Val(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Response.Write("<script type='text/javascript'>top.location = 'Admin_index.aspx';</script>")
            Response.End()
        End If
    End Sub
    Sub Nodisabled()
        '启用
        Dim ID = AppFun.IsNull(Me.Request.QueryString("Id"), 0)
        If ID = 0 Then
            AppFun.ShowAlertMessage("找不到相应记录！", "channel_manage.aspx", True)
        Else
            DBMS.ExecNonQuery("UPDATE Asean_channel SET Isdisabled=0 Where Id=" & Val(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Response.Write("<script type='text/javascript'>top.location = 'Admin_index.aspx';</script>")
            Response.End()
        End If
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
