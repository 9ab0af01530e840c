Imports ADODB
Imports System.Drawing
Imports System.Web
Imports System
Imports solteTec.DBMS

Partial Public Class AppFun

#Region "-------------------------创建信息列表--------------------------------------"
    <PageTagAttribute("获取帮助信息列表", "help")> _
      Public Shared Function CreateHelp(Optional ByVal helpNum As Integer = 8, _
                                        Optional ByVal bigClassId As Integer = -1, _
                                        Optional ByVal showDate As Boolean = False, _
                                        Optional ByVal dateFmt As String = "M/d", _
                                        Optional ByVal dateColor As String = "#999999", _
                                        Optional ByVal textLen As Integer = 24, _
                                        Optional ByVal TableCss As String = "", _
                                        Optional ByVal TdCss As String = "")
        ' These untyped locals are late-bound Objects, so the recordset members are resolved at
        ' run time.
        Dim ReStr, ShowUrl, rs, sqlstr
        ReStr = "<table width=""100%""  border=""0"" cellspacing=""1"" cellpadding=""1"" class=""" & TableCss & """>"
        ' The "{1}=-1" test lets -1 mean every class. With bigClassId=-1 the clause becomes
        ' "(bigClassId=-1 or -1=-1)", which holds for each row. Rows are ordered by the pinned,
        ' recommended, headline and brand flags.
        sqlstr = "select top {0} * from Asean_help where Passed=1 and deled=0 and (bigClassId={1} or {1}=-1) order by guding desc,Tuijian desc,Toutiao desc,Binpai desc"
        sqlstr = String.Format(sqlstr, helpNum, bigClassId)
        rs = DBMS.Execute(sqlstr, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        while not rs.eof
            ' The link is built from the row id for the "help" channel. The full title goes into
            ' the title attribute, while the visible text is shortened by FixedLenText.
            ShowUrl = GetDetailUrl(rs("id").Value, "help", Nothing, True)
            ReStr = ReStr & "<tr>" _
                    & "<td class=""" & TdCss & """>" _
                    & "·<a href=" & ShowUrl & " target=""_Blank"" title=""" & rs("Title").Value & """><font color=" & rs("Biaoticolor").Value & ">" _
                    & FixedLenText(rs("title").Value, textLen, "…") _
                    & "</font></a>" _
                    & "</td>"
            if showDate then
               ' A numeric dateFmt is first passed through GetDateFormat. Any other text is used
               ' directly as a .NET date format string.
               if IsNumeric(dateFmt) then dateFmt=GetDateFormat(dateFmt)
                ' The format is spliced into a composite format item. With the default "M/d" and a
                ' "/" date separator, 7 March prints as "3/7".
                Dim dateStr = string.Format("{0:" & dateFmt & "}", rs("inputtime").Value)
                ReStr = ReStr & "<td class=""" & TdCss & """><div align=""right""><font color=" & dateColor & ">" & dateStr & "</font></div></td>"
            end if
            ReStr = ReStr & "</tr>"
            rs.MoveNext
        end while
        rs.Close
        rs = Nothing
        ReStr=ReStr & "</table>"
        return ReStr
    End Function

    <PageTagAttribute("获取文章信息列表", Nothing)> _
      Public Shared Function CreateArticle(Optional ByVal articleType As String = "article", _
                                           Optional ByVal rowNum As Integer = 8, _
                                           Optional ByVal bigClassId As Integer = -1, _
                                           Optional ByVal textLen As Integer = 24, _
                                           Optional ByVal orderBy As Integer = 0, _
                                           Optional ByVal dateFormat As String = Nothing, _
                                           Optional ByVal TableCss As String = "", _
                                           Optional ByVal TdCss As String = "")
        Dim ReStr, ShowUrl, rs, sqlstr
        ' The channel's ChannelType names the table, Asean_{ChannelType}, that the list reads
        ' from.
        Dim ChannelType = GetChannelProperty(articleType, "ChannelType", "C_dir")
        ReStr = "<table width=""100%""  border=""0"" cellspacing=""1"" cellpadding=""1"" class=""" & TableCss & """>"
        ' {0} is the table suffix, {1} the row count and {2} the class id. As in CreateHelp, -1
        ' selects every class.
        sqlstr = "select top {1} * from Asean_{0} where Passed=1 and deled=0 and (bigClassId={2} or {2}=-1)"
        ' Only channels of type "article" share a table, so only they are filtered further by
        ' their channel ID.
        if LCase(ChannelType)="article" Then sqlstr=sqlstr & " and Channelid=" & GetChannelProperty(articleType,"ID","C_dir")
        sqlstr = sqlstr & " order by "
        ' Index 0 of the split array is empty, so only orderBy values 1 to 5 add a sort column.
        ' For example, orderBy=2 adds "Tuijian desc, ".
        if orderBy>=1 and orderBy<=5 Then  sqlstr = sqlstr & "|guding|Tuijian|Toutiao|Binpai|hits".Split("|"c)(orderBy) & " desc, "
        ' id descending is always the final sort key, so rows tied on the chosen flag still come
        ' out newest first.
        sqlstr = sqlstr & "id desc"
        sqlstr = string.Format(sqlstr, ChannelType, rowNum, bigClassId)
        rs = DBMS.Execute(sqlstr, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        while not rs.eof
            ShowUrl = GetDetailUrl(rs("id").Value, articleType, Nothing, True)
            ReStr = ReStr & "<tr>" _
                    & "<td class=""" & TdCss & """>" _
                    & "·<a href=" & ShowUrl & " target=""_Blank"" title=""" & rs("Title").Value & """><font color=" & rs("Biaoticolor").Value & ">" _
                    & FixedLenText(rs("title").Value, textLen, "…") _
                    & "</font></a>" _
                    & "</td>"
            ' The date cell appears only when dateFormat passes NotNull and the row has a date.
            ' Rows without one get a single cell.
            if NotNull(dateFormat) AndAlso Not IsDBNull(rs("inputtime").Value) then
                ReStr = ReStr & "<td class=""" & TdCss & """><div align=""right""><font color=""#999999"">" _
                    & CDate(rs("inputtime").Value).ToString(dateFormat) _
                    & "</font></div></td>"
            end if
            ReStr = ReStr & "</tr>"
            rs.MoveNext
        end while
        rs.Close
        rs = Nothing
        ReStr=ReStr & "</table>"
        return ReStr
    End Function

    <PageTagAttribute("获取分类信息列表", "classad")> _
Public Shared Function CreateClassadList(Optional ByVal classNum As Integer = 50, Optional ByVal columnCount As Integer = 1, _
                                         Optional ByVal textLength As Integer = 20, Optional ByVal classType As Integer = -1, _
                                         Optional ByVal TableCss As String = "", _
                                         Optional ByVal TdCss As String = "")
        Dim rs : Dim ii = 0 
        ' Only ads flagged shouye=1 are listed, at most classNum of them.
        Dim sqlstr = "select top " & classNum & " title,color,type,adid,url from Asean_classad where shouye=1 "
        ' With a positive classType, the type name is looked up and matched with LIKE.
        ' Concatenating "" turns a missing name into "", giving LIKE '%%', which matches every
        ' non-null type.
        if classType>0 Then sqlstr = sqlstr & " AND type LIKE '%" & Replace(DBMS.ExecScalar("SELECT name FROM Asean_classadtype WHERE id=" & classType) & "", "'", "''") & "%'" 
        sqlstr = sqlstr & " order by money desc,ontop desc,adid desc"
        rs = DBMS.Execute(sqlstr, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' The first row is opened here, so an empty result still yields one empty row.
        Dim ReStr = "<table width=""100%""  border=""0"" cellspacing=""1"" cellpadding=""1"" class=""" & TableCss & """><tr>"
        While Not rs.EOF
            ii += 1
            ReStr += "<td  class=""" & TdCss & """>"
            ' Ads with a non-empty url link through classad/url.aspx by adid. All others link to
            ' their detail page.
            if (IsNull(rs("url").Value) = False AndAlso rs("url").Value <> "") Then
                ReStr += "[" & rs("type").Value & "]<a href=""" & AppConst.SiteUrl & "/classad/url.aspx?id=" & rs("adid").Value & _
                         """ target=_blank title=""" & HttpUtility.HtmlEncode(rs("title").Value & "") & """>" & _
                            FixedLenText(rs("title").Value, textLength, "…") & "</a>" & vbcrlf
            Else
                ReStr += "[" & rs("type").Value & "]<a href=""" & GetDetailUrl(rs("adid").Value, "classad", Nothing, True) & _
                         """ target=_blank title=""" & HttpUtility.HtmlEncode(rs("title").Value & "") & """>" & _
                            FixedLenText(rs("title").Value, textLength, "…") & "</a>" & vbCrLf
            End If
            ReStr += "</td>"
            rs.MoveNext()
            ' ii counts cells, and a new row starts after every columnCount cells unless no rows
            ' remain. For example, 7 ads with columnCount=3 give rows of 3, 3 and 1. columnCount
            ' must be positive, because Mod 0 throws.
            if (((ii) Mod (columnCount)) = 0 AndAlso not rs.EOF) then ReStr += "</tr><tr>"
        End While
        rs.Close()
        rs = Nothing
        ReStr += "</tr></table>"
        return ReStr
    End Function

#End Region

End Class
