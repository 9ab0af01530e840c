''' <summary>
''' Lists a channel's items that are marked deleted (Deled=1) for an admin recycle-bin page.
''' Page_Load reads the channel's directory, label and type from Asean_channel, then builds a
''' filtered, sorted query over Asean_&lt;type&gt;, left-joined to its bigclass table for class
''' names. It leaves Rs open on the requested page so the markup can call GetCoNewsTitle for each
''' row. Page_Loaded closes Rs and the connection, so it must run after the markup is done with Rs.
''' PurviewLevel only has a value once Page_Load has set channel_dir.
''' </summary>
Public Class Admin_Article_Recyclebin
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Protected passedname, channel_dir, Channeltype
    Protected C_sortname, channelid, tableName
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Val turns a missing or non-numeric channelid into 0, so the value joined into the SQL is
        ' always a number.
        channelid = Val(AppFun.IsNull(Request("channelid"), 0))
        Dim rs2, Passed, Page, sql, sqlc, sqlOrder, sqlk, C
        rs2 = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & channelid & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rs2.EOF Then
            rs2.Close() : rs2 = Nothing
            AppFun.ShowErrorMessage("无效的频道参数！")
        End If
        channel_dir = rs2("c_dir").Value
        Channeltype = LCase(rs2("Channeltype").Value) '取栏目名
        C_sortname = rs2("C_sortname").Value
        tableName = "Asean_" & Channeltype
        Passed = Request("passed")
        C = Request("created")
        ' Sets the filter label only when no created value is sent: none given shows all, passed=1
        ' approved, passed=0 unapproved.
        If C = "" And Passed = "" Then
            passedname = "全部"
        ElseIf Passed = 1 And C = "" Then
            passedname = "已审核"
        ElseIf Passed = 0 And C = "" Then
            passedname = "未审核"
        End If
        sqlk = Request.QueryString("K")
        sqlc = Request.QueryString("C")
        sqlOrder = Request.QueryString("Order")
        ' {0} is filled from the object array passed to DBMS.Execute, so channel type Article
        ' gives Asean_article and Asean_articlebigclass.
        sql = "select {0}.*, {0}bigclass.ClassName from {0} left join {0}bigclass on ({0}bigclass.id={0}.BigClassID) where Deled=1 "
        If Passed <> "" Then sql = sql & "and passed=" & Val(Passed) & " "
        If Val("" & sqlc) <> 0 Then sql = sql & "and {0}.BigClassID=" & Val(sqlc) & " " '栏目搜索
        ' Doubling single quotes keeps the keyword inside the quoted literal, e.g. O'Neil becomes
        ' O''Neil.
        If sqlk <> "" Then sqlk = Replace(sqlk, "'", "''")
        ' Title and keyword match anywhere because of the % wildcards, while EditAuthor and Author
        ' must match the whole term.
        If sqlk <> "" Then sql = sql & "and ({0}.Title like '%" & sqlk & "%' or EditAuthor like '" & sqlk & "' or keyword like '%" & sqlk & "%' or Author like '" & sqlk & "') " ' 关键字
        If Channeltype = "article" Then sql = sql & " and {0}.Channelid=" & channelid & " "
        ' Only Order=2 sorts by hits; 1, empty or any other value sorts newest id first.
        Select Case sqlOrder ' 排序类型
            Case 1 '按发布时间
                sql = sql & "order by {0}.id desc"
            Case 2 '按点击次数
                sql = sql & "order by hits desc"
            Case Else
                sql = sql & "order by {0}.id desc"
        End Select
        Rs = DBMS.Execute(sql, New Object() {tableName}, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Page defaults to 1. With a page size of 20, page 3 starts at row 41. AbsolutePage is set
        ' only when rows exist, because an empty recordset has no pages.
        Page = AppFun.IsNull(Request("page"), 1)
        Rs.PageSize = AppConst.SiteListnum
        If Rs.EOF = False Then Rs.AbsolutePage = Page
    End Sub

    ''' <summary>
    ''' Reads the row Rs currently points at, so it must be called inside the page loop. ClassName
    ''' is empty when the left join finds no class.
    ''' </summary>
    Protected Function GetCoNewsTitle() As String
        Dim TempStr
        TempStr = ""
        TempStr = TempStr & "" & _
                       "" & C_sortname & "标题：" & Rs("Title").Value & "<br>" & _
                       "" & C_sortname & "作者：" & Rs("Author").Value & "<br>" & _
                       "" & C_sortname & "来源：" & Rs("Source").Value & "<br>" & _
                       "责任编辑：" & Rs("EditAuthor").Value & "<br>" & _
                       "点击次数：" & Rs("hits").Value & "<br>" & _
                       "所属栏目：" & Rs("ClassName").Value & "<br>"
        Return TempStr
    End Function
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
