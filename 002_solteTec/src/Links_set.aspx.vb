''' <summary>
''' Applies link changes posted from the link pages; the action query value picks edit, delete one,
''' add, or delete several. Each branch writes to Asean_friendlink and shows an alert that sends the
''' browser back to Links_manger.aspx. An unknown or missing action does nothing, and Page_Loaded
''' closes the connection.
''' </summary>
Public Class Admin_Links_set
    Inherits AdminPurviewPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Friend"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action = Request.QueryString("action")
        Select Case action
            Case "Link_edit" : Link_edit()
            Case "Link_del" : Link_del()
            Case "Link_add" : Link_add()
            Case "delall"
                Dim id = AppFun.IsNull(Request.Form("id"), "").Trim()
                ' Ids arrive as a comma-separated form list, and leading and trailing commas are
                ' trimmed, so "3,7," becomes "3,7". The IN delete runs only if the rest is digits,
                ' commas and spaces.
                id = id.Trim(","c)
                If AppFun.NotNull(id) AndAlso System.Text.RegularExpressions.Regex.IsMatch(id, "^[0-9, ]+$") Then DBMS.ExecNonQuery("Delete From Asean_friendlink Where id IN (" & id & ")", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                AppFun.ShowAlertMessage("删除成功!", "Links_manger.aspx", True)
        End Select
    End Sub

    Sub Link_edit()
        Dim l_name = Request.Form("l_name")
        Dim L_url = Request.Form("L_url")
        Dim L_order = Request.Form("L_order")
        Dim L_unit = Request.Form("L_unit")
        Dim L_type = Request.Form("L_type")
        Dim L_tw = Request.Form("L_tw")
        Dim L_pic = Request.Form("L_pic")
        Dim id = AppFun.IsNull(Request("id"), 0)
        ' The row is opened with a dynamic cursor and a pessimistic lock so its fields can be
        ' assigned and saved through update. Val makes a missing or non-numeric id 0.
        Dim rsslink As Object = DBMS.Execute("select * from Asean_friendlink where id=" & Val(id), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        ' When no row matches, the recordset is released before the alert, and Exit Sub keeps the
        ' field writes from running.
        If rsslink.EOF Then
            rsslink.close
            rsslink = Nothing
            AppFun.ShowAlertMessage("记录不存在!", "Links_manger.aspx", True)
            Exit Sub
        End If
        ' Form values are assigned as posted, with no conversion or checks.
        rsslink("l_name").Value = l_name
        rsslink("l_url").Value = L_url
        rsslink("L_order").Value = L_order
        rsslink("L_unit").Value = L_unit
        rsslink("L_pic").Value = L_pic
        rsslink("L_tw").Value = L_tw
        rsslink("L_type").Value = L_type
        rsslink.update
        rsslink.close
        rsslink=Nothing
        AppFun.ShowAlertMessage("修改成功!", "Links_manger.aspx", True)
    End Sub

    Sub Link_del()
        ' Only the query string id is read here, while Link_edit reads Request and so also accepts
        ' a form value.
        Dim id = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("delete from Asean_friendlink where id=" & Val(id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        AppFun.ShowAlertMessage("删除成功!", "Links_manger.aspx", True)
    End Sub

    Sub Link_add()
        ' The whole table is opened only to append: addnew starts a row, the fields are filled
        ' from the form, and update writes it.
        Dim rsslink As Object = DBMS.Execute("select * from Asean_friendlink", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rsslink.addnew
        rsslink("l_name").Value = Request.Form("l_name")
        rsslink("L_url").Value = Request.Form("L_url")
        rsslink("L_type").Value = Request.Form("L_type")
        rsslink("L_tw").Value = Request.Form("L_tw")
        rsslink("L_pic").Value = Request.Form("L_pic")
        rsslink("L_unit").Value = Request.Form("L_unit")
        rsslink("L_order").Value = Request.Form("L_order")
        rsslink.update
        rsslink.close
        rsslink=Nothing
        AppFun.ShowAlertMessage("添加成功!", "Links_manger.aspx", True)
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
