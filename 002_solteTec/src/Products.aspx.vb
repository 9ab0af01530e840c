Imports ADODB
Imports System.Web

Public Class Sitemb_Products
    Inherits SafePage

    '产品列表

    Protected rsp As Recordset

    ''' <summary>
    ''' Builds the whole product page as one HTML string: a category link bar from
    ''' Asean_MemberClass, then a grid from Asean_Productscn with up to 18 products per page, three
    ''' per row.
    ''' </summary>
    Protected Function GetProductHtml()
        Dim k, rsc
        Dim userid = Request.QueryString("userid")

        ' Doubling single quotes keeps the userid inside the quoted SQL literal, and categories
        ' come highest MC_OrderBy first.
        Dim sqlc = "select * from Asean_MemberClass where MC_Userid='" & Replace(Userid, "'", "''") & "' order by MC_OrderBy desc"
        rsc = DBMS.Execute(sqlc, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        GetProductHtml = GetProductHtml & "	<table style='width:555' border='0' align='center' cellpadding='0' cellspacing='0'>"
        GetProductHtml = GetProductHtml & vbCrLf & "      <tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "        <td style='height:10'></td>"
        GetProductHtml = GetProductHtml & vbCrLf & "      </tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "    </table>"

        ' The category bar sits in its own bordered table, headed by the T_bg cell.
        GetProductHtml = GetProductHtml & vbCrLf & "	<table style='width:96%' border='0' align='center' cellpadding='2' cellspacing='1' class='lrtt'>"
        GetProductHtml = GetProductHtml & vbCrLf & "      <tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "        <td class='T_bg' style='padding-left:5px'>产品分类："
        ' With no categories, a placeholder text takes the place of the link list.
        If rsc.EOF Then
            GetProductHtml = GetProductHtml & vbCrLf & "没有添加分类..."
        Else
            While Not rsc.EOF
                ' JtHtml picks the static-looking link form (Products.<userid>_<id>.html) over the
                ' query-string form, and both forms HTML-encode the category name.
                If AppConst.JtHtml Then
                    GetProductHtml = GetProductHtml & "·<a href='Products." & HttpUtility.HtmlEncode(CStr(Userid)) & "_" & rsc("id").Value & ".html'>" & HttpUtility.HtmlEncode(CStr(rsc("MC_Name").Value & "")) & "</a>"
                Else
                    GetProductHtml = GetProductHtml & "·<a href='Products.aspx?userid=" & HttpUtility.HtmlEncode(HttpUtility.UrlEncode(CStr(Userid))) & "&P_MyClassID=" & rsc("id").Value & "'>" & HttpUtility.HtmlEncode(CStr(rsc("MC_Name").Value & "")) & "</a>"
                End If
                rsc.MoveNext()
            End While
        End If
        GetProductHtml = GetProductHtml & vbCrLf & "      </td></tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "    </table>"

        rsc.Close()
        rsc = Nothing

        '产品列表1循环开始
        Dim sql = "select P_name,id,P_smallPic,Isprice,P_pattern from Asean_Productscn where P_Userid='" & Replace(Userid, "'", "''") & "' and P_safe=0 and Isprice=0"
        Dim P_MyClassID = Request("P_MyClassID")
        ' A category filter is added only when P_MyClassID is present, which narrows the list to
        ' one category.
        If Not AppFun.IsNull(P_MyClassID) Then
            sql = sql & " and P_MyClassID='" & Replace(P_MyClassID, "'", "''") & "'"
        End If
        ' Newest id comes first, and the base query lists only rows where P_safe and Isprice are
        ' both 0.
        sql = sql & " order by id desc"

        ' rsp is kept in a field rather than a local, so Page_Loaded can close it after rendering.
        rsp = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        GetProductHtml = GetProductHtml & vbCrLf & "			<table style=""width:96%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        GetProductHtml = GetProductHtml & vbCrLf & "      <tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "        <td style=""height:10"" colspan=""3""></td>"
        GetProductHtml = GetProductHtml & vbCrLf & "      </tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "      <tr>"
        GetProductHtml = GetProductHtml & vbCrLf & "        <td style=""width:32%"" valign=""center"" align=""center"">"
        ' An empty result yields a single placeholder item and skips paging entirely.
        If (rsp.EOF) Then
            GetProductHtml = GetProductHtml & vbCrLf & "<li>暂无相关信息!</li>"
        Else

            ' Setting PageSize before AbsolutePage makes ADO split the keyset into pages of 18, so
            ' 40 rows give a PageCount of 3.
            rsp.PageSize = 18
            Dim pageNo As Integer
            ' A missing, non-numeric or below-1 page value falls back to page 1.
            If Not Integer.TryParse(Request("page"), pageNo) OrElse pageNo < 1 Then pageNo = 1
            ' A page number that is too large is clamped to the last page, so page=9 with 3 pages
            ' shows page 3.
            If pageNo > rsp.PageCount Then pageNo = rsp.PageCount
            rsp.AbsolutePage = pageNo

            ' Emits at most one page of products, and the EOF check ends the last, partial page
            ' early.
            For k = 1 To rsp.PageSize
                If rsp.EOF Then Exit For
                '输出
                GetProductHtml = GetProductHtml & vbCrLf & "		<table style='background-color:#D9D9D9; height:100; width:100' border='0' align='center' cellpadding='2' cellspacing='1'>"
                GetProductHtml = GetProductHtml & vbCrLf & "          <tr>"
                GetProductHtml = GetProductHtml & vbCrLf & "            <td style='background-color:#FFFFFF'><div align='center'>"
                ' Products with no small picture show a text placeholder instead of an image link.
                If AppFun.IsNull(rsp.Fields("P_smallpic").Value) Then
                    GetProductHtml = GetProductHtml & vbCrLf & "                <font color='#666666'>无图</font>"
                Else
                    If (AppConst.JtHtml) Then
                        GetProductHtml = GetProductHtml & vbCrLf & "                <a href='Products_detail." & rsp.Fields("id").Value & ".html'><img src='" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(CStr(rsp.Fields("P_smallPic").Value & "")) & "' width='80' height='80' border='0' /></a>"
                    Else
                        GetProductHtml = GetProductHtml & vbCrLf & "                <a href='Products_detail.aspx?id=" & rsp.Fields("id").Value & "'><img src='" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(CStr(rsp.Fields("P_smallPic").Value & "")) & "' width='80' height='80' border='0' /></a>"
                    End If
                End If

                GetProductHtml = GetProductHtml & vbCrLf & "            </div></td>"
                GetProductHtml = GetProductHtml & vbCrLf & "          </tr>"
                GetProductHtml = GetProductHtml & vbCrLf & "        </table>"
                GetProductHtml = GetProductHtml & vbCrLf & "		<table style='width:166' border='0' align='center' cellpadding='0' cellspacing='0'>"
                GetProductHtml = GetProductHtml & vbCrLf & "            <tr>"
                If (AppConst.JtHtml) Then
                    GetProductHtml = GetProductHtml & vbCrLf & "              <td style='height:22'><div align='center'><a href='Products_detail." & rsp.Fields("id").Value & ".html'><font color='#666666'>" & HttpUtility.HtmlEncode(CStr(rsp.Fields("P_name").Value & "")) & "</font></a></div></td>"
                Else
                    GetProductHtml = GetProductHtml & vbCrLf & "              <td style='height:22'><div align='center'><a href='Products_detail.aspx?id=" & rsp.Fields("id").Value & "'><font color='#666666'>" & HttpUtility.HtmlEncode(CStr(rsp.Fields("P_name").Value & "")) & "</font></a></div></td>"
                End If

                GetProductHtml = GetProductHtml & vbCrLf & "            </tr>"
                GetProductHtml = GetProductHtml & vbCrLf & "          </table>"

                ' After advancing, reaching EOF exits before a cell separator is emitted, so no
                ' empty trailing cell is opened.
                rsp.MoveNext()
                If rsp.EOF Then Exit For
                ' Every third product closes the row and opens a new one: k=3 and k=6 start rows
                ' two and three, giving three columns and six rows for a full page.
                If k Mod 3 = 0 Then
                    GetProductHtml = GetProductHtml & vbCrLf & "    </td></tr>"
                    GetProductHtml = GetProductHtml & vbCrLf & "    <tr><td style=""width:32%"" valign=""top"">"
                Else
                    GetProductHtml = GetProductHtml & vbCrLf & "    </td>"
                    GetProductHtml = GetProductHtml & vbCrLf & "    <td style=""width:32%"" valign=""top"">"
                End If
            Next

            ' Pads the first row when fewer than three products exist in total: a RecordCount of 1
            ' adds two empty cells (k=2 and k=3), while 3 or more adds none.
            For k = rsp.RecordCount + 1 To 3
                GetProductHtml = GetProductHtml & vbCrLf & "    </td><td style=""width:32%"" valign=""top"">"
            Next
        End If

        ' Closes the last open cell, row and grid table in every case, including the empty-result
        ' branch.
        GetProductHtml = GetProductHtml & vbCrLf & "</td></tr></table>"

        Return GetProductHtml
    End Function

    ''' <summary>
    ''' Relies on GetProductHtml having already run and set rsp, then closes that recordset and the
    ''' shared connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        rsp.Close()
        rsp = Nothing
        DBMS.Close()
    End Sub
End Class
