' Builds a filtered, sorted, paged list of approved, non-deleted entries for one channel.
' Page_Load first looks up the channel by channelid to get its directory, type and display name,
' and derives the table name from the type. It then builds and runs the list query into Rs and
' moves Rs to the requested page. The markup reads Rs, with GetCoNewsTitle giving a per-row
' summary, and Page_Loaded closes Rs and the connection afterwards.
Imports ADODB


Public Class Admin_Article_MakeHtml : Inherits AdminPurviewPage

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
        ' The type picks the table, e.g. type "Article" gives Asean_article and its class table
        ' Asean_articlebigclass.
        tableName = "Asean_" & Channeltype

        Rs_c.Close()
        Rs_c = Nothing

        '以上为公共代码，无需删除

        passedname = "全部"

        Dim k = Request.QueryString("K")                 '关键字，用于查询时候使用
        Dim c = Request.QueryString("C")                 'classid,用于查询分类
        Dim order = Request.QueryString("Order")

        ' {0} stands for tableName, which is passed to DBMS.Execute along with the text.
        Dim sql = "select {0}.*, {0}bigclass.ClassName from {0} left join {0}bigclass on ({0}bigclass.id = {0}.BigClassID) where Deled=0 "

        sql = sql & "and passed=1"
        If Val("" & c) <> 0 Then sql = sql & "and {0}.BigClassID=" & Val(c) & " "
        ' Quotes are doubled so a keyword like O'Neil stays inside the literal; the title matches
        ' as a substring, but the author fields only match the whole keyword.
        If k <> "" Then sql = sql & "and ({0}.Title like '%" & Replace(k, "'", "''") & "%' or EditAuthor like '" & Replace(k, "'", "''") & "' or Author like '" & Replace(k, "'", "''") & "') "
        ' Only article tables hold several channels, so only they are narrowed to this channel.
        If Channeltype = "article" Then sql = sql & " and {0}.Channelid=" & Val(channelid) & " "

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
        ' Skipped on an empty result, where there is no page to move to.
        If Not Rs.EOF Then Rs.AbsolutePage = currentpage
    End Sub

    ''' <summary>
    ''' Reads the current row of Rs, so Rs must be positioned on a record when this is called.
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


    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

    ''' <summary>
    ''' Holds Nothing until Page_Load has read the channel directory.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get

    End Property

End Class
