''' <summary>
''' Renders one page of priced products for a big-class/small-class pair, twelve rows at a time,
''' with sort links, a search form, a pager and a side list of hot products. Page_Load builds the
''' product query, turns the view request value into an ORDER BY, opens rslist on a keyset cursor
''' and moves it to the requested page. RecordList, RecordCount, Pagination and GetCompUrl all read
''' that shared recordset afterwards, and RecordList advances it while writing rows. ViewLink
''' produces the URLs whose view values Page_Load maps back to sort orders. Page_Loaded closes the
''' DBMS connection that these recordsets were opened on.
''' </summary>
Public Class shopping_sort
    Inherits TempletPage
    ''' <summary>
    ''' Filled and positioned by Page_Load; RecordList then walks it forward from that position, so
    ''' anything reading the current row (GetCompUrl) is only meaningful inside that loop.
    ''' </summary>
    Protected rslist As ADODB.Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSql As Object
        '限制须有发布信息的会员才显示出来
        strSql = "select P_name,P_from,P_userid,P_hits,P_BigClassID,P_Explain,P_pic,P_smallpic,Aldano_Productscn.id,Aldano_Productscn.Isprice,Aldano_Productscn.P_price,Aldano_Company.C_name,Aldano_Company.id As C_id,Aldano_Company.C_url,Aldano_Company.C_mb,Aldano_Member.M_Habitus,Aldano_Member.M_province,Aldano_Member.M_city from Aldano_Productscn inner join Aldano_Company on Aldano_Company.C_userid=Aldano_Productscn.P_userid" & _
                " inner join Aldano_Member on Aldano_Productscn.p_userid=Aldano_Member.M_userid "
        ' BigClassId and SmallClassId are written into the SQL text as they stand, so they must
        ' hold plain numbers for the statement to parse.
        strSql = strSql & " where Isprice=1 and p_bigclassid=" & BigClassId & " and P_smallclassid=" & SmallClassId
        ' Only products with P_safe=0 and at least one of the two unit flags set to 1 are listed;
        ' the same three conditions recur in GetChannelHotProducts.
        strSql = strSql & " and (p_unit=1 or p_unitb=1) and P_safe=0"
        strSql = strSql & " order by "
        ' A missing view value gives an empty string here, which falls through to Case Else and so
        ' to the default ordering.
        Dim strKey = LCase(Request("view"))
        Select Case strKey
            Case "layer"
                ' "layer" and the default case produce the same ordering: member M_Habitus first,
                ' newest products within each level.
                strKey = " Aldano_Member.M_Habitus desc,Aldano_Productscn.datatime desc"
            Case "date"
                strKey = " Aldano_Productscn.datatime desc"
            Case "hits"
                strKey = " Aldano_Productscn.P_hits desc"
            Case "price"
                strKey = " Aldano_Productscn.P_price desc"
            Case Else
                strKey = " Aldano_Member.M_Habitus desc,Aldano_Productscn.datatime desc"
        End Select
        strSql = strSql & " " & strKey & ""
        ' A keyset cursor is used because RecordCount, PageCount and AbsolutePage are not
        ' available on a forward-only ADO cursor, and all three are used below and in Pagination.
        rslist = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Must be set before AbsolutePage and PageCount are read, since both are computed from the
        ' page size; RecordList also stops after this many rows.
        rslist.PageSize = 12
        ' Skipped when the result is empty, because an empty recordset has no page to move to.
        If Not rslist.EOF Then
            Dim intPage As Integer
            ' Clamps the page number: "abc" or "0" becomes 1, and with 30 records (PageCount 3) a
            ' request for page 9 becomes 3.
            If Not Integer.TryParse(Request("page"), intPage) OrElse intPage < 1 Then intPage = 1
            If intPage > rslist.PageCount Then intPage = rslist.PageCount
            rslist.AbsolutePage = intPage
        End If
        Recordsets.Add(rslist)
    End Sub

    <PageTagAttribute("搜索表单")>
    Protected Function SearchForm() As String
        Dim Html As String = ""
        Html = Html & vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        Html = Html & vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        Html = Html & vbCrLf & "<tr>"
        Html = Html & vbCrLf & "<td style=""height:46; width:105""><div align=""right""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search.jpg"" width=""105"" height=""37"" /></div></td>"
        Html = Html & vbCrLf & "<td align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""36"" /></td>"
        If AppConst.InfoDQTime = False Then
            Html = Html & vbCrLf & "<td align=""center""><select name=""postTime"" value=""0"">"
            Html = Html & vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            Html = Html & vbCrLf & "<option value=""1"">显示今日最新</option>"
            Html = Html & vbCrLf & "<option value=""3"">显示最近3天</option>"
            Html = Html & vbCrLf & "<option value=""5"">显示最近5天</option>"
            Html = Html & vbCrLf & "<option value=""7"">显示最近7天</option>"
            Html = Html & vbCrLf & "<option value=""15"">显示最近15天</option>"
            Html = Html & vbCrLf & "<option value=""30"">显示最近30天</option>"
            Html = Html & vbCrLf & "<option value=""60"">显示最近60天</option>"
            Html = Html & vbCrLf & "<option value=""180"">显示最近半年</option>"
            Html = Html & vbCrLf & "</select></td>"
        End If
        Html = Html & vbCrLf & "<td align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        ' The empty value preselected here means no industry filter is sent.
        Html = Html & vbCrLf & "<option value="""" selected=""selected"">搜索所有行业...</option>"
        Html = Html & vbCrLf & AppFun.GetBigClassOptions(-1)
        Html = Html & vbCrLf & "</select></td>"
        Html = Html & vbCrLf & "<td align=""center""><div align=""left"">"
        Html = Html & vbCrLf & "<input type=""image"" class=""font14"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search02.jpg"" width=""48"" height=""21"" />"
        Html = Html & vbCrLf & "</div></td>"
        Html = Html & vbCrLf & "</tr>"
        Html = Html & vbCrLf & "</form>"
        Html = Html & vbCrLf & "</table>"
        Return Html
    End Function

    <PageTagAttribute("视图链接")>
    Protected Function ViewLink() As String
        Dim Html As String = ""
        Html = Html & vbCrLf & "<table style=""width:100%""  border=""0"" align=""right"" cellpadding=""0"" cellspacing=""0"">"
        Html = Html & vbCrLf & "<tr>"
        Html = Html & vbCrLf & "<td style=""height:25; width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        Html = Html & vbCrLf & "<td style=""width:13%""><a href=""" & AppFun.GetSortUrl(BigClassId, SmallClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        Html = Html & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        Html = Html & vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetSortUrl(BigClassId, SmallClassId, Nothing, "price", Nothing, Nothing) & """>按价格高低</a></td>"
        Html = Html & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        Html = Html & vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetSortUrl(BigClassId, SmallClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        Html = Html & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        Html = Html & vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetSortUrl(BigClassId, SmallClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        Html = Html & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        Html = Html & vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetSortUrl(BigClassId, SmallClassId, Nothing, "hits", Nothing, Nothing) & """>按活跃数</a></td>"
        Html = Html & vbCrLf & "</tr>"
        Html = Html & vbCrLf & "</table>"
        Return Html
    End Function

    <PageTagAttribute("记录列表")>
    Protected Function RecordList() As String
        Dim Html As String = ""
        Html = Html & vbCrLf & "<table style=""width:100%"" border=""0"" cellpadding=""3"" cellspacing=""1"">"
        Html = Html & vbCrLf & "<tr style=""background-color:#E4E4E4"">"
        Html = Html & vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; height:24; width:15%""><div align=""center"" class=""Nav_title"">图 片</div></td>"
        Html = Html & vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:29%""><div align=""center"" class=""Nav_title"">产品/公司</div></td>"
        Html = Html & vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:14%""><div align=""center"" class=""Nav_title"">产 地</div></td>"
        Html = Html & vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:25%""><div align=""center"" class=""Nav_title"">描 述</div></td>"
        Html = Html & vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:12%""><div align=""center"" class=""Nav_title"">" & AppConst.SiteNameFW & "状态</div></td>"
        Html = Html & vbCrLf & "</tr>"
        Html = Html & vbCrLf & "<form name=""AddToMyBox"" action=""SaveSelectProducts.aspx"" method=""post"" >"
        ' Rows is an Object holding an Integer, so the comparisons, Mod and addition below run
        ' late-bound.
        Dim Rows As Object = 0
        Do While Rows < rslist.PageSize AndAlso (Not rslist.EOF)
            ' Alternates row colours by index: Rows 0 gives "#f7f7f7", Rows 1 gives "#ffffff",
            ' Rows 2 "#f7f7f7" again.
            Html = Html & vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(Rows Mod 2) & """>"
            Html = Html & vbCrLf & "<td style=""height:120""><div align=""center"">"
            Html = Html & vbCrLf & "<table style=""background-color:#999999; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            Html = Html & vbCrLf & "<tr>"
            Html = Html & vbCrLf & "<td style=""background-color:#FFFFFF"" align=""center"">"
            Html = Html & vbCrLf & "<a href=""" & AppFun.GetDetailUrl(rslist("id").Value, Nothing, Nothing, True) & """><img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist("P_smallPic").Value & """ width=""75"" height=""75"" border=""0"" /></a>"
            Html = Html & vbCrLf & "</td>"
            Html = Html & vbCrLf & "</tr>"
            Html = Html & vbCrLf & "</table>"
            Html = Html & vbCrLf & "</div></td>"
            Html = Html & vbCrLf & "<td >"
            ' Concatenating with "" turns a database null into an empty string before it is
            ' HTML-encoded.
            Html = Html & vbCrLf & "<a href=""" & AppFun.GetDetailUrl(rslist("id").Value, Nothing, Nothing, True) & """ style=""font:14px;text-decoration: underline;font-weight: bold;"">" & Server.HtmlEncode("" & rslist("P_name").Value) & "</a>"
            Html = Html & vbCrLf & "<br><div style=""padding-top:10px;"">"
            Html = Html & vbCrLf & "<span class=""ClassTitle14""><font face=""Verdana, Arial, Helvetica, sans-serif"">产品价格：" & rslist("P_price").Value & "元</font></span></div><div style=""padding-top:10px;"">"
            Html = Html & vbCrLf & "<a href=""ShoppingForm.aspx?id=" & rslist("id").Value & """><img src=""images/buy.gif"" border=""0"" /></a>&nbsp;"
            Html = Html & vbCrLf & "<a href=""../" & AppConst.UserPath & "/user_favorite_info.aspx?F_id=" & rslist("id").Value & "&F_type=3&send=add&url=" & AppConst.SiteUrl & "/Shopping/detail.aspx?id=" & rslist("id").Value & """><img src=""images/fav.gif"" border=""0"" /></a></div>"
            Html = Html & vbCrLf & "<div style=""padding-left:1px;"">"
            ' GetCompUrl reads the row the cursor is on now, so it has to run before MoveNext at
            ' the end of the loop.
            Html = Html & vbCrLf & "<div style=""float:left;"">" & GetCompUrl() & "</div>"
            Html = Html & vbCrLf & "<div style=""padding-left:3px;padding-right:5px;"">" & GetMemberTypeLogo(rslist("M_Habitus").Value) & "</div>"
            Html = Html & vbCrLf & "</div>"
            Html = Html & vbCrLf & "</td>"
            Html = Html & vbCrLf & "<td><div align=""center"">" & rslist("M_Province").Value & "·" & rslist("M_city").Value & "</div></td>"
            ' The description is cut to 40 characters before encoding, so the cut can never split
            ' an entity such as &amp;.
            Html = Html & vbCrLf & "<td style=""width:25%"">" & Server.HtmlEncode("" & Left(rslist("P_Explain").Value, 40)) & "<a href=""member.aspx?id=" & rslist("id").Value & """ target=""_blank"" class=""Font14b""></a></td>"
            Html = Html & vbCrLf & "<td><script type=""Text/JavaScript"" src=""../Include/online.aspx?Aseanec_userid=" & rslist("P_userid").Value & """></script></td>"
            Html = Html & vbCrLf & "</tr>"
            ' The counter and MoveNext together enforce both loop limits; dropping MoveNext would
            ' loop forever on the same row.
            Rows = Rows + 1
            rslist.MoveNext()
        Loop
        Html = Html & vbCrLf & "</form>"
        Html = Html & vbCrLf & "</table>"
        Return Html
    End Function

    <PageTagAttribute("记录总数")>
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' Total matching rows across all pages, not the number shown on this page.
            Return rslist.RecordCount
        End Get
    End Property

    <PageTagAttribute("分页")>
    Protected Function Pagination() As String
        ' The format string places page count at {0}, current page at {1}, record total at {2} and
        ' page size at {3}, matching the argument order passed here.
        Return AppFun.ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    '获取频道热门商品，用于专业化电子商务
    <PageTag>
    Protected Function GetChannelHotProducts(Optional ByVal rowcount As Integer = 20)
        Dim rs2, Html
        Dim strSql As String
        ' Takes the top rowcount products of the current small class only, ordered by p_unitb then
        ' hits; the left join keeps products whose owner has no company row, which then have null
        ' C_id and C_name.
        strSql = "select top " & rowcount & " Aldano_Productscn.P_name,Aldano_Productscn.P_userid,Aldano_Productscn.Isprice,Aldano_Company.id as c_id,Aldano_Company.C_name,Aldano_Company.C_mb,Aldano_Productscn.id FROM Aldano_Productscn left JOIN Aldano_Company ON (Aldano_Productscn.p_Userid = Aldano_Company.C_Userid) where isprice=1 and (p_unit=1 or p_unitb=1) and P_safe=0 and Aldano_Productscn.P_SmallClassID=" & SmallClassId & " order by Aldano_Productscn.p_unitb desc,Aldano_Productscn.p_hits desc"
        rs2 = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Html = "<table style='width:98%' border='0' cellspacing='0' cellpadding='0'>"
        Do While Not rs2.eof
            Html = Html & vbCrLf & "<tr>"
            Html = Html & vbCrLf & "<td style='width:9%'><div align='center'><img src='../images/C_YD.gif' /></div></td>"
            Html = Html & vbCrLf & "<td style='height:24; width:91%'>"
            ' The full encoded name goes into the title tooltip, while the visible text is
            ' shortened by FixedLenText to 14 with an ellipsis.
            Html = Html & vbCrLf & "<a href='" & AppFun.GetDetailUrl(rs2("id").Value, Nothing, Nothing, True) & "' style='font:12px;' title='" & Server.HtmlEncode("" & rs2("P_name").Value) & "'>" & AppFun.FixedLenText(rs2("P_name").Value, 14, "…") & "</a></td>"
            Html = Html & vbCrLf & "</tr>"
            Html = Html & vbCrLf & "<tr>"
            Html = Html & vbCrLf & "<td style='height:21'>&nbsp;</td>"
            Html = Html & vbCrLf & "<td valign='top'>"
            ' Null company id and name are replaced by 0 and "" before the call, and the Replace
            ' adds a grey style to every anchor the helper returns.
            Html = Html & vbCrLf & AppFun.GetCompanyHyperlink(AppFun.IsNull(rs2("C_id").Value, 0), rs2("p_userid").Value, AppFun.IsNull(rs2("C_Name").Value, ""), 28, False).Replace("<a href", "<a style='color:#999999' href")
            Html = Html & vbCrLf & "</td>"
            Html = Html & vbCrLf & "</tr>"
            rs2.Movenext
        Loop
        ' This recordset is local and closed here, unlike rslist, which stays open for the other
        ' tags.
        rs2.Close()
        Html = Html & vbCrLf & "</table>"
        Return Html
    End Function

    '输出该下属商品的会员职称和商铺名称
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Dim strSql As String
        ' Selects companies whose C_Unit contains 5, with C_tjunit=1, whose comma-wrapped
        ' C_ProductsSClas list contains the small class: ",3,12," matches 12 but not 2. Newest
        ' company ids come first, and the open recordset goes to the caller.
        strSql = "select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Aldano_Company C left join Aldano_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%' " & _
                 " and C.C_tjunit=1 and C.C_ProductsSClas like '%," & SmallClassId & ",%' order by C.id desc"
        Return DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Function
    '获取内页产品所属公司信息
    Function GetCompUrl()
        ' Reads the current row of rslist, so it is only valid while RecordList is positioned on a
        ' product.
        Return AppFun.GetCompanyHyperlink(rslist("M_Habitus").Value, rslist("c_id").Value, rslist("p_userid").Value, rslist("C_name").Value)
    End Function
    Function FunCheckProducts(ByVal LngProductID)
        Dim StrCookies
        If Request.Cookies("strID") IsNot Nothing Then StrCookies = Request.Cookies("strID").Value
        ' Wraps the id in commas and prefixes the cookie with one, so a cookie "5,12," matches id
        ' 12 but not 2; an id that is last in the list without a trailing comma is not found.
        If AppFun.IsNull(StrCookies) = True OrElse InStr("," & StrCookies, "," & LngProductID & ",") = 0 Then
            FunCheckProducts = False
        Else
            FunCheckProducts = True
        End If
    End Function
    Protected Sub Page_Loaded()
        ' Closes the shared DBMS connection; rslist and any recordset opened on it should not be
        ' read after this.
        DBMS.Close()
    End Sub
End Class
