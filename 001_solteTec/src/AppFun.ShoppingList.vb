' Builds the HTML for the online ordering page tag by querying up to infoNum priced products and
' laying each one out as a table cell. The query is assembled from the recommended/hot flags,
' product type and class filter, then read once through a read-only keyset cursor. Each record
' becomes either a one-line text entry (navigation symbol, name link, price, optional order link)
' or a picture block with name, price, icons and company. Cells wrap into a new row every
' columnCount items.
Imports System.Data.OleDb
Imports System.Web
Imports System.Security.Cryptography
Imports ADODB

Imports solteTec.DBMS
Imports solteTec.AppConst
Imports solteTec.Accredit
Partial Public Class AppFun


    '信息调用 
    '显示标题和图片 
    <PageTagAttribute("在线定购自定义标签", "shopping")> _
    Public Shared Function CreateShopping(ByVal pictureStyle As Boolean, Optional ByVal classes As String = Nothing, Optional ByVal infoNum As Integer = 10, Optional ByVal columnCount As Integer = 1, Optional ByVal textLength As Integer = 30, Optional ByVal intNavPic As Integer = 1, Optional ByVal isTuiJian As Boolean = False, Optional ByVal isHot As Boolean = False, Optional ByVal onlineBuy As Boolean = False, Optional ByVal onlineBuyColor As String = "#999999", Optional ByVal picWidth As Integer = 130, Optional ByVal picHeight As Integer = 90, Optional ByVal textRight As Boolean = True, Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "", Optional ByVal pType As Integer = -1)
        Dim sql, info, content, height, width
        ' TOP uses the same infoNum that bounds the loop below. Isprice=1 and P_Unit=1 are applied
        ' on every call.
        sql = "select TOP " & infoNum & " * from SQL_products where Isprice=1 and P_Unit=1 "

        ' With both flags set, a product qualifies with p_unitb 1 or 3. With one flag, only that
        ' value qualifies. With neither, p_unitb is not filtered.
        If isTuiJian And isHot Then
            sql = sql & " and (p_unitb=1 or p_unitb=3) "
        ElseIf isTuiJian Then
            sql = sql & " and p_unitb=1 "
        ElseIf isHot Then
            sql = sql & " and p_unitb=3 "
        End If
        ' The default pType of -1 skips the type filter; any value from 0 up restricts to that
        ' p_type.
        If pType >= 0 Then
            sql = sql & " and p_type=" & pType
        End If
        ' The class condition must come before ORDER BY. Descending id puts the highest ids first.
        sql = sql & GetInClassWhere(classes, "P_bigclassid", "P_smallclassid") & " order by id desc"

        info = Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        content = "<table width=100% border=0 cellspacing=0 cellpadding=0><tr>"
        Dim i As Integer
        ' The loop ends after infoNum cells or at end of data, whichever comes first. An empty
        ' result still yields a table with one empty row.
        For i = 1 To infoNum
            If info.eof Then Exit For
            content = content & vbCrLf & "<td>"
            If pictureStyle = False Then
                content &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                content &= "<tr>"
                '输出导航的图片或符号 
                content = content & "<td class=""" & TdCss & """>" & GetNavPicture(intNavPic) & "<A href=""" & GetDetailUrl(CInt(info("id").Value), "shopping", Nothing, True) & """ target=_blank>" & CovtTitle(FixedLenText(info("P_name").Value, textLength, "…")) & "</A></td>"
                content = content & "<td class=""" & TdCss & """><font color=#cc0000>[" & HttpUtility.HtmlEncode(Convert.ToString(info("P_price").Value)) & "元]</font></td>"
                If onlineBuy = True Then
                    content &= "<td align=""right"" width=""50px"" class=""" & TdCss & """><a href=" & SiteUrl & "/shopping/ShoppingForm.aspx?id=" & info("id").Value & "><font color=" & onlineBuyColor & ">在线订购</font></a></td>"
                End If
                content &= "</tr></table>"
                '内容结束 
            Else
                ' The picture cell is 10 pixels larger than the image each way, so the default
                ' 130x90 gives a 140x100 cell.
                width = picWidth + 10
                height = picHeight + 10
                content &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                content &= "<tr>"
                content = content & "<td width=" & width & " height=" & height & "><div align=""center""><a href=""" & GetDetailUrl(CInt(info("id").Value), "shopping", Nothing, True) & """ target=_blank><img src=""" & SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(Convert.ToString(info("P_smallPic").Value)) & """ width=" & picWidth & " height=" & picHeight & " border=""0""></a></div></td>"
                ' When textRight is False, the row is closed here so the name and price sit under
                ' the image. Otherwise they share the row to its right.
                If textRight = False Then
                    content &= "</tr><tr>"
                End If
                content &= "<td><table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"">"
                content &= "<tr>"
                If textRight = False Then
                    content = content & "<td  class=" & TdCss & "><a href=""" & GetDetailUrl(CInt(info("id").Value), "shopping", Nothing, True) & """ target=_blank>" & CovtTitle(FixedLenText(info("P_name").Value, textLength, "…")) & "</a></td>"
                Else
                    content = content & "<td  class=" & TdCss & "><a href=""" & GetDetailUrl(CInt(info("id").Value), "shopping", Nothing, True) & """ target=_blank><span class=font14b>" & CovtTitle(FixedLenText(info("P_name").Value, textLength, "…")) & "</span></a></td>"
                End If
                content &= "</tr>"

                content &= "<tr>"
                content = content & "<td  class=" & TdCss & "><span class=font14b>价格:" & HttpUtility.HtmlEncode(Convert.ToString(info("P_price").Value)) & "元</span></td>"
                content &= "</tr>"
                ' The buy and favorite icons and the company line appear only in the text-right
                ' layout. The buy icon additionally needs onlineBuy, while the favorite link
                ' always sends F_type=3.
                If textRight = True Then
                    content = content & "<tr><td  class=" & TdCss & ">"
                    If onlineBuy = True Then
                        content &= "<a href=""" & SiteUrl & "/shopping/ShoppingForm.aspx?id=" & info("id").Value & """><img src=""" & SiteUrl & "/shopping/images/buy.gif"" border=""0""></a>&nbsp;&nbsp;"

                    End If
                    content = content & "<a href=""" & SiteUrl & "/" & UserPath & "/user_favorite_info.aspx?F_id=" & info("id").Value & "&F_type=3&send=add""><img src=""" & SiteUrl & "/shopping/images/fav.gif"" border=""0""></a></td>"
                    content &= "</tr>"

                    content &= "<tr>"
                    content = content & "<td  class=" & TdCss & ">公司:" & HttpUtility.HtmlEncode(Convert.ToString(info("C_name").Value)) & "</td>"
                    content &= "</tr>"
                End If
                content &= "</table></td>"
                content &= "</tr>"
                content &= "</table>"

            End If

            ' Advancing before the wrap test lets EOF report whether another cell follows. For
            ' example, with columnCount 2 and 4 records, a row break follows item 2 but not item
            ' 4, so no empty trailing row is emitted.
            info.movenext()
            content = content & vbCrLf & "</td>"
            ' columnCount must be at least 1, because a zero divisor makes Integer Mod throw.
            If (i Mod columnCount = 0) AndAlso Not (info.EOF) Then
                content = content & vbCrLf & "</tr><tr>"
            End If

        Next i
        info.Close()

        ' The last row and the outer table are closed however many cells were written, including
        ' when there were none.
        content = content & vbCrLf & "</tr></table>"

        Return content
    End Function

End Class
