' Builds a paged product list for one top-level category, along with the search form, sort links,
' pager, hot-product and recommended-company blocks that the page template pulls in through
' members marked with PageTag. Page_Load must run first. It builds the query from BigClassId and
' the "view" parameter, opens a read-only keyset recordset, sets 12 rows per page, moves to the
' requested page and adds the recordset to Recordsets. RecordList, Pagination, RecordCount and
' GetCompUrl all read that shared rslist field, and RecordList moves its cursor forward. The
' hot-product and recommended-company blocks each open their own recordset, and Page_Loaded closes
' the DBMS connection.
Imports System.Web
Imports solteTec.AppConst

Public Class Producsts_list
    Inherits TempletPage '继承模版页框架
    ''' <summary>
    ''' Main result set, filled in Page_Load; its cursor position is shared by every member that
    ''' reads it.
    ''' </summary>
    Protected rslist As ADODB.Recordset

#Region "Page_Load 页面初始化"
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sql As Object
        ' Both joins are inner joins, so a product shows only if its poster has both a company row
        ' and a member row. Only rows with Isprice=0 in the current BigClassId qualify.
        sql = "select P_name,P_from,P_hits,P_BigClassID,P_Explain,P_pic,Asean_Productscn.id,Asean_Productscn.Isprice,Asean_Productscn.P_price,Asean_Productscn.P_userid,Asean_Productscn.P_smallPic,Asean_Company.C_name,Asean_Company.id As C_id,Asean_Company.C_url,Asean_Company.C_mb,Asean_Member.M_Habitus,Asean_Member.M_province,Asean_Member.M_city from Asean_Productscn inner join Asean_Company on Asean_Company.C_userid=Asean_Productscn.P_userid inner join Asean_Member on Asean_Productscn.p_userid=Asean_Member.M_userid where Isprice=0 and p_bigclassid=" & Me.BigClassId
        '需厂房分匹配性
        sql &= "and (p_unit=1 or p_unitb=1) and P_safe=0"

        '过滤排序方式
        sql &= " order by"
        ' Only the four fixed ORDER BY clauses below can reach the SQL. A missing or unknown
        ' "view" falls to Else, which is the same ordering as "layer"; for example, ?view=hits
        ' ends the query with "order by  P_hits desc".
        Dim order As Object = Request("view")
        Select Case order
            Case "layer"
                order = " Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
            Case "date"
                order = " Asean_Productscn.datatime desc"
            Case "hits"
                order = " P_hits desc"
            Case "price"
                order = " P_price desc"
            Case Else
                order = " Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
        End Select

        sql &= " " & order & ""

        ' A keyset cursor is used because ADO paging (PageSize, AbsolutePage, PageCount) and a
        ' real RecordCount need a scrollable cursor; a forward-only cursor reports RecordCount as
        ' -1.
        rslist = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ''获取数据源
        With rslist
            ' 12 rows per page drives both the RecordList loop limit and the page count in
            ' Pagination; with 30 matches there are 3 pages holding 12, 12 and 6 rows.
            .PageSize = 12
            If Not .EOF Then
                ' The page is only set when there are rows, so an empty result keeps its default
                ' position; Request("page") goes through AppFun.IsNull with 1 as the fallback
                ' argument.
                .AbsolutePage = AppFun.IsNull(Request("page"), 1)
            End If
        End With
        ' Adds the list to the template's Recordsets collection alongside the rslist field, so
        ' both refer to the same cursor.
        Recordsets.Add(rslist)

    End Sub
#End Region

#Region "SearchForm 搜索表单"
    <PageTag("搜索表单", Nothing)> _
    Protected Function SearchForm() As String

        Dim html As String = ""

        html += vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        html += vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        html += vbCrLf & "<tr>"
        html += vbCrLf & "<td style=""height:46; width:105""><div align=""right""><img src=""" & SiteUrl & "/" & SkinPath & "/search.jpg"" width=""105"" height=""37"" /></div></td>"
        html += vbCrLf & "<td align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""36"" /></td>"
        ' The post-time filter is only offered when InfoDQTime is False; option values are day
        ' counts, with 520 labelled as all unexpired entries.
        If InfoDQTime = False Then
            html += vbCrLf & "<td align=""center""><select name=""postTime"" value=""0"">"
            html += vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            html += vbCrLf & "<option value=""1"">显示今日最新</option>"
            html += vbCrLf & "<option value=""3"">显示最近3天</option>"
            html += vbCrLf & "<option value=""5"">显示最近5天</option>"
            html += vbCrLf & "<option value=""7"">显示最近7天</option>"
            html += vbCrLf & "<option value=""15"">显示最近15天</option>"
            html += vbCrLf & "<option value=""30"">显示最近30天</option>"
            html += vbCrLf & "<option value=""60"">显示最近60天</option>"
            html += vbCrLf & "<option value=""180"">显示最近半年</option>"
            html += vbCrLf & "</select></td>"
        End If
        html += vbCrLf & "<td align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        html += vbCrLf & "<option value="""">搜索所有行业...</option>"
        ' Category options are built with the current BigClassId passed in, so the list can relate
        ' to the category being browsed.
        html += vbCrLf & AppFun.GetBigClassOptions(Me.BigClassId) & ""
        html += vbCrLf & "</select>"
        html += vbCrLf & "</td>"
        html += vbCrLf & "<td align=""center""><div align=""left"">"
        html += vbCrLf & "<input type=""image"" class=""font14"" src=""" & SiteUrl & "/" & SkinPath & "/search02.jpg"" width=""48"" height=""21"" />"
        html += vbCrLf & "</div></td>"
        html += vbCrLf & "</tr>"
        html += vbCrLf & "</form>"
        html += vbCrLf & "</table>"

        Return html

    End Function
