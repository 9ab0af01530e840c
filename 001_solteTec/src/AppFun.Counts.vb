' Produces per-user counts and ready-made HTML or JavaScript fragments from database queries for
' the site's pages. Each Count method falls back to the cookie user id when IsNull reports the
' argument missing, doubles single quotes in the id, and returns the scalar of a COUNT query
' through DBMS.ExecScalar. The category builders open a read-only ADODB recordset, append markup
' for each row, and close the recordset before returning the string. CreateArticleClass embeds the
' output of CreateArticle for each category and lays the categories out in a grid. GetNavPicture
' and GetDateFormat turn small integer codes into a marker or a date format string.
Partial Public Class AppFun


    ''' <summary>
    ''' 获取行业数组
    ''' </summary>
    Public Shared Function GetAdClassArray(Optional ByVal arrayname As String = "selectclass") As String
        Dim S As String = ""
        ' Rows come in descending id order, so index 0 of the generated array holds the highest
        ' id. An empty table yields an empty string.
        Dim rs As ADODB.Recordset = DBMS.Execute("Select * from Asean_adclass order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim i = 0
        Do While Not rs.EOF
            ' The quotes around the third element enclose id, S_jifeng and S_rebate together. That
            ' makes them one comma-joined string rather than three elements. For a row with typeid
            ' a, name b, id 5, jifeng 3 and rebate 1, the first line is selectclass[0]=new
            ' Array("a","b","5,3,1"); followed by CRLF.
            S = S & arrayname & "[" & i & "]=new Array(""" & rs.Fields("S_typeid").Value & """,""" & rs.Fields("S_sortname").Value & """,""" & rs.Fields("id").Value & "," & rs.Fields("S_jifeng").Value & "," & rs.Fields("S_rebate").Value & """);" & vbCrLf
            rs.MoveNext()
            i = i + 1
        Loop
        rs.Close()
        rs = Nothing
        Return S
    End Function

    ''' <summary>
    ''' 统计消息数
    ''' </summary>
    Public Shared Function CountMessage(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        ' Doubling single quotes keeps the id inside the SQL string literal. Only messages
        ' addressed to the user with M_Read=0 are counted.
        Return DBMS.ExecScalar("Select Count(1) As InfoCount From Asean_MemberMsg Where M_AcknowledgmentUserid='" & Replace(userid, "'", "''") & "' And M_Read=0")
    End Function

    ''' <summary>
    ''' 统计信息数
    ''' </summary>
    Public Shared Function CountInfo(Optional ByVal userid As String = Nothing, Optional ByVal isAudited As Boolean = False) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        ' The {0} and {1:yyyy-MM-dd} placeholders are filled from the arguments passed to
        ' ExecScalar below. The date argument only matters when the I_JzTime filter is appended.
        Dim S = "Select Count(Id) As InfoCount From Asean_info Where I_Userid='{0}'"
        ' When InfoDQTime is False, entries whose I_JzTime is before today are left out. When it
        ' is True, entries are counted regardless of that date.
        If AppConst.InfoDQTime = False Then S = S & " AND I_JzTime>='{1:yyyy-MM-dd}'"
        If isAudited Then
            ' With isAudited set, only rows whose I_Unit is nonzero are counted.
            S = S & " AND I_Unit<>0"
        End If
        Return DBMS.ExecScalar(S, Replace(userid, "'", "''"), DateTime.Today)
    End Function

    ''' <summary>
    ''' 统计产品数
    ''' </summary>
    Public Shared Function CountProduct(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Return DBMS.ExecScalar("Select Count(Id) As InfoCount From Asean_Productscn Where P_Userid='" & Replace(userid, "'", "''") & "'")
    End Function

    ''' <summary>
    ''' 统计产品数->已上架
    ''' </summary>
    Public Shared Function CountProductShow(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        ' P_unit is 1 here, 0 in CountProductChecking and 2 in CountProductUnshow. Rows with any
        ' other P_unit value are counted only by CountProduct.
        Return DBMS.ExecScalar("Select Count(Id) As InfoCount From Asean_Productscn Where P_Userid='" & Replace(userid, "'", "''") & "' And P_unit=1")
    End Function

    ''' <summary>
    ''' 统产品数->待审核
    ''' </summary>
    Public Shared Function CountProductChecking(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Return DBMS.ExecScalar("Select Count(Id) As InfoCount From Asean_Productscn Where P_Userid='" & Replace(userid, "'", "''") & "' And P_unit=0")
    End Function

    ''' <summary>
    ''' 统计产品数->已下架
    ''' </summary>
    Public Shared Function CountProductUnshow(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Return DBMS.ExecScalar("Select Count(Id) As InfoCount From Asean_Productscn Where P_Userid='" & Replace(userid, "'", "''") & "' And P_unit=2")
    End Function

    ''' <summary>
    ''' 统计广告数
    ''' </summary>
    Public Shared Function CountClassad(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Return DBMS.ExecScalar("Select Count(adid) As InfoCount From Asean_classad Where uid='" & Replace(userid, "'", "''") & "'")
    End Function

    ''' <summary>
    ''' 统计广告数->已过期
    ''' </summary>
    Public Shared Function CountClassadElapse(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        ' GetDate() is evaluated by the database server at query time. An ad whose stop moment has
        ' just passed therefore counts here.
        Return DBMS.ExecScalar("Select Count(adid) As InfoCount From Asean_classad Where uid='" & Replace(userid, "'", "''") & "' and stop<=GetDate()")
    End Function

    ''' <summary>
    ''' 统计广告数->待审核
    ''' </summary>
    Public Shared Function CountClassadChecking(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        ' Ads with mark=0 are counted. CountClassad counts them regardless of mark or stop.
        Return DBMS.ExecScalar("Select Count(adid) As InfoCount From Asean_classad Where uid='" & Replace(userid, "'", "''") & "' and mark=0")
    End Function

    ''' <summary>
    ''' 统计展会数
    ''' </summary>
    Public Shared Function CountExpo(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Return DBMS.ExecScalar("Select Count(id) As InfoCount From Asean_expo Where userid='" & Replace(userid, "'", "''") & "'")
    End Function

    ''' <summary>
    ''' 统计资讯数
    ''' </summary>
    Public Shared Function CountNews(Optional ByVal userid As String = Nothing) As Integer
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Return DBMS.ExecScalar("Select Count(id) As InfoCount From Asean_conews Where userid='" & Replace(userid, "'", "''") & "'")
    End Function


    ''' <summary>
    ''' 创建文章大类导航
    ''' </summary>
    <PageTagAttribute("分类导航-文章频道")> Public Shared Function CreateArticleNavigation(Optional ByVal articleType As String = "article", Optional ByVal count As Integer = 11)
        ' The string begins with a link to index.aspx labelled with the channel's C_name. Every
        ' link, including this one, is followed by " | ", so the result ends with a separator.
        Dim S = "| <a href=""index.aspx"">" & GetChannelProperty(articleType, "C_name", "C_dir") & "</a> | "
        Dim classtype = GetChannelProperty(articleType, "ChannelType", "C_dir")
        ' The table name is assembled from the channel type looked up by directory, and count
        ' becomes the TOP limit. Only categories with Nav=1 qualify.
        Dim sql = "select top " & count & " * from Asean_" & classtype & "bigclass where Nav=1"
        ' Only the article type is narrowed to the channel whose C_dir matches articleType. That
        ' restriction lets several article channels share one category table.
        If LCase(classtype) = "article" Then sql = sql & " and Channelid=" & DBMS.ExecScalar("SELECT ID FROM Asean_channel WHERE C_dir='" & Replace(articleType, "'", "''") & "'")
        ' Categories follow ordernum; ties are broken by the newest id first.
        sql = sql & " ORDER BY ordernum, id desc"
        Dim rs As ADODB.Recordset = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        While Not rs.EOF
            ' Only the category id is passed to GetListUrl; the other four arguments are Nothing.
            S = S & "<a href=""" & GetListUrl(rs.Fields("id").Value, Nothing, Nothing, Nothing, Nothing) & """>" & rs.Fields("ClassName").Value & "</a> | "
            rs.MoveNext()
        End While
        rs.Close()
        rs = Nothing
        Return S
    End Function


    ''' <summary>
    ''' 创建文章大类
    ''' </summary>
    ''' <param name="articleType">分类类型，为对应频道目录。如a=article,b=brand</param>
    ''' <param name="classNum">最多显示的分类数量</param>
    ''' <param name="columnNum">布局为几列</param>
    ''' <param name="articleNum">最多显示的文章数量</param>
    ''' <param name="articleTitleLen">文章标题截取长度 </param>
    ''' <param name="orderBy">排序，0=按信息ID降序，1=按更新时间降序</param>
    ''' <param name="dateFormat">日期显示格式</param>
    ''' <param name="Tablewidth">表格css宽度</param>
    ''' <param name="TableCss">表格css名称</param>
    ''' <param name="TdCss">表格td的css名称</param>
    <PageTagAttribute("文章分类及文章列表")> Public Shared Function CreateArticleClass(Optional ByVal articleType As String = "article", Optional ByVal classNum As Integer = 100, Optional ByVal columnNum As Integer = 2, Optional ByVal articleNum As Integer = 6, Optional ByVal articleTitleLen As Integer = 40, Optional ByVal orderBy As Integer = 0, Optional ByVal dateFormat As String = Nothing, Optional ByVal Tablewidth As String = "", Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "")
        Dim i As Integer
        Dim classtype = GetChannelProperty(articleType, "ChannelType", "C_dir")
        ' The outer table opens one row here. Each category then becomes a single cell holding a
        ' header strip and an article list.
        Dim S = "<table width=100% border='0' cellspacing='0'>"
        S = S & vbCrLf & "<tr>"
        Dim sql = "select top " & classNum & " * from Asean_" & classtype & "bigclass where Nav=1"
        If LCase(classtype) = "article" Then sql = sql & " and Channelid=" & DBMS.ExecScalar("SELECT ID FROM Asean_channel WHERE C_dir='" & Replace(articleType, "'", "''") & "'")
        ' This ordering uses ordernum alone, unlike the navigation builder, which also sorts by
        ' id.
        sql = sql & " ORDER BY ordernum"
        Dim rs As ADODB.Recordset = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        i = 0
        While Not rs.EOF
            S = S & vbCrLf & "<td>"
            S = S & vbCrLf & "<table style=""width:" & Tablewidth & """ border=""0"" cellpadding=""0"" cellspacing=""0""  class=" & TableCss & ">"
            S = S & vbCrLf & "<tr>"
            S = S & vbCrLf & "<td  class=" & TdCss & "><div align=""center"">"
            ' The header strip images come from AppConst.SiteUrl plus AppConst.SkinPath, so they
            ' follow the current skin.
            S = S & vbCrLf & "<table style='background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/tdbg1.gif); height:32; width:100%' border='0' cellpadding='0' cellspacing='0'>"
            S = S & vbCrLf & "<tr>"
            S = S & vbCrLf & "<td style='width:5'>&nbsp;</td>"
            S = S & vbCrLf & "<td style='width:30'><img src='" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/allicon01.gif' width='12' height='23' /></td>"
            S = S & vbCrLf & "<td class='font14b' align='left'>" & rs.Fields("Classname").Value & "</td>"
            S = S & vbCrLf & "<td style='width:45'><a href='" & GetListUrl(rs.Fields("id").Value, Nothing, Nothing, Nothing, Nothing) & "'><img src='" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/more.gif' border='0' width='30' height='10' alt='查看更多" & rs.Fields("Classname").Value & "……' /></a></td>"
            S = S & vbCrLf & "<td style='width:6'>&nbsp;</td>"
            S = S & vbCrLf & "</tr>"
            S = S & vbCrLf & "</table>"
            S = S & vbCrLf & "</div></td>"
            S = S & vbCrLf & "</tr>"
            S = S & vbCrLf & "<tr>"
            S = S & vbCrLf & "<td style='height:135; border-left:1px #e0e0e0 solid;border-right:1px #e0e0e0 solid;border-bottom:1px #e0e0e0 solid;' valign='top'>"
            ' CreateArticle receives this category's id together with the count, title length,
            ' sort order and date format given to this method. The last two arguments are empty
            ' strings.
            S = S & vbCrLf & "" & CreateArticle(articleType, articleNum, rs.Fields("id").Value, articleTitleLen, orderBy, dateFormat, "", "") & ""
            S = S & vbCrLf & "</td>"
            S = S & vbCrLf & "</tr>"
            S = S & vbCrLf & "</table>"
            S = S & vbCrLf & "</td>"
            rs.MoveNext()
            i = i + 1
            ' A new row starts after every columnNum cells, but only if more categories follow, so
            ' no empty row is emitted. With columnNum=2 and five categories, breaks come after the
            ' second and fourth cells, and the last row holds one cell.
            If i Mod columnNum = 0 AndAlso Not rs.EOF Then S = S & vbCrLf & "</tr><tr>"
        End While
        ' This closes whichever row is open, including the initial row when there are no
        ' categories.
        S = S & vbCrLf & "</tr></table>"
        rs.Close()
        rs = Nothing
        Return S
    End Function

    ''' <summary>
    ''' Code 1 and any value outside 1 to 8 give an empty string, and code 2 gives a middle dot.
    ''' Codes 3 to 8 give an image tag for nav01.gif to nav06.gif under SiteUrl/images/icon.
    ''' </summary>
    Private Shared Function GetNavPicture(Optional ByVal intNavPic As Integer = 1) As String
        If intNavPic = 1 Then
            Return ""
        ElseIf intNavPic = 2 Then
            Return "·"
        ElseIf intNavPic = 3 Then
            Return "<img src=" & AppConst.SiteUrl & "/images/icon/nav01.gif>"
        ElseIf intNavPic = 4 Then
            Return "<img src=" & AppConst.SiteUrl & "/images/icon/nav02.gif>"
        ElseIf intNavPic = 5 Then
            Return "<img src=" & AppConst.SiteUrl & "/images/icon/nav03.gif>"
        ElseIf intNavPic = 6 Then
            Return "<img src=" & AppConst.SiteUrl & "/images/icon/nav04.gif>"
        ElseIf intNavPic = 7 Then
            Return "<img src=" & AppConst.SiteUrl & "/images/icon/nav05.gif>"
        ElseIf intNavPic = 8 Then
            Return "<img src=" & AppConst.SiteUrl & "/images/icon/nav06.gif>"
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' 获取日期格式字符
    ''' </summary>
    Public Shared Function GetDateFormat(ByVal intFormat As Integer) As String
        ' Codes 1 to 4 select the formats below. Any other value, including 0, gives the day with
        ' a 24-hour time, so code 3 yields month and day in Chinese and code 9 yields something
        ' like 5日 14:30.
        If intFormat = 1 Then
            Return "yyyy-M-d"
        ElseIf intFormat = 2 Then
            Return "M/d"
        ElseIf intFormat = 3 Then
            Return "M月d日"
        ElseIf intFormat = 4 Then
            Return "d日"
        Else
            Return "d日 HH:mm"
        End If
    End Function


End Class
