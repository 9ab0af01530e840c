' Builds HTML table fragments for page blocks from database rows. Each public function runs a
' TOP-N query ordered newest first, walks the ADODB recordset to its end while concatenating
' markup, then closes the recordset and returns the string. Field values go through
' EncodeHtmlValue, and titles or names are first shortened with FixedLenText. Detail links come
' from GetDetailUrl, and a numeric date format code can be turned into a pattern by GetDateFormat.
Partial Public Class AppFun

    ''' <summary>
    ''' Lays items out in a grid with colNum items per table row. With showDate each item fills two
    ''' cells, so a grid row has 2 * colNum cells. A colNum of zero makes the Mod test throw.
    ''' </summary>
    <PageTag("获取首页推荐并排信息列表")>
    Public Shared Function CreateBingpai(Optional ByVal rowNum As Integer = 12, Optional ByVal showDate As Boolean = False, Optional ByVal dateFmt As String = "M/d", Optional ByVal dateColor As String = "#999999", Optional ByVal colNum As Integer = 2, Optional ByVal textlength As Integer = 26, Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "") As String
        Dim Pubstr, chushuju, infoDate
        Dim i
        Pubstr = "<table width=""100%""  border=""0"" cellspacing=""1"" cellpadding=""1"" class=""" & TableCss & """><tr>"
        ' Only rows with i_ontop = 0 are read, highest id first, and rowNum caps the count through
        ' TOP.
        chushuju = DBMS.Execute("select top " & rowNum & " * from Asean_Iinfo where i_ontop=0 order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        i = 1
        Do While Not chushuju.eof
            ' The title is shortened before it is encoded, so entities such as &amp; don't count
            ' toward textlength.
            Pubstr = Pubstr & "<td class=""" & TdCss & """>·<a href=""" & EncodeHtmlValue(chushuju("i_turl").value) & """ target=""_Blank"" title=""" & EncodeHtmlValue(chushuju("i_title").value) & """><font color=""" & EncodeHtmlValue(chushuju("I_color").value) & """>" & EncodeHtmlValue(FixedLenText(chushuju("i_title").value, textlength, "…")) & "</font></a>"
            Pubstr = Pubstr & "</td>"
            If showDate Then
                ' dateFmt is overwritten on the first item, so later items test the resolved
                ' pattern instead of the numeric code.
                If IsNumeric(dateFmt) Then
                    dateFmt = GetDateFormat(CInt(dateFmt))
                End If
                ' The pattern is placed inside a composite format item, so "M/d" becomes
                ' "{0:M/d}". With it, March 5 prints as 3, the culture's date separator, then 5. A
                ' pattern containing a brace makes String.Format throw.
                infoDate = String.Format("{0:" & dateFmt & "}", chushuju("i_datatime").value)
                Pubstr = Pubstr & "<td class=""" & TdCss & """><div align=""right""><font color=" & dateColor & ">" & infoDate & "</font></div></td>"
            End If
            ' With rowNum 12 and colNum 2, i reaches 2, 4 … 12, and each of those items closes its
            ' row and opens the next one. The final "</tr></table>" then closes the row opened
            ' after the last item.
            If (i Mod colNum) = 0 Then
                Pubstr = Pubstr & "</tr>"
                Pubstr = Pubstr & "<tr>"
            End If
            chushuju.Movenext()
            i += 1
        Loop
        chushuju.Close()
        chushuju = Nothing
        Pubstr = Pubstr & "</tr></table>"
        Return Pubstr
    End Function

#Region "获取网站广告推荐列表"

    ''' <summary>
    ''' Writes one item per table row, taken from rows whose i_ontop equals ontopType. When no rows
    ''' match, the placeholder row from the branch below is written instead.
    ''' </summary>
    <PageTag("获取网站广告推荐列表")>
    Public Shared Function CreateSiteAdInfo(ByVal ontopType As Integer, ByVal newsNum As Integer, ByVal colNum As Integer, Optional ByVal showDate As Boolean = False, Optional ByVal dateFmt As String = "M/d", Optional ByVal dateColor As String = "#999999", Optional ByVal textlength As Integer = 32, Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "")
        Dim Pubstr = "<table width=""100%""  border=""0"" cellspacing=""1"" cellpadding=""1"">"
        Dim rs = DBMS.Execute("select top " & newsNum & " * from Asean_Iinfo where i_ontop=" & ontopType & " order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        ' When there are no rows, a single placeholder row is written in place of the list.
        If rs.EOF Then
            Pubstr = Pubstr & "<tr><td>暂无推荐信息...</td></tr>"
            rs.Close()
        Else
            Dim infoDate
            Do While Not rs.eof
                infoDate = rs("I_datatime").value
                Pubstr = Pubstr & "<tr>"
                Pubstr = Pubstr & "<td class=""" & TdCss & """>·<a href=""" & EncodeHtmlValue(rs("i_turl").value) & """ target=""_blank"" title=""" & EncodeHtmlValue(rs("i_title").value) & """><font color=""" & EncodeHtmlValue(rs("I_color").value) & """>" & EncodeHtmlValue(FixedLenText(rs("i_title").value, textlength, "…")) & "</font></a>"
                Pubstr = Pubstr & "</td>"
                If showDate Then
                    ' Same numeric-code handling as in CreateBingpai: the code is resolved once
                    ' and then reused for later rows.
                    If IsNumeric(dateFmt) Then
                        dateFmt = GetDateFormat(CInt(dateFmt))
                    End If
                    infoDate = String.Format("{0:" & dateFmt & "}", rs("I_datatime").value)
                    Pubstr = Pubstr & "<td class=""" & TdCss & """><div align=""right""><font color=" & dateColor & ">" & infoDate & "</font></div></td>"
                End If
                Pubstr = Pubstr & "</tr>"
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        End If
        Pubstr = Pubstr & "</table>"
        Return Pubstr
    End Function

#End Region

#Region "获取最新订单列表"

    ''' <summary>
    ''' Writes one row per recent order with four cells: the nav picture, the order number, the
    ''' product name linked to its detail page, and the order date.
    ''' </summary>
    <PageTag("获取最新订单列表", "shopping")>
    Public Shared Function CreateNewOrders(Optional ByVal ordersNum As Integer = 3, Optional ByVal textLength As Integer = 19, Optional ByVal dateFmt As String = "M/d", Optional ByVal intNavPic As Integer = 1)
        Dim Newstr = "<table width=""100%""  border=""0"" cellspacing=""1"" cellpadding=""0"">"
        Dim rs, rsUrl
        rs = DBMS.Execute("select top " & ordersNum & " * from Sql_OrderFrom order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        If rs.EOF Then
            Newstr = Newstr & "<tr><td>暂无订单...</td></tr>"
            rs.Close()
        Else
            Do While Not rs.eof
                ' ProductsID goes through CInt, so a null or non-numeric value throws before any
                ' markup for that order is added.
                rsUrl = GetDetailUrl(CInt(rs("ProductsID").value),
                                          "Shopping", Nothing, True)
                Newstr = Newstr & "<tr>"
                Newstr = Newstr & "<td height=""22"">" & GetNavPicture(intNavPic) & "</td>"
                Newstr = Newstr & "<td height=""22"" width=120><a href=""#"" title=""订单号：" & EncodeHtmlValue(rs("OrderFormNum").value) & """>" & EncodeHtmlValue(rs("OrderFormNum").value) & "</a></td>"
                Newstr = Newstr & "<td height=""22""><a href=" & rsUrl & " target=""_Blank"" title=""产品名称：" & EncodeHtmlValue(rs("P_name").value) & """><div align=""left"">" & EncodeHtmlValue(FixedLenText(rs("P_name").value, textLength, "…")) & "</div></a></td>"
                ' A numeric dateFmt is not passed through GetDateFormat here; it is used directly
                ' as a custom DateTime pattern. A null inputtime makes CDate throw.
                Newstr = Newstr & "<td height=""22"" width=30><div align=""right"">" & CDate(rs("inputtime").value).ToString(dateFmt) & "</div></td>"
                Newstr = Newstr & "</tr>"
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        End If
        Newstr = Newstr & "</table>"
        Return Newstr

    End Function

#End Region

    '首页之最新明星
    <PageTag("最新企业明星列表", "company,conews")>
    Public Shared Function CreateNewStar(Optional ByVal starNum As Integer = 6)
        ' Each approved star (star_pass = 1), newest star_date first, gets its own cell holding a
        ' nested table. The nested table has an 80x80 picture and the name, and both link to the
        ' same detail page.
        Dim rsUrl
        Dim bodystr = vbCrLf & "<table width=""100%"" height=""120""  border=""0"" cellpadding=""0"" cellspacing=""0""><tr>"
        Dim rs = DBMS.Execute("Select Top " & starNum & " * From Asean_star Where star_pass=1 Order By star_date desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' The empty branch closes the outer row itself, while the filled branch closes it after
        ' the loop. In both cases the recordset is closed only once, after the If.
        If rs.EOF Then
            bodystr = bodystr & "<td>暂无企业明星...</td></tr>"
        Else
            Do While Not rs.EOF
                ' rsUrl holds the name cut to 13 characters and encoded, and it is used as the
                ' link text in the name cell.
                rsUrl = EncodeHtmlValue(FixedLenText(rs("star_name").value, 13, "…")) & ""
                bodystr = bodystr & Chr(13) & Chr(10) & "<td width=""12%"" valign=""top""><table width=""96%"" height=""128""  border=""0"" cellpadding=""0"" cellspacing=""1"" bgcolor=""#EBEBEB"">"
                bodystr = bodystr & Chr(13) & Chr(10) & "<tr bgcolor=""#FFFFFF""><td height=""70"" align=""center"" bgcolor=""#FFFFFF"">"
                ' The picture path joins /company/star/ with the encoded file name from star_pic.
                bodystr = bodystr & Chr(13) & Chr(10) & "<a href=""" & GetDetailUrl(CInt(rs("star_id").value), "Company",
                                                                                    "stardetail", True) & """ target=""_blank""><img src=""/company/star/" & EncodeHtmlValue(rs("star_pic").value) & """ alt=""" & EncodeHtmlValue(rs("star_name").value) & """ width=80 height=80 border=0>"
                bodystr = bodystr & Chr(13) & Chr(10) & "</a></td>"
                bodystr = bodystr & Chr(13) & Chr(10) & "</tr><tr>"
                bodystr = bodystr & Chr(13) & Chr(10) & "<td height=""29"" align=""center"" bgcolor=""#FFFFFF"">姓名：<a href=""" & GetDetailUrl(CInt(rs("star_id").value), "Company",
                                                                                                                                            "stardetail", True) & """ title=""" & EncodeHtmlValue(rs("star_name").value) & """ target=""_blank"">" & rsUrl & "</a></td>"
                bodystr = bodystr & Chr(13) & Chr(10) & "</tr></table></td>"
                rs.MoveNext()
            Loop
            bodystr = bodystr & Chr(13) & Chr(10) & "</tr>"
        End If
        bodystr = bodystr & Chr(13) & Chr(10) & "</table>"
        rs.Close()
        rs = Nothing
        Return bodystr
    End Function

    ''' <summary>
    ''' Null and DBNull both return an empty string, so callers can pass raw field values without
    ''' checking them. Other values are converted with ToString and then HTML-encoded, so quotes,
    ''' ampersands and angle brackets become entities and cannot end the attribute or tag they are
    ''' placed in.
    ''' </summary>
    Private Shared Function EncodeHtmlValue(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return ""
        End If
        Return System.Web.HttpUtility.HtmlEncode(value.ToString())
    End Function

End Class
