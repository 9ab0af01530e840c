' Builds a paged listing of priced, approved products for the current big class, along with the
' search form, sort links and sidebar blocks around it. Page_Load opens a keyset recordset in
' rslist, sorted by the "view" query value and positioned on the requested page of 12. RecordList,
' RecordCount, Pagination and GetCompUrl all read rslist afterwards, so they depend on Page_Load
' having run first. RecordList moves the shared cursor forward, which means GetCompUrl only sees
' the row being rendered. The class-count and top-company overrides repeat the same product and
' class filters, and Page_Loaded closes the connection once rendering is done.
Option Strict Off
Imports System.Web.UI
Imports ADODB

Public Class shopping_list
    Inherits TempletPage
    Protected rslist As Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These locals are untyped Objects. Option Strict Off lets them be concatenated and
        ' late-bound, and it is also why SQLpage is cast to String before Execute.
        Dim SQLpage, viewOrder
        ' Rows are limited to priced products of the page's big class, joined to their company and
        ' member so one row has everything RecordList and GetCompUrl read.
        SQLpage = "select P_name,P_from,P_hits,P_BigClassID,P_Explain,P_pic,Asean_Productscn.id,Asean_Productscn.Isprice,Asean_Productscn.P_price,Asean_Productscn.P_userid,Asean_Productscn.P_smallPic,Asean_Company.C_name,Asean_Company.id As C_id,Asean_Company.C_url,Asean_Company.C_mb,Asean_Member.M_Habitus,Asean_Member.M_province,Asean_Member.M_city from Asean_Productscn inner join Asean_Company on Asean_Company.C_userid=Asean_Productscn.P_userid inner join Asean_Member on Asean_Productscn.p_userid=Asean_Member.M_userid where Isprice=1 and p_bigclassid=" & BigClassId
        SQLpage = SQLpage & "and (p_unit=1 or p_unitb=1) and P_safe=0"
        SQLpage = SQLpage & " order by"
        viewOrder = Request("view")
        ' The ORDER BY text comes only from these fixed literals, never from the request value
        ' itself. A missing or unknown "view" falls to Case Else, which is the same ordering as
        ' "layer".
        Select Case viewOrder
            Case "layer" : viewOrder = " Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
            Case "date" : viewOrder = " Asean_Productscn.datatime desc"
            Case "hits" : viewOrder = " P_hits desc"
            Case "price" : viewOrder = " P_price desc"
            Case Else
                viewOrder = " Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
        End Select
        SQLpage = SQLpage & " " & viewOrder & ""
        rslist = DBMS.Execute(CType(SQLpage, String), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' With 12 rows per page, AbsolutePage 3 puts the cursor on record 25 (2 × 12 + 1).
        rslist.PageSize = 12
        ' The page number comes from the query string, with 1 passed as the fallback to IsNull.
        ' Positioning is skipped when the query returns no rows, so an empty class still renders
        ' the table header.
        If Not rslist.EOF Then rslist.AbsolutePage = IsNull(Request("page"), 1)
        Recordsets.Add(rslist)

    End Sub
    <PageTag("搜索表单")> _
    Protected Function SearchForm() As String
        ' The markup is built as one string and returned whole to the template. When InfoDQTime is
        ' True, the posting-time dropdown is left out entirely.
        Dim str As String = ""
        str = str & vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        str = str & vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:46; width:105""><div align=""right""><img src=""" & SiteUrl & "/" & SkinPath & "/search.jpg"" width=""105"" height=""37"" /></div></td>"
        str = str & vbCrLf & "<td align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""36"" /></td>"
        If InfoDQTime = False Then
            str = str & vbCrLf & "<td align=""center""><select name=""postTime"" value=""0"">"
            str = str & vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            str = str & vbCrLf & "<option value=""1"">显示今日最新</option>"
            str = str & vbCrLf & "<option value=""3"">显示最近3天</option>"
            str = str & vbCrLf & "<option value=""5"">显示最近5天</option>"
            str = str & vbCrLf & "<option value=""7"">显示最近7天</option>"
            str = str & vbCrLf & "<option value=""15"">显示最近15天</option>"
            str = str & vbCrLf & "<option value=""30"">显示最近30天</option>"
            str = str & vbCrLf & "<option value=""60"">显示最近60天</option>"
            str = str & vbCrLf & "<option value=""180"">显示最近半年</option>"
            str = str & vbCrLf & "</select></td>"
        End If
        str = str & vbCrLf & "<td align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        str = str & vbCrLf & "<option value="""">搜索所有行业...</option>"
        ' The class dropdown is filled by GetBigClassOptions with the current BigClassId, after an
        ' empty-valued "all" option.
        str = str & vbCrLf & GetBigClassOptions(BigClassId) & ""
        str = str & vbCrLf & "</select>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center""><div align=""left"">"
        str = str & vbCrLf & "<input type=""image"" class=""font14"" src=""" & SiteUrl & "/" & SkinPath & "/search02.jpg"" width=""48"" height=""21"" />"
        str = str & vbCrLf & "</div></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</form>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function
    <PageTag("记录列表")> _
    Protected Function RecordList() As String
        ' One table row is rendered for each record on the current page, starting from wherever
        ' Page_Load positioned rslist.
        Dim str As String = ""
        str = str & vbCrLf & "<table style=""width:100%"" border=""0"" cellpadding=""3"" cellspacing=""1"">"
        str = str & vbCrLf & "<tr style=""background-color:#E4E4E4"">"
        str = str & vbCrLf & "<td style=""background-color:" & SkinColor & "; height:24; width:15%""><div align=""center"" class=""STYLE4"">图 片</div></td>"
        str = str & vbCrLf & "<td style=""background-color:" & SkinColor & "; width:29%""><div align=""center"" class=""STYLE4"">产品/公司</div></td>"
        str = str & vbCrLf & "<td style=""background-color:" & SkinColor & "; width:14%""><div align=""center"" class=""STYLE4"">产 地</div></td>"
        str = str & vbCrLf & "<td style=""background-color:" & SkinColor & "; width:25%""><div align=""center"" class=""STYLE4"">描 述</div></td>"
        str = str & vbCrLf & "<td style=""background-color:" & SkinColor & "; width:12%""><div align=""center"" class=""STYLE4"">" & SiteNameFW & "状态</div></td>"
        str = str & vbCrLf & "</tr>"
        Dim i
        i = 0
        ' The loop stops after PageSize rows or at EOF. With 30 records on page 3, it renders
        ' records 25 to 30, which is 6 rows.
        Do While i < rslist.PageSize AndAlso Not rslist.EOF
            ' The row background alternates by index: i = 0 picks "#f7f7f7" and i = 1 picks
            ' "#ffffff", so even rows come out grey and odd rows white.
            str = str & vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(i Mod 2) & """>"
            str = str & vbCrLf & "<td style=""height:120""><div align=""center"">"
            str = str & vbCrLf & "<table style=""background-color:#999999; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""background-color:#FFFFFF"" align=""center""><a href=""" & GetDetailUrl(rslist("id").Value) & """><img src=""" & SiteUrl & "/upload/info/" & HtmlText(rslist("P_smallPic").Value) & """ width=""75"" height=""75"" border=""0"" /></a></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table>"
            str = str & vbCrLf & "</div></td>"
            str = str & vbCrLf & "<td ><a href=""" & GetDetailUrl(rslist("id").Value) & """ style=""font:14px;text-decoration: underline;font-weight: bold;"">" & HtmlText(rslist("P_name").Value) & "</a><br><div style=""padding-top:10px;"">"
            str = str & vbCrLf & "<span class=""ClassTitle14""><font face=""Verdana, Arial, Helvetica, sans-serif"">产品价格：" & HtmlText(rslist("P_price").Value) & "元</font></span></div><div style=""padding-top:10px;"">"
            str = str & vbCrLf & "<a href=""ShoppingForm.aspx?id=" & rslist("id").Value & """><img src=""images/buy.gif"" border=""0"" /></a>&nbsp;"
            str = str & vbCrLf & "<a href=""../" & UserPath & "/user_favorite_info.aspx?F_id=" & rslist("id").Value & "&F_type=3&send=add&url=" & SiteUrl & "/Shopping/detail.aspx?id=" & rslist("id").Value & """><img src=""images/fav.gif"" border=""0"" /></a></div>"
            str = str & vbCrLf & "<div style=""padding-left:1px;"">"
            ' GetCompUrl reads the current rslist row, so it must run before MoveNext below.
            str = str & vbCrLf & "<div style=""float:left;"">" & GetCompUrl() & "</div>"
            str = str & vbCrLf & "<div style=""padding-left:3px;padding-right:5px;"">" & GetMemberTypeLogo(rslist("M_Habitus").Value()) & "</div>"
            str = str & vbCrLf & "</div>"
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "<td><div align=""center"">" & HtmlText(rslist("M_Province").Value) & "·" & HtmlText(rslist("M_city").Value) & "</div></td>"
            ' The description is cut to 40 characters before it is encoded, so an HTML entity is
            ' never split. A null description becomes an empty string through IsNull.
            str = str & vbCrLf & "<td style=""width:25%"">" & HtmlText(Left(IsNull(rslist("P_Explain").Value, ""), 40)) & "<a href=""member.aspx?id=" & rslist("id").Value & """ target=""_blank"" class=""Font14b""></a></td>"
            str = str & vbCrLf & "<td><script type=""Text/JavaScript"" src=""../Include/online.aspx?Dallerio_userid=" & rslist("P_userid").Value & """></script></td>"
            str = str & vbCrLf & "</tr>"
            i = i + 1
            ' Moving the shared cursor here means a second call to RecordList in the same request
            ' would start past the rendered rows.
            rslist.MoveNext()
        Loop
        str = str & vbCrLf & "</table>"
        Return str
    End Function

    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' This is the total across all pages, not just the rows on the current page.
            Return rslist.RecordCount
        End Get
    End Property
    <PageTag("分页")> _
    Protected Function Pagination() As String
        ' The recordset's page count, total records and page size are passed to ClientPagination,
        ' along with a caption template whose placeholders {0} to {3} it fills.
        Return ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1)
    End Function

    <PageTag("视图链接")> _
    Protected Function ViewLink() As String
        ' Each link points back to the list for the same big class with a different view value.
        ' "default" matches no Case in Page_Load, so it gets the else ordering.
        Dim str As String = ""
        str = str & vbCrLf & "<table style=""width:100%""  border=""0"" align=""right"" cellpadding=""0"" cellspacing=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:25; width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        str = str & vbCrLf & "<td style=""width:13%""><a href=""" & GetListUrl(BigClassId, , "default") & """>默认排序</a></td>"
        str = str & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:16%""><a href=""" & GetListUrl(BigClassId, , "price") & """>按价格高低</a></td>"
        str = str & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:16%""><a href=""" & GetListUrl(BigClassId, , "layer") & """>按会员级别</a></td>"
        str = str & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:15%""><a href=""" & GetListUrl(BigClassId, , "date") & """>按发布时间</a></td>"
        str = str & vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:15%""><a href=""" & GetListUrl(BigClassId, , "hits") & """>按活跃数</a></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function
    Protected Overrides Function GetSmallClassCount(ByVal smallClassId As Integer) As Integer
        ' Counts a small class with the same Isprice, unit and P_safe filter the main list uses,
        ' so these counts match what the listing can show.
        Return DBMS.ExecScalar("select Count(1) from Asean_Productscn where isPrice=1 and (p_unit=1 or p_unitb=1) and P_safe=0 and P_SmallClassId=" & smallClassId)
    End Function
    <PageTag()> _
    Protected Function GetChannelHotProducts(Optional ByVal rowcount As Integer = 20)
        Dim rs, str As Object
        str = "<table style='width:98%' border='0' cellspacing='0' cellpadding='0'>"
        ' Products are ranked by p_unitb first and then by hits. The left join keeps products that
        ' have no company row, which is why the company columns are null-checked below.
        rs = DBMS.Execute("select top " & rowcount & " Asean_Productscn.P_name,Asean_Productscn.P_userid,Asean_Productscn.Isprice,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_Productscn.id FROM Asean_Productscn left JOIN Asean_Company ON (Asean_Productscn.p_Userid = Asean_Company.C_Userid) where isprice=1 and (p_unit=1 or p_unitb=1) and P_safe=0 and Asean_Productscn.P_BigClassID=" & BigClassId & " order by Asean_Productscn.p_unitb desc,Asean_Productscn.p_hits desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        While (Not rs.eof)
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style='width:9%'><div align='center'><img src='../images/C_YD.gif' /></div></td>"
            str = str & vbCrLf & "<td style='height:24; width:91%'>"
            ' The full name goes into the title attribute, while the visible text is shortened
            ' through FixedLenText with 14 and an ellipsis.
            str = str & vbCrLf & "<a href='" & GetDetailUrl(rs("id").Value) & "' style='font:12px;' title='" & HtmlText(rs("P_name").Value) & "'>" & HtmlText(AppFun.FixedLenText(rs("P_name").Value, 14, "…")) & "</a></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style='height:21'>&nbsp;</td>"
            str = str & vbCrLf & "<td valign='top'>"
            ' When there is no company, the id falls back to 0 and the name to "". The Replace
            ' inserts a grey colour into every "<a href" the helper returns.
            str = str & vbCrLf & GetCompanyHyperlink(IsNull(rs("C_id").value, 0), rs("p_userid").value, IsNull(rs("C_Name").value, ""), 28, False).Replace("<a href", "<a style='color:#999999' href")
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            rs.Movenext()
        End While
        str = str & vbCrLf & "</table>"
        Return str
    End Function
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        ' The big class is wrapped in commas so that C_ProductsBClas ",3,15," matches class 15 but
        ' not class 5. C_Unit must contain the character 5 and C_tjunit must be 1.
        Return DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_ProductsBClas like '%," & BigClassId & ",%' order by C.id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Function


    ''' <summary>
    ''' Builds the company link from the row rslist currently points at. It is only meaningful
    ''' inside the RecordList loop.
    ''' </summary>
    Public Function GetCompUrl()
        GetCompUrl = AppFun.GetCompanyHyperlink(rslist("M_Habitus").Value, rslist("c_id").Value, rslist("p_userid").Value, rslist("C_name").Value)
    End Function

    Private Function HtmlText(ByVal value As Object) As String
        ' Convert.ToString turns Nothing and DBNull into an empty string, so null columns render
        ' as blank instead of failing, and everything else is HTML-encoded.
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function
    Protected Sub Page_Loaded()
        ' Runs after rendering, since the recordset functions above still read through DBMS until
        ' then.
        DBMS.Close()
    End Sub
End Class
