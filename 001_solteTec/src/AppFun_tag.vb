' Builds the HTML for the "products" page tag. It queries the SQL_products view, narrowed by
' recommendation/hot flags, an optional type and a class filter, for at most rowCount records,
' highest id first. It then walks the recordset to emit one nested table per product. In text
' style each cell holds a linked title with an optional date. In picture style each cell holds a
' thumbnail plus either the title alone or the title with company, contact and phone lines. Cells
' wrap into rows of columnCount, and the recordset is closed in the Finally block once the loop
' ends.
Imports System.Web
Imports System.Web.UI



Imports ADODB
Imports solteTec.DBUtility
Partial Public Class AppFun

#Region "自定义标签"
    '---------------------------------------------------------------------
    '函数名：产品展厅(产品列表)
    '参 数：pictureStyle:true-图片样式/false-文本样式
    '返回值：产品列表
    '备 注：该函数将用户产品数据表作为数据源
    '---------------------------------------------------------------------
    <PageTagAttribute("产品展厅自定义标签", "products")> _
    Public Shared Function CreateProducts(ByVal pictureStyle As Boolean, Optional ByVal classes As String = Nothing, _
                                          Optional ByVal rowCount As Integer = 10, Optional ByVal columnCount As Integer = 1, Optional ByVal textLength As Integer = 30, _
                                          Optional ByVal intNavPic As Integer = 1, Optional ByVal isTuiJian As Boolean = False, Optional ByVal isHot As Boolean = False, _
                                          Optional ByVal showDate As Boolean = False, Optional ByVal dateFmt As String = "M/d", Optional ByVal dateColor As String = "#999999", _
                                          Optional ByVal picWidth As Integer = 130, Optional ByVal picHeight As Integer = 90, Optional ByVal textRight As Boolean = True, _
                                          Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "", Optional ByVal pType As Integer = -1) As Object
        Dim sb As String
        Dim rs As Object
        Dim guestbookUrl As String
        Dim i As Integer
        Dim pic0, strDate As String
        Dim width, height As Integer
        pic0 = GetNavPicture(intNavPic)

        Dim sql As String = "select TOP " & rowCount & " * from SQL_products where Isprice=0 and P_Unit=1 "

        ' Both flags together accept p_unitb 1 or 3, isTuiJian alone accepts only 1, and isHot
        ' alone accepts only 3. With neither flag, p_unitb is not filtered.
        If isTuiJian And isHot Then
            sql += " and (p_unitb=1 or p_unitb=3) "
        ElseIf isTuiJian Then
            sql += " and p_unitb=1 "
        ElseIf isHot Then
            sql += " and p_unitb=3 "
        End If

        ' The default pType of -1 adds no type condition, so any negative value lists every type.
        If pType >= 0 Then
            sql += " and p_type=" & pType
        End If

        ' The class condition is appended before ORDER BY, so it must return a clause that fits
        ' after the existing WHERE conditions.
        sql += GetInClassWhere(classes, "P_bigclassid", "P_smallclassid") & " order by id desc"

        ' The cursor is opened before the Try, so the Finally only closes a recordset that was
        ' actually obtained.
        rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Try

        '创建单列产品列表
        sb = "<table style='width:100%;margin-top:1px' border=0 cellspacing=0 cellpadding=0><tr>"
        For i = 1 To rowCount
            If rs.eof Then
                Exit For
            End If
            sb += vbCrLf & "<td>"
            '根据用户 userid 构建对应的资讯访问相对路径
            guestbookUrl = GetCompanyUrl(rs!M_Habitus.Value, rs!coid.Value, rs!P_userid.Value)

            '输出产品标题
            If Not pictureStyle Then '以字符串样式输出
                If showDate Then
                    '格式化日期
                    If IsNumeric(dateFmt) Then dateFmt = GetDateFormat(CInt(dateFmt))
                    ' The format becomes a composite pattern, so the default "M/d" gives "{0:M/d}"
                    ' and renders a date such as 3/7.
                    strDate = String.Format("{0:" & dateFmt & "}", rs!datatime.Value)
                    '显示发布日期
                    sb += "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"" class=" & TableCss & ">"
                    sb += "<tr>"
                    sb += "<td class=" & TdCss & ">" & pic0 & "<A href=""" & GetDetailUrl(rs!id.Value, "products", Nothing, True) & """ target=_blank>" & CovtTitle(FixedLenText(rs!P_name.Value, textLength, "…")) & "</A></td>"
                    sb += "<td><div align=""right""><font color=" & dateColor & ">" & strDate & "</font></div></td>"
                    sb += "</tr></table>"
                Else
                    '不显示发布日期
                    sb += "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"" class=" & TableCss & ">"
                    sb += "<tr>"
                    sb += "<td class=" & TdCss & ">" & pic0 & "<A href=""" & GetDetailUrl(rs!id.Value, "products", Nothing, True) & """ target=_blank>" & CovtTitle(FixedLenText(rs!P_name.Value, textLength, "…")) & "</A></td>"
                    sb += "</tr></table>"
                End If
            Else '以图片样式输出
                ' Each image cell is 10 pixels larger than the picture in each direction, so the
                ' defaults 130x90 give a 140x100 cell.
                width = picWidth + 10 : height = picHeight + 10
                sb += "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"" class=" & TableCss & ">"
                sb += "<tr>"
                sb += "<td width=" & width & " height=" & height & "><div align=""center""><a href=""" & GetDetailUrl(rs!id.Value, "products", Nothing, True) & """ target=_blank><img src=""" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlAttributeEncode(Convert.ToString(rs!P_smallPic.Value)) & """ width=" & picWidth & " height=" & picHeight & " border=""0"" class=""pic1""></a></div></td>"
                ' When textRight is False, the text table moves to a second row under the image
                ' instead of sitting beside it.
                If Not textRight Then sb += "</tr><tr>"
                sb += "<td><table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"">"
                sb += "<tr>"
                If Not textRight Then
                    sb += "<td class=" & TdCss & "><a href=""" & GetDetailUrl(rs!id.Value, "products", Nothing, True) & """ target=_blank>" & CovtTitle(FixedLenText(rs!P_name.Value, textLength, "…")) & "</a></td>"
                Else
                    sb += "<td class=" & TdCss & "><a href=""" & GetDetailUrl(rs!id.Value, "products", Nothing, True) & """ target=_blank><span class=font14b>" & CovtTitle(FixedLenText(rs!P_name.Value, textLength, "…")) & "</span></a></td>"
                End If
                sb += "</tr>"
                ' The company, contact and telephone lines are emitted only in the side-by-side
                ' layout.
                If textRight Then
                    sb += "<tr>"
                    sb += "<td class=" & TdCss & "><a href=""" & HttpUtility.HtmlAttributeEncode(guestbookUrl) & """  target=_blank>" & CovtTitle(FixedLenText(rs!C_name.Value, textLength, "…")) & "</a></td>"
                    sb += "</tr>"
                    sb += "<tr>"
                    sb += "<td class=" & TdCss & ">联系人：" & HttpUtility.HtmlEncode(Convert.ToString(rs!C_ceo.Value)) & "</td>"
                    sb += "</tr>"
                    sb += "<tr>"
                    sb += "<td class=" & TdCss & ">Tel：" & HttpUtility.HtmlEncode(Convert.ToString(rs!M_Tel.Value)) & "</td>"
                    sb += "</tr>"
                End If
                sb += "</table></td>"

                sb += "</tr>"
                sb += "</table>"
            End If

            ' The cursor advances before the column check, so the EOF test below reports whether
            ' another product follows.
            rs.movenext()

            '产品列表分栏处理
            sb += vbCrLf & "</td>"
            ' With columnCount 3, a new row starts after items 3, 6 and 9, but only if more
            ' records remain, which avoids a trailing empty row. A columnCount of 0 makes Mod
            ' throw, and the Finally still closes the recordset.
            If (i Mod columnCount = 0) AndAlso Not rs.EOF Then
                sb += vbCrLf & "</tr><tr>"
            End If
        Next
        sb += vbCrLf & "</tr></table>"
        Finally
            rs.Close()
        End Try

        ' The markup string is returned typed as Object.
        Return sb

    End Function

#End Region

End Class
