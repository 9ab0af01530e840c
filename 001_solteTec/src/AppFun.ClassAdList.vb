' Builds the HTML markup for the classified-ad page tag from rows of the Asean_classad table. A
' SQL query is assembled from the flag and type filters and run once through DBMS.Execute. The
' loop then walks the recordset, writing one cell per record and starting a new table row every
' columnCount records. Each cell uses either a text layout with an optional date or a picture
' layout with the title beside or below the image. The recordset is closed before the finished
' markup string is returned.
Imports System.Web
Imports ADODB

Partial Public Class AppFun

#Region "广告"

    ''' <summary>
    ''' 分类信息列表
    ''' </summary>
    ''' <param name="pictureStyle">是否是图片风格</param>
    ''' <param name="rowCount">行数</param>
    ''' <param name="columnCount">列数</param>
    ''' <param name="textLength">文字个数</param>
    ''' <param name="intNavPic">图标</param>
    ''' <param name="isTuiJian">是否推荐</param>
    ''' <param name="isHot">是否热门</param>
    ''' <param name="showDate">是否显示发布时间</param>
    ''' <param name="dateFmt">发布时间格式，与“发布时间格式”导航一致，可以使用数字代表导航编号</param>
    ''' <param name="dateColor">发布时间文字颜色</param>
    ''' <param name="picWidth">图片宽度</param>
    ''' <param name="picHeight">图片高度</param>
    ''' <param name="classadType">分类信息类别</param>
    ''' <param name="textRight">标题在图片右侧</param>
    <PageTagAttribute("分类信息自定义标签", "classad")> _
    Public Shared Function CreateClassAd(ByVal pictureStyle As Boolean, Optional ByVal rowCount As Integer = 10, _
            Optional ByVal columnCount As Integer = 1, _
            Optional ByVal textLength As Integer = 30, Optional ByVal intNavPic As Integer = 1, _
            Optional ByVal isTuiJian As Boolean = False, Optional ByVal isHot As Boolean = False, Optional ByVal showDate As Boolean = False, _
            Optional ByVal dateFmt As String = "M/d", Optional ByVal dateColor As String = "#999999", _
            Optional ByVal picWidth As Integer = 130, Optional ByVal picHeight As Integer = 90, _
            Optional ByVal classadType As String = Nothing, Optional ByVal textRight As Boolean = True, Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "")
        Dim NavPicture = GetNavPicture(intNavPic)
        Dim rs
        ' TOP limits the query to rowCount records, and only records with mark=1 are ever listed.
        Dim strSql = "select TOP " & rowCount & " * from Asean_classad where mark=1 "
        ' When both flags are set, both conditions apply; either flag alone adds only its own
        ' condition, and with neither flag set the query has no extra filter.
        If isTuiJian And isHot Then
            strSql = strSql & " and shouye=1 and hot=1 "
        ElseIf isTuiJian Then
            strSql = strSql & " and shouye=1 "
        ElseIf isHot Then
            strSql = strSql & " and hot=1 "
        End If
        If Not IsNull(classadType) Then '筛选信息类别
            ' Single quotes in the type are doubled so the value stays inside the SQL string
            ' literal.
            strSql = strSql & " and type='" & Replace(classadType, "'", "''") & "'"
        End If
        ' Records with the highest money value come first, ties are ordered by ontop, and any
        ' remaining ties show the newest adid first.
        strSql = strSql & " order by money desc,ontop desc,adid desc"
        rs = DBMS.Execute(strSql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim text, title, detailUrl

        text = "<table width=100% border=0 cellspacing=0 cellpadding=0><tr>"
        ' On an empty result the table gets a single message cell; the loop below exits at its
        ' first check, so only the closing tags are added.
        If rs.EOF Then
            text = text & "<td  class=" & TdCss & "><div style=""text-align:center; color:red; width:100%"">暂无分类信息！</div></td>"
        End If

        ' The EOF check ends the loop early when fewer than rowCount records came back.
        For i As Integer = 1 To rowCount
            If rs.eof Then Exit For
            detailUrl = GetDetailUrl(rs("adid").Value, "classad", Nothing, True)
            ' The category is shown in brackets before a title cut to textLength characters with
            ' an ellipsis; the uncut title goes into the link's tooltip in the text layout.
            title = "【" & HttpUtility.HtmlEncode(Convert.ToString(rs("type").Value)) & "】" & CovtTitle(FixedLenText(rs("title").Value, textLength, "…")) & ""
            text = text & vbCrLf & "<td  class=" & TdCss & ">"
            If Not pictureStyle Then        '文字风格布局
                text = text & "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                text = text & "<tr>"
                text = text & "<td  class=" & TdCss & ">" & NavPicture & "<A href=" & detailUrl & " target=_blank title='" & HttpUtility.HtmlEncode(Convert.ToString(rs("title").Value)) & "'>" & title & "</A></td>"
                If showDate Then
                    If IsNumeric(dateFmt) Then dateFmt = GetDateFormat(dateFmt)
                    Dim datestr
                    ' The format string is built as "{0:" plus dateFmt plus "}", so with the
                    ' default "M/d" the time value is shown as month/day only.
                    datestr = String.Format("{0:" & dateFmt & "}", rs("time").Value)
                    text = text & "<td><div align=""right""><font color=" & dateColor & ">" & datestr & "</font></div></td>"
                End If
                text = text & "</tr></table>"
            Else                            '图像布局
                Dim tdWidth, tdHeight
                ' Each picture cell is 10 pixels larger than the image in both directions; the
                ' defaults of 130x90 give a 140x100 cell.
                tdWidth = picWidth + 10
                tdHeight = picHeight + 10
                text = text & "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                text = text & "<tr>"
                ' Records with no picture show the skin's NoLogo.gif at the same size, while all
                ' other records load their file from /upload/classad/.
                If IsNull(rs("pic").Value) Then         '没有图片
                    text = text & "<td width=" & tdWidth & " height=" & tdHeight & "><div align=""center""><a href=" & detailUrl & " target=_blank><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/NoLogo.gif"" width=" & picWidth & " height=" & picHeight & " border=""0""></a></div></td>"
                Else
                    text = text & "<td width=" & tdWidth & " height=" & tdHeight & "><div align=""center""><a href=" & detailUrl & " target=_blank><img src=""" & AppConst.SiteUrl & "/upload/classad/" & HttpUtility.HtmlAttributeEncode(Convert.ToString(rs("pic").Value)) & """ width=" & picWidth & " height=" & picHeight & " border=""0"" class=""Pic1""></a></div></td>"
                End If
                ' Closing the row here puts the title table in a new row under the image instead
                ' of beside it.
                If Not textRight Then text = text & "</tr><tr>"
                text = text & "<td  class=" & TdCss & "><table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"">"
                text = text & "<tr>"
                If Not textRight Then '标题在图片下方
                    text = text & "<td  class=" & TdCss & "><a href=" & detailUrl & " target=_blank>" & title & "</a></td>"
                Else                                   'title在图片右侧
                    text = text & "<td  class=" & TdCss & "><a href=" & detailUrl & " target=_blank><span class=font14b>" & title & "</span></a></td>"
                End If
                text = text & "</tr>"
                ' Contact name, phone and update time are only added in the right-hand layout,
                ' where there is room beside the image.
                If textRight Then '如果文字在右侧，则加入联系人电话和时间信息
                    text = text & "<tr>"
                    text = text & "<td  class=" & TdCss & ">联系人：" & HttpUtility.HtmlEncode(Convert.ToString(rs("username").Value)) & "</td>"
                    text = text & "</tr>"
                    text = text & "<tr>"
                    text = text & "<td  class=" & TdCss & ">Tel：" & HttpUtility.HtmlEncode(Convert.ToString(rs("tel").Value)) & "</td>"
                    text = text & "</tr>"
                    text = text & "<tr>"
                    text = text & "<td  class=" & TdCss & ">Update:" & rs("time").Value & "</td>"
                    text = text & "</tr>"
                End If
                text = text & "</table></td>"
                text = text & "</tr>"
                text = text & "</table>"
            End If
            ' The cursor advances before the row-break check, so EOF there tells whether another
            ' record is still to come.
            rs.movenext()
            text = text & vbcrlf & "</td>"
            ' This prevents an empty trailing row. With columnCount 3 and 10 records, rows break
            ' after records 3, 6 and 9. columnCount must not be zero, because i Mod 0 raises an
            ' exception.
            If (i Mod columnCount = 0) AndAlso Not rs.EOF Then text = text & vbcrlf & "</tr><tr>"
        Next
        text = text & vbcrlf & "</tr></table>"
        ' The recordset is closed only after the last record has been read into the markup.
        rs.Close()
        Return text
    End Function

#End Region


End Class