#End Region

#Region "RecordList 记录列表"
    <PageTag("记录列表", Nothing)> _
    Protected Function RecordList() As String

        Dim html As String = ""

        html += vbCrLf & "<table style=""width:100%"" border=""0"" cellpadding=""3"" cellspacing=""1"">"
        html += vbCrLf & "<tr style=""background-color:#E4E4E4"">"
        html += vbCrLf & "<td style=""background-color:" & SkinColor & "; height:24; width:15%""><div align=""center"" class=""STYLE4"">图 片</div></td>"
        html += vbCrLf & "<td style=""background-color:" & SkinColor & "; width:29%""><div align=""center"" class=""STYLE4"">产品/公司</div></td>"
        html += vbCrLf & "<td style=""background-color:" & SkinColor & "; width:14%""><div align=""center"" class=""STYLE4"">产 地</div></td>"
        html += vbCrLf & "<td style=""background-color:" & SkinColor & "; width:25%""><div align=""center"" class=""STYLE4"">描 述</div></td>"
        html += vbCrLf & "<td style=""background-color:" & SkinColor & "; width:12%""><div align=""center"" class=""STYLE4"">" & SiteNameFW & "状态</div></td>"
        html += vbCrLf & "</tr>"
        Dim i
        i = 0
        ' AbsolutePage already put the cursor at the start of the current page, so the loop stops
        ' after PageSize rows or at the end of the data, whichever comes first; this renders one
        ' page only.
        Do While i < rslist.PageSize And Not rslist.EOF

            ' i Mod 2 picks the row colour: even rows get #f7f7f7 and odd rows #ffffff.
            html += vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(i Mod 2) & """>"

            html += vbCrLf & "<td style=""height:120""><div align=""center"">"
            html += vbCrLf & "<table style=""background-color:#999999; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            html += vbCrLf & "<tr>"

            ' Every database value written into markup goes through HtmlText, which turns DBNull
            ' into an empty string and HTML-encodes the rest.
            html += vbCrLf & "<td style=""background-color:#FFFFFF"" align=""center""><a href=""" & AppFun.GetDetailUrl(CInt(rslist("id").Value), Nothing, Nothing, True) & """><img src=""" & SiteUrl & "/upload/info/" & HtmlText(rslist("P_smallPic").Value) & """ width=""75"" height=""75"" border=""0"" /></a></td>"
            html += vbCrLf & "</tr>"
            html += vbCrLf & "</table>"
            html += vbCrLf & "</div></td>"

            html += vbCrLf & "<td ><a href=""" & AppFun.GetDetailUrl(CInt(rslist("id").Value), Nothing, Nothing, True) & """ style=""font:14px;text-decoration: underline;font-weight: bold;"">" & HtmlText(rslist("P_name").Value) & "</a>"
            ' M_Habitus is converted with CInt for the member logo without a null check, so it
            ' relies on the inner join supplying a member row.
            html += vbCrLf & "<br><div style=""padding-top:1px;"">" & "<a href=""" & AppFun.GetCompanyUrl(rslist("M_Habitus").Value, rslist("C_id").Value, rslist("P_userid").Value) & """>" & HtmlText(rslist("C_name").Value) & "</a>&nbsp;" & GetMemberTypeLogo(CInt(rslist("M_Habitus").Value)) & "</div>"
            html += vbCrLf & "<div style=""padding-top:10px;""><br>"
            html += vbCrLf & "<font color=""#666666"">"
            ' JtHtml chooses the static .html or the .aspx search page. The keyword is the
            ' URL-encoded company name, or empty when C_name is DBNull.
            html += vbCrLf & "<a href=""../info/search." & IIf(JtHtml, "html", "aspx") & "?keyword=" & Server.UrlEncode(CStr(IIf(IsDBNull(rslist("C_name").Value), "", rslist("C_name").Value))) & """ target=""_blank"" style=""font:12px;Color:#666666"">该会员所有供应信息</a>"
            html += vbCrLf & "<a href=""" & LinkUrl(rslist("C_url").Value) & """ target=""_blank"" style=""font:12px;Color:#666666"">查看该会员企业网站</a></font>"
            html += vbCrLf & "</div>"
            html += vbCrLf & "</td>"

            html += vbCrLf & "<td><div align=""center"">" & HtmlText(rslist("M_Province").Value) & "·" & HtmlText(rslist("M_city").Value) & "</div></td>"
            html += vbCrLf & "<td style=""width:25%"">" & HtmlText(AppFun.FixedLenText(rslist("P_Explain").Value, 40, "…")) & "<a href=""member.aspx?id=" & rslist("id").Value & """ target=""_blank"" class=""Font14b""></a></td>"
            ' Adds one script reference per row, keyed by the poster's user id.
            html += vbCrLf & "<td><script type=""Text/JavaScript"" src=""../Include/online.aspx?Dallerio_userid=" & HtmlText(rslist("P_userid").Value) & """></script></td>"
            html += vbCrLf & "</tr>"

            i = i + 1
            rslist.MoveNext()
        Loop

        html += vbCrLf & "</table>"

        Return html
    End Function
#End Region

#Region "Pagination 分页"
    <PageTag("分页", Nothing)> _
    Protected Function Pagination() As String
        ' In the summary text, {0} is the page count, {1} the current page, {2} the record total
        ' and {3} the rows per page, as the format string's labels show.
        Return AppFun.ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function
#End Region

#Region "RecordCount 记录总数"
    <PageTag("记录总数", Nothing)> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' Gives a real total only because Page_Load opened rslist with a keyset cursor.
            Return rslist.RecordCount
        End Get
    End Property
#End Region

#Region "ViewLink 视图链接"
    <PageTag("视图链接", Nothing)> _
    Protected Function ViewLink() As String
        Dim html As String = ""
        html += vbCrLf & "<table style=""width:100%""  border=""0"" align=""right"" cellpadding=""0"" cellspacing=""0"">"
        html += vbCrLf & "<tr>"
        html += vbCrLf & "<td style=""height:25; width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        ' "default" is not a case in Page_Load, so this link gets the Else ordering.
        html += vbCrLf & "<td style=""width:13%""><a href=""" & AppFun.GetListUrl(BigClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        html += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        html += vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetListUrl(BigClassId, Nothing, "price", Nothing, Nothing) & """>按价格高低</a></td>"
        html += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        html += vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetListUrl(BigClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        html += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        html += vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetListUrl(BigClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        html += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        html += vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetListUrl(BigClassId, Nothing, "hits", Nothing, Nothing) & """>按活跃数</a></td>"
        html += vbCrLf & "</tr>"
        html += vbCrLf & "</table>"

        Return html

    End Function
#End Region

#Region "GetSmallClassCount"
    Protected Overrides Function GetSmallClassCount(ByVal smallClassId As Integer) As Integer
        ' Uses the same visibility filter as the main list (Isprice=0, unit flags, P_safe=0) but
        ' counts by small class only. Since smallClassId is an Integer, only a number is added to
        ' the SQL.
        Return DBMS.ExecScalar("select Count(1) from Asean_Productscn where isPrice=0 and (p_unit=1 or p_unitb=1) and P_safe=0 and P_SmallClassId=" & smallClassId)
    End Function
#End Region

#Region "热点产品 GetChannelHotProducts"
    <PageTag("热点产品", Nothing)> _
    Protected Function GetChannelHotProducts(Optional ByVal rowcount As Integer = 20)

        ' Orders by p_unitb first and then by hits. The left join keeps products that have no
        ' company row, which is why C_id and C_Name get fallbacks below.
        Dim rshots As Object = DBMS.Execute("select top " & rowcount & " Asean_Productscn.P_name,Asean_Productscn.P_userid,Asean_Productscn.Isprice,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_Productscn.id FROM Asean_Productscn left JOIN Asean_Company ON (Asean_Productscn.p_Userid = Asean_Company.C_Userid) where isprice=0 and (p_unit=1 or p_unitb=1) and P_safe=0 and Asean_Productscn.P_BigClassID=" & BigClassId & " order by Asean_Productscn.p_unitb desc,Asean_Productscn.p_hits desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        Dim html: html = "<table style='width:98%' border='0' cellspacing='0' cellpadding='0'>" & vbCrLf

        Do While Not rshots.eof
            html &= "<tr>" & vbCrLf
            html &= "<td style='width:9%'><div align='center'><img src='../images/C_YD.gif' /></div></td>" & vbCrLf
            html &= "<td style='height:24; width:91%'>"

            '产品标题

            html &= "<a href='" & AppFun.GetDetailUrl(CInt(rshots("id").Value), Nothing, Nothing, True) & "' style='font:12px;' title='" & HtmlText(rshots("P_name").Value) & "'>" & HtmlText(AppFun.FixedLenText(rshots("P_name").Value, 28, "…")) & "</a></td>" & vbCrLf
            html &= "</tr>" & vbCrLf
            '公司信息
            html &= "<tr>" & vbCrLf
            html &= "<td style='height:21'>&nbsp;</td>" & vbCrLf
            html &= "<td valign='top'>" & vbCrLf

            '公司名称
            html &= AppFun.GetCompanyHyperlink(AppFun.IsNull(rshots("C_id").Value, 0), CStr(rshots("p_userid").Value), AppFun.IsNull(rshots("C_Name").Value, ""), 28, False).Replace("<a href", "<a style='color:#999999' href")
            html &= vbCrLf
            html &= "</td>" & vbCrLf
            html &= "</tr>" & vbCrLf
            rshots.Movenext()
        Loop
        html &= "</table>" & vbCrLf

        Return html
    End Function
#End Region

#Region "推荐企业 GetChannelTuijianCompany"
    <PageTag("推荐企业", Nothing)> _
    Protected Function GetChannelTuijianCompany(Optional ByVal rowcount As Integer = 10)

        ' C_ProductsBClas must hold a comma-wrapped id list: ",3,12," matches BigClassId 12 but
        ' not 1 or 2, because the commas stop partial matches. C_Unit like '%5%' matches any value
        ' that contains the character 5.
        Dim recommended As Object = DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_ProductsBClas like '%," & BigClassId & ",%' order by C.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim html As String = ""

        Do While Not recommended.eof
            html += "<table style='width:98%'  border='0' cellspacing='0' cellpadding='0'><tr><td style='height:10'></td></tr></table>" & vbCrLf
            html += "<table style='background-color:#E4E4E4; width:98%'  border='0' cellpadding='3' cellspacing='1'>" & vbCrLf
            html += "<tr>" & vbCrLf
            html += "<td style='background-color:#FFFFFF' valign='top'><table style='width:98%'  border='0' cellspacing='0' cellpadding='0'>" & vbCrLf
            html += "<tr>" & vbCrLf
            html += "<td style='height:26; width:5%'>&nbsp;</td>" & vbCrLf
            html += "<td style='width:95%' class='Font14b'>" & vbCrLf

            '公司名称
            html += AppFun.GetCompanyHyperlink(AppFun.IsNull(recommended("M_Habitus").Value, 0), CInt(recommended("id").Value), CStr(recommended("C_userid").Value), CStr(recommended("C_Name").Value), 24, False) & vbCrLf
            html += "</td>" & vbCrLf
            html += "</tr>" & vbCrLf

            '主营产品
            html += "<tr>" & vbCrLf
            html += "<td>&nbsp;</td>" & vbCrLf
            html += "<td><font color='#666666'>" & HtmlText(recommended("C_PurveyProducts").Value) & "</font></td>" & vbCrLf
            html += "</tr>" & vbCrLf
            html += "</table></td>" & vbCrLf
            html += "</tr>" & vbCrLf
            html += "</table>" & vbCrLf
            recommended.MoveNext()
        Loop

        ' With no recommended companies the result is an empty string, not an empty table.
        Return html

    End Function
#End Region


#Region "获取查询信息公司地址"
    ''' <summary>
    ''' Reads whichever row rslist is on at the moment, so it only gives a useful result while the
    ''' cursor is on a row, not after RecordList has reached EOF.
    ''' </summary>
    Public Function GetCompUrl()
        Return AppFun.GetCompanyHyperlink(CInt(rslist("M_Habitus").Value), CInt(rslist("c_id").Value), CStr(rslist("p_userid").Value), CStr(rslist("C_name").Value))
    End Function
#End Region

    ''' <summary>
    ''' Nothing and DBNull both become "", so callers can pass raw field values without checking.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return HttpUtility.HtmlEncode(CStr(value))
    End Function

    Private Function LinkUrl(ByVal value As Object) As String
        Dim url As String = CStr(AppFun.IsNull(value, "http://")).Trim()
        If Not (url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse url.StartsWith("https://", StringComparison.OrdinalIgnoreCase)) AndAlso url.Contains(":") Then
            url = "http://"
        End If
        ' Attribute-encoded because the result is placed inside an href="..." attribute.
        Return HttpUtility.HtmlAttributeEncode(url)
    End Function

#Region "Page_Loaded 页面卸载，关闭连接"
    Protected Sub Page_Loaded()
        ' Closes the shared connection that rslist and the other queries use, so nothing should
        ' read those recordsets after this runs.
        DBMS.Close()
    End Sub
#End Region

End Class
