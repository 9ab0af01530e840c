' Builds the admin list of non-deleted entries for one channel, optionally narrowed by review
' state, class and keyword, then sorted and paged. Page_Load first reads the channel's directory,
' type and display name from channelid and derives the table name from the type. It then sets
' passedname from the passed and created parameters and runs the list query into Rs on the
' requested page. The markup reads Rs through GetCoNewsTitle, and Page_Loaded closes Rs and the
' connection.
Imports ADODB


Public Class Admin_Article_Manage : Inherits AdminPurviewPage

    Protected Rs As Recordset
    Protected channel_dir = Nothing
    Protected Channeltype = Nothing
    Protected C_sortname = Nothing

    Protected channelid = Nothing
    Protected passedname = Nothing
    Protected tableName


    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '以下为公共代码，无需删除
        channelid = AppFun.IsNull(Request("channelid"), 0)                 'ChannelID，用于查询所属频道

        Dim Rs_c = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & Val(channelid) & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Rs_c.EOF Then
            Rs_c.Close() : Rs_c = Nothing
            AppFun.ShowErrorMessage("无效的频道参数！")
        End If
        channel_dir = Rs_c("c_dir").Value
        Channeltype = LCase(Rs_c("Channeltype").Value)
        C_sortname = Rs_c("C_sortname").Value
        tableName = "Asean_" & Channeltype

        Rs_c.Close()
        Rs_c = Nothing

        '以上为公共代码，无需删除

        Dim passed = Request("passed")                 'Passed，是否审核

        ' passedname is only set when created is empty; with created given it stays Nothing.
        Dim created = Request("created")
        If created = "" And passed = "" Then
            passedname = "全部"
        ElseIf passed = 1 And created = "" Then
            passedname = "已审核"
        ElseIf passed = 0 And created = "" Then
            passedname = "未审核"
        End If

        Dim k = Request.QueryString("K")                 '关键字，用于查询时候使用
        Dim c = Request.QueryString("C")                 'classid,用于查询分类
        Dim order = Request.QueryString("Order")

        Dim sql = "select {0}.*, {0}bigclass.ClassName from {0} left join {0}bigclass on ({0}bigclass.id = {0}.BigClassID) where Deled=0 "

        ' An empty passed lists both states; passed=0 adds "and passed=0 " and shows as 未审核.
        If passed <> "" Then sql = sql & "and passed=" & Val(passed) & " "

        If Val("" & c) <> 0 Then sql = sql & "and {0}.BigClassID=" & Val(c) & " "

        ' Doubling single quotes keeps the keyword inside the SQL literal; title is a substring
        ' match, EditAuthor and Author are whole-value matches.
        If k <> "" Then sql = sql & "and ({0}.Title like '%" & Replace(k, "'", "''") & "%' or EditAuthor like '" & Replace(k, "'", "''") & "' or Author like '" & Replace(k, "'", "''") & "') "

        ' Article tables hold several channels, so they alone need the channel filter.
        If Channeltype = "article" Then sql = sql & " and {0}.Channelid=" & Val(channelid) & " "

        ' Order arrives as text and is compared numerically; 2 sorts by hits, and any other value,
        ' including none, sorts by newest id.
        Select Case order
            Case 1          '降序
                sql = sql & "order by {0}.id desc"
            Case 2           '点击次数
                sql = sql & "order by hits desc"
            Case Else       '默认降序
                sql = sql & "order by {0}.id desc"
        End Select

        Rs = DBMS.Execute(sql, New Object() {tableName}, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        '下边开始分页
        Dim currentpage = AppFun.IsNull(Request("page"), 1)
        Rs.PageSize = AppConst.SiteListnum
        ' An empty result has no pages, so the page move is skipped.
        If Not Rs.EOF Then Rs.AbsolutePage = currentpage

    End Sub

    ''' <summary>
    ''' Uses the current row of Rs, so it is only valid while Rs sits on a record.
    ''' </summary>
    Protected Function GetCoNewsTitle() As String
        Dim temp As Object = ""
        temp = temp & "" & C_sortname & "标题：" & Rs.Fields.Item("Title").Value() & "<br>"
        temp = temp & "" & C_sortname & "作者：" & Rs.Fields.Item("Author").Value() & "<br>"
        temp = temp & "" & C_sortname & "来源：" & Rs.Fields.Item("Source").Value() & "<br>"
        temp = temp & "责任编辑：" & Rs.Fields.Item("EditAuthor").Value() & "<br>"
        temp = temp & "点击次数：" & Rs.Fields.Item("hits").Value() & "<br>"
        temp = temp & "所属栏目：" & Rs.Fields.Item("ClassName").Value() & "<br>"
        Return temp
    End Function


    ''' <summary>
    ''' Must run after the markup has finished reading Rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

    ''' <summary>
    ''' Permission checks use the channel directory, which is set only in Page_Load.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get

    End Property

End Class
