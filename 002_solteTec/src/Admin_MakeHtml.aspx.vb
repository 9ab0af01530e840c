''' <summary>
''' Queues static-HTML generation work for the admin panel and controls the running generator,
''' driven by query-string and form values. Cancel, suspend and resume requests are checked first,
''' and each redirects and returns. Otherwise a url parameter queues one page, and the action number
''' picks a batch: single records, whole channels by an SQL id query, channel index pages, column
''' pages, classified ads or every index. Each branch checks the Ghtml admin right before touching
''' MakeHtml, and several finish by redirecting to action=0, which matches no case and so queues
''' nothing. ToIdList and ToSafeName filter the request values that are spliced into SQL and table
''' names.
''' </summary>
Public Class Admin_MakeHtml
    Inherits solteTec.SafePage

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '取消
        If AppFun.NotNull(Request.QueryString("cancel")) Then
            AppFun.CheckAdminLogin("Ghtml", True)
            Dim obj = AppFun.IsTrue(Request.QueryString("cancel"))
            MakeHtml.Cancel(obj)
            Response.Redirect("Admin_MakeHtml.aspx?action=0")
            Return
        End If
        '暂停
        If AppFun.NotNull(Request.QueryString("suspend")) Then
            AppFun.CheckAdminLogin("Ghtml", True)
            Dim obj = AppFun.IsTrue(Request.QueryString("suspend"))
            MakeHtml.Suspend(obj)
            Response.Redirect("Admin_MakeHtml.aspx?action=0")
            Return
        End If
        '重新开始
        If AppFun.NotNull(Request.QueryString("resume")) Then
            AppFun.CheckAdminLogin("Ghtml", True)
            MakeHtml.ResumeAll()
            Response.Redirect("Admin_MakeHtml.aspx?action=0")
            Return
        End If
        Dim strChannel = Request.QueryString("channel")
        ' A missing or empty action falls back to 0, which no Case below handles, so such a
        ' request queues no work.
        Dim intAction As Integer = AppFun.IsNull(Request.QueryString("action"), 0)
        Dim strUrl As String = Request.QueryString("url")
        Dim strChanneltype As String = ToSafeName(Request.QueryString("channeltype"))
        Dim strPageName As String = Request.QueryString("pagename")
        '生成单个页面
        If AppFun.NotNull(strUrl) Then
            AppFun.CheckAdminLogin("Ghtml", True)
            Dim defineTasks = New MakeTask("生成指定页面")
            defineTasks.AddMakeEntity(strUrl, Request.QueryString("to"), True, False, Nothing)
            MakeHtml.AddTask(defineTasks, True)
            Response.Redirect("Admin_MakeHtml.aspx?action=0", True)
        End If
        Select Case intAction
            Case 1  '生成单个指定的信息页面
                AppFun.CheckAdminLogin("Ghtml", True)
                Dim bid As Integer = AppFun.IsNull(Request.QueryString("bcid"), 0)
                Dim sid As Integer = AppFun.IsNull(Request.QueryString("scid"), 0)
                Dim infoid As Integer = AppFun.IsNull(Request.QueryString("id"), 0)
                Dim defineTasks = New MakeTask("生成" & strChannel & "页面信息")
                ' Each non-zero id adds its own entity, so one request can queue detail, sort and
                ' list pages together. For example, id=12 and bcid=3 queue detail 12 and list 3,
                ' and sort is skipped because scid defaults to 0.
                If infoid > 0 Then defineTasks.AddColumnEntity(strChannel, "detail", infoid, True, False)
                If sid > 0 Then defineTasks.AddColumnEntity(strChannel, "sort", sid, True, False)
                If bid > 0 Then defineTasks.AddColumnEntity(strChannel, "list", bid, True, False)
                MakeHtml.AddTask(defineTasks, True)
                Response.Redirect("Admin_MakeHtml.aspx?action=0", True)
                '生成信息页面
            Case 3, 4, 5    '生成所有信息页面
                AppFun.CheckAdminLogin("Ghtml", True)
                ' {0} is the table suffix and {1} the channel filter, both filled by the Select on
                ' channel below. Action 4 appends the posted-id filter before formatting.
                Dim strSql = "SELECT ID FROM Asean_{0} WHERE {1}"
                If intAction = 4 Then
                    strSql += " AND ID IN(" & ToIdList(Request.Form("id")) & ")"
                End If
                ' For channel products and action 4 with form id "5,8", the query becomes SELECT
                ' ID FROM Asean_Productscn WHERE isprice=0 and P_unit>0 and P_safe=0 AND ID
                ' IN(5,8). Shopping uses the same table and differs only in isprice=1.
                Select Case strChannel.ToLower()
                    Case "info"
                        strSql = String.Format(strSql, "Info", "I_unit>0")
                    Case "company"
                        strSql = String.Format(strSql, "Company", "1=1")
                    Case "shopping"
                        strSql = String.Format(strSql, "Productscn", "isprice=1 and P_unit>0 and P_safe=0")
                    Case "products"
                        strSql = String.Format(strSql, "Productscn", "isprice=0 and P_unit>0 and P_safe=0")
                End Select
                Dim defineTasks = New MakeTask("生成" & strChannel & "频道信息")
                ' The last argument is True for actions 3 and 4 and False for 5; the 23–25 and
                ' 33–35 groups follow the same pattern.
                defineTasks.SetBatchTask(strChannel, "detail", strSql, Nothing, intAction <> 5)
                MakeHtml.AddTask(defineTasks, True)
                Response.Redirect("Admin_MakeHtml.aspx?action=0", True)
                '生成指定频道的首页
            Case 11
                AppFun.CheckAdminLogin("Ghtml", True)
                MakeHtml.AddClassTask(strChannel, strChannel, Nothing, False)
                ' Only the info channel also queues class tasks, and StartupMakeHtml is called
                ' after both additions.
                If strChannel.ToLower = "info" Then MakeHtml.AddInfoClassTask(False)
                MakeHtml.StartupMakeHtml()
                Response.Redirect("Admin_MakeHtml.aspx?action=0", True)
                '生成指定频道指定页面
            Case 12
                AppFun.CheckAdminLogin("Ghtml", True)
                Dim ids As Integer = AppFun.IsNull(Request.QueryString("id"), 0)
                MakeHtml.AddAllChannelByColumn(strPageName, ids, True)
                '生成指定频道的栏目页面
            Case 21
                AppFun.CheckAdminLogin("Ghtml", True)
                Dim defineTasks = New MakeTask("生成" & strChannel & "栏目")
                Dim strSql = "SELECT ID FROM Asean_" & strChanneltype & "BigClass"
                ' Only the article type adds the Channelid filter, with the ID read from the
                ' channel's properties by looking up strChannel under C_dir.
                If LCase(strChanneltype) = "article" Then strSql &= " WHERE Channelid=" & AppFun.GetChannelProperty(strChannel, "ID", "C_dir")
                defineTasks.SetBatchTask(strChannel, "list", strSql, Nothing, True)
                MakeHtml.AddTask(defineTasks, True)
            Case 23, 24, 25 '生成指定频道的信息页面
                AppFun.CheckAdminLogin("Ghtml", True)
                Dim defineTasks = New MakeTask("生成" & strChannel & "信息")
                ' WHERE 1=1 lets each optional filter start with AND. For example, channeltype
                ' article with action 24 and ids "7,9" gives SELECT ID FROM Asean_article WHERE
                ' 1=1 AND ID IN(7,9) AND Channelid= followed by the channel's ID.
                Dim strSql As String = "SELECT ID FROM Asean_" & strChanneltype & " WHERE 1=1"
                If intAction = 24 Then strSql &= " AND ID IN(" & ToIdList(Request.Form("id")) & ")"
                If LCase(strChanneltype) = "article" Then strSql &= " AND Channelid=" & AppFun.GetChannelProperty(strChannel, "ID", "C_dir")
                defineTasks.SetBatchTask(strChannel, "detail", strSql, Nothing, intAction <> 25)
                MakeHtml.AddTask(defineTasks, True)
            Case 33, 34, 35
                AppFun.CheckAdminLogin("Ghtml", True)
                Dim defineTasks = New MakeTask("生成分类广告")
                ' Classified ads key on ADID, so action 34 reads the posted adid field rather than
                ' id.
                Dim strSql As String = "SELECT ADID FROM Asean_Classad WHERE 1=1"
                If intAction = 34 Then strSql &= " AND ADID IN(" & ToIdList(Request.Form("adid")) & ")"
                defineTasks.SetBatchTask("Classad", "detail", strSql, Nothing, intAction <> 35)
                MakeHtml.AddTask(defineTasks, True)
            Case 99
                AppFun.CheckAdminLogin("Ghtml", True)
                MakeHtml.MakeAllIndex(True)
                Response.Redirect("Admin_MakeHtml.aspx?action=0", True)
        End Select
    End Sub

    ''' <summary>
    ''' Splits on commas and keeps only parts that parse as Long, rewritten in canonical form. For
    ''' example, " 3, x,05" becomes "3,5", and null or unparsable input yields an empty string.
    ''' </summary>
    Private Shared Function ToIdList(ByVal value As String) As String
        Dim ids As New List(Of String)
        If value IsNot Nothing Then
            For Each part As String In value.Split(","c)
                Dim id As Long
                If Long.TryParse(part.Trim(), id) Then ids.Add(id.ToString())
            Next
        End If
        Return String.Join(",", ids)
    End Function

    ''' <summary>
    ''' Keeps only letters, digits and underscores, so "Info-1;" becomes "Info1". Null is returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function ToSafeName(ByVal value As String) As String
        If value Is Nothing Then Return value
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In value
            If Char.IsLetterOrDigit(ch) OrElse ch = "_"c Then sb.Append(ch)
        Next
        Return sb.ToString()
    End Function

End Class
