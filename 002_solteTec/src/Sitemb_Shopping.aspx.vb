''' <summary>
''' Builds the HTML for a member's shop page: a bar of category links for the member named by the
''' userid query value, then a paged three-column grid of that member's priced products, optionally
''' narrowed to one category. GetProductHtml does all the querying and rendering. It leaves the
''' product recordset in the rsp field, and Page_Loaded closes that recordset together with the DBMS
''' connection, so Page_Loaded relies on GetProductHtml having run first. Links use static .html
''' names or .aspx query strings depending on AppConst.JtHtml.
''' </summary>
Public Class Sitemb_Shopping
    Inherits SafePage
    ''' <summary>
    ''' Product recordset shared between GetProductHtml, which opens and pages it, and Page_Loaded,
    ''' which closes it.
    ''' </summary>
    Protected rsp As ADODB.Recordset
  protected function GetProductHtml()
    dim i, rs, ShopSql, ShopHtml, P_MyClassID, k
    i = request.querystring("userid")
    ' Single quotes in the user id are doubled so the value stays inside the SQL string literal;
    ' categories come back with the highest MC_OrderBy first.
    ShopSql = "select * from Aldano_MemberClass where MC_Userid='" & Replace(CStr(i), "'", "''") & "' order by MC_OrderBy desc"
    ' The arguments 1, 1 are the ADO values for a keyset cursor with read-only locking.
    rs = DBMS.Execute(ShopSql, 1, 1)
        ShopHtml = vbTab & "<table style='width:555' border='0' align='center' cellpadding='0' cellspacing='0'>"
        ShopHtml = ShopHtml & vbCrLf & "      <tr>"
        ShopHtml = ShopHtml & vbCrLf & "        <td style='height:10'></td>"
        ShopHtml = ShopHtml & vbCrLf & "      </tr>"
        ShopHtml = ShopHtml & vbCrLf & "    </table>"
  
  
    ShopHtml = ShopHtml & vbCrLf & vbTab & "<table style='width:96%' border='0' align='center' cellpadding='2' cellspacing='1' class='lrtt'>"
    ShopHtml = ShopHtml & vbCrLf & "      <tr>"
    ShopHtml = ShopHtml & vbCrLf & "        <td class='T_bg' style='padding-left:5px'>产品分类："
    ' With no categories the bar shows a placeholder message instead of links; the cell and table
    ' are closed after the branch in both cases.
    if rs.EOF then 
    ShopHtml = ShopHtml & vbCrLf & "没有添加分类..."
    else 
    while not rs.eof
    if AppConst.JtHtml then	'静态
    ' The static link puts the user id and category id into the file name; appending an empty
    ' string turns a null category name into text before it is HTML-encoded.
    ShopHtml = ShopHtml & "·<a href='Shopping." & i & "." & rs("id").Value & ".html'>" & Server.HtmlEncode(rs("MC_Name").Value & "") & "</a>"
    else	'动态
    ShopHtml = ShopHtml & "·<a href='Shopping.aspx?userid=" & i & "&P_MyClassID=" & rs("id").Value & "'>" & Server.HtmlEncode(rs("MC_Name").Value & "") & "</a>"
    end if
    rs.movenext
    end while
    end if
    ShopHtml = ShopHtml & vbCrLf & "      </td></tr>"
    ShopHtml = ShopHtml & vbCrLf & "    </table>"
    rs.close : rs = nothing

    ShopSql = "select P_name,id,P_smallPic,Isprice,P_pattern from Aldano_Productscn where P_Userid='" & Replace(CStr(i), "'", "''") & "' and P_safe=0 and Isprice=1"
    ' Request looks in the query string and form, among other collections; when P_MyClassID is
    ' empty the list covers every category of the member.
    P_MyClassID = Request("P_MyClassID")
    if not AppFun.IsNull(P_MyClassID) then ShopSql = ShopSql & " and P_MyClassID='" & Replace(CStr(P_MyClassID), "'", "''") & "'"
    ShopSql = ShopSql & " order by id desc"
    ' Kept in the field rather than a local so Page_Loaded can close it after rendering.
    rsp = DBMS.Execute(ShopSql, 1, 1)
    
    ShopHtml = ShopHtml & vbCrLf & vbTab & vbTab & vbTab & "<table style=""width:96%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
    ShopHtml = ShopHtml & vbCrLf & "      <tr>"
    ShopHtml = ShopHtml & vbCrLf & "        <td style=""height:10"" colspan=""3""></td>"
    ShopHtml = ShopHtml & vbCrLf & "      </tr>"
    ShopHtml = ShopHtml & vbCrLf & "      <tr>"
    ShopHtml = ShopHtml & vbCrLf & "        <td style=""width:32%"" valign=""center"" align=""center"">"
    If rsp.eof Then 
      ShopHtml = ShopHtml & vbCrLf & "<li>暂无相关信息!</li>"
      Else
        ' Eighteen products per page, three per row, gives up to six rows.
        rsp.PageSize = 18
    ' A missing page defaults to 1 and a page past the end is clamped to the last, e.g. 40
    ' products give PageCount 3, so page 5 shows products 37 to 40.
    Dim pageNo = AppFun.IsNull(Request("page"), 1)
    If Val(pageNo) > rsp.PageCount Then pageNo = rsp.PageCount
    rsp.AbsolutePage = pageNo
    For k = 1 To rsp.PageSize
      If rsp.eof Then exit For
      ShopHtml = ShopHtml & vbCrLf & vbTab & vbTab & "<table style='background-color:#D9D9D9; height:100; width:100' border='0' align='center' cellpadding='2' cellspacing='1'>"
      ShopHtml = ShopHtml & vbCrLf & "          <tr>"
      ShopHtml = ShopHtml & vbCrLf & "            <td style='background-color:#FFFFFF'><div align='center'>"
      If AppFun.IsNull(rsp.Fields("P_smallpic").Value) Then
        ShopHtml = ShopHtml & vbCrLf & "                <font color='#666666'>无图</font>"
      Else	
        If AppConst.JtHtml = true Then	'静态
          ShopHtml = ShopHtml & vbCrLf & "                <a href='Shopping_detail." & rsp.Fields("id").Value & ".html'><img src='" & AppConst.SiteUrl & "/upload/info/" & rsp.Fields("P_smallPic").Value & "' width='80' height='80' border='0' /></a>"
        Else	'动态 
          ShopHtml = ShopHtml & vbCrLf & "                <a href='Shopping_detail.aspx?id=" & rsp.Fields("id").Value & "'><img src='" & AppConst.SiteUrl & "/upload/info/" & rsp.Fields("P_smallPic").Value & "' width='80' height='80' border='0' /></a>"
        End If
      End If
        ShopHtml = ShopHtml & vbCrLf & "            </div></td>"
        ShopHtml = ShopHtml & vbCrLf & "          </tr>"
        ShopHtml = ShopHtml & vbCrLf & "        </table>"
        ShopHtml = ShopHtml & vbCrLf & vbTab & vbTab & "<table style='width:166' border='0' align='center' cellpadding='0' cellspacing='0'>"
        ShopHtml = ShopHtml & vbCrLf & "            <tr>"
      If AppConst.JtHtml = true Then	'静态
          ShopHtml = ShopHtml & vbCrLf & "              <td style='height:22'><div align='center'><a href='Shopping_detail." & rsp.Fields("id").Value & ".html'><font color='#666666'>" & Server.HtmlEncode(rsp.Fields("P_name").Value & "") & "</font></a></div></td>"
      else	'动态
          ShopHtml = ShopHtml & vbCrLf & "              <td style='height:22'><div align='center'><a href='Shopping_detail.aspx?id=" & rsp.Fields("id").Value & "'><font color='#666666'>" & Server.HtmlEncode(rsp.Fields("P_name").Value & "") & "</font></a></div></td>"
      end if
        ShopHtml = ShopHtml & vbCrLf & "            </tr>"
        ShopHtml = ShopHtml & vbCrLf & "            <tr>"
        ShopHtml = ShopHtml & vbCrLf & "              <td style='height:22'><div align='center'><a href='" & AppConst.SiteUrl & "/Shopping/ShoppingForm.aspx?id=" & rsp.Fields("id").Value & "' target='_blank'><img src='" & AppConst.SiteUrl & "/shopping/images/buy.gif' width='76' height='21' border='0' /></a></div></td>"
        ShopHtml = ShopHtml & vbCrLf & "            </tr>"
        ShopHtml = ShopHtml & vbCrLf & "          </table>"
        ' The cursor moves before the layout choice so the end-of-data check can stop without
        ' opening an empty trailing cell.
        rsp.movenext
      If rsp.eof Then exit For
      ' After every third product (k = 3, 6, 9…) the row is closed and a new one opened; otherwise
      ' the next column cell starts.
      If (k mod 3) = 0 Then
        ShopHtml = ShopHtml & vbCrLf & "    </td></tr>"
        ShopHtml = ShopHtml & vbCrLf & "    <tr><td style=""width:32%"" valign=""top"">"
      Else
        ShopHtml = ShopHtml & vbCrLf & "    </td>"
        ShopHtml = ShopHtml & vbCrLf & "    <td style=""width:32%"" valign=""top"">"
      End If
    Next
    ' RecordCount is the total over all pages, so padding happens only when the whole result has
    ' fewer than three products; with one product k runs 2 to 3 and adds two empty cells.
    For k = rsp.RecordCount + 1 To 3
      ShopHtml = ShopHtml & vbCrLf & "    </td><td style=""width:32%"" valign=""top"">"
    Next
  End If
    ' Closes the last open cell, row and grid table in both the empty and the filled case.
    ShopHtml = ShopHtml & vbCrLf & "</td></tr></table>"
    Return  ShopHtml
    End function
  
    Protected Sub Page_Loaded()
        rsp.Close() : rsp = Nothing
        DBMS.Close()
        End Sub
End Class
