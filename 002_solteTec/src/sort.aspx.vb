Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB
''' <summary>
''' Product listing page for one small class within one big class: Page_Load opens a paged
''' recordset, the PageTag-marked members render parts of the page from it, and Page_Loaded closes
''' the shared connection.
''' </summary>
Public Class Products_sort
    Inherits TempletPage

    ''' <summary>
    ''' Shared by every rendering member: Page_Load opens it and moves it to the requested page,
    ''' RecordList advances it row by row, and RecordCount, Pagination and GetCompUrl read it, so
    ''' Page_Load must run before any of them.
    ''' </summary>
    Protected rslist As Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only rows with Isprice=0 in the current big class are listed, and the inner joins drop
        ' any product whose P_userid has no matching company or member row.
        Dim strSQL_Select = "select P_name,P_from,P_userid,P_hits,P_BigClassID,P_Explain,P_pic,P_smallpic,Asean_Productscn.id,Asean_Productscn.Isprice,Asean_Productscn.P_price,Asean_Company.C_name,Asean_Company.id As C_id,Asean_Company.C_url,Asean_Company.C_mb,Asean_Member.M_Habitus,Asean_Member.M_province,Asean_Member.M_city from Asean_Productscn inner join Asean_Company on Asean_Company.C_userid=Asean_Productscn.P_userid inner join Asean_Member on Asean_Productscn.p_userid=Asean_Member.M_userid  where Isprice=0 and p_bigclassid=" & Me.BigClassId
        strSQL_Select += " and P_smallclassid=" & Me.SmallClassId
        strSQL_Select += " and (p_unit=1 or p_unitb=1) and P_safe=0"
        ' The clause is left open here and finished with one of the orderings chosen below.
        strSQL_Select += " order by"

        Dim orderby = Request("view")

        ' Any missing or unknown view value, including the "default" that ViewLink sends, falls to
        ' Case Else, which gives the same ordering as "layer": member M_Habitus first, newest
        ' first within it.
        Select Case orderby
            Case "layer"
                orderby = " Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
            Case "date"
                orderby = " Asean_Productscn.datatime desc"
            Case "hits"
                orderby = " Asean_Productscn.P_hits desc"
            Case "price"
                orderby = " Asean_Productscn.P_price desc"
            Case Else
                orderby = " Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
        End Select

        strSQL_Select += " " & orderby & ""

        ' A keyset cursor is used so that PageCount, RecordCount and AbsolutePage give usable
        ' values on this recordset.
        rslist = DBMS.Execute(strSQL_Select, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Twelve rows per page; RecordList renders at most this many.
        rslist.PageSize = 12
        ' On an empty result no page is set; RecordList then sees EOF at once and writes only the
        ' header row.
        If Not rslist.EOF Then
            Dim intPage As Integer
            ' The page number is clamped into range: "abc" or 0 become 1, and page=9 with 30 rows
            ' (PageCount 3) becomes 3.
            If Not Integer.TryParse(Request("page"), intPage) OrElse intPage < 1 Then intPage = 1
            If intPage > rslist.PageCount Then intPage = rslist.PageCount
            rslist.AbsolutePage = intPage
        End If

        ' Registers the recordset with the base page's Recordsets collection.
        Me.Recordsets.Add(rslist)

    End Sub

    ''' <summary>
    ''' Builds a GET form to search.aspx whose submission is gated by a client-side check()
    ''' function.
    ''' </summary>
    <PageTag("搜索表单")> _
    Protected Function SearchForm() As String
        Dim strHTML As String = ""
        strHTML += vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strHTML += vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        strHTML += vbCrLf & "<tr>"
        strHTML += vbCrLf & "<td style=""height:46; width:105""><div align=""right""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search.jpg"" width=""105"" height=""37"" /></div></td>"
        strHTML += vbCrLf & "<td align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""36"" /></td>"
        ' The posting-time filter appears only when AppConst.InfoDQTime is false; otherwise the
        ' form has no postTime field.
        If Not AppConst.InfoDQTime Then
            strHTML += vbCrLf & "<td align=""center""><select name=""postTime"" value=""0"">"
            strHTML += vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            strHTML += vbCrLf & "<option value=""1"">显示今日最新</option>"
            strHTML += vbCrLf & "<option value=""3"">显示最近3天</option>"
            strHTML += vbCrLf & "<option value=""5"">显示最近5天</option>"
            strHTML += vbCrLf & "<option value=""7"">显示最近7天</option>"
            strHTML += vbCrLf & "<option value=""15"">显示最近15天</option>"
            strHTML += vbCrLf & "<option value=""30"">显示最近30天</option>"
            strHTML += vbCrLf & "<option value=""60"">显示最近60天</option>"
            strHTML += vbCrLf & "<option value=""180"">显示最近半年</option>"
            strHTML += vbCrLf & "</select></td>"
        End If

        strHTML += vbCrLf & "<td align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        strHTML += vbCrLf & "<option value="""" selected=""selected"">搜索所有行业...</option>"
        ' Category options come from AppFun.GetBigClassOptions(-1), after an empty-valued first
        ' option that is selected by default.
        strHTML += vbCrLf & "" & AppFun.GetBigClassOptions(-1) & ""
        strHTML += vbCrLf & "</select></td>"
        strHTML += vbCrLf & "<td align=""center""><div align=""left"">"
        strHTML += vbCrLf & "<input type=""image"" class=""font14"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search02.jpg"" width=""48"" height=""21"" />"
        strHTML += vbCrLf & "</div></td>"
        strHTML += vbCrLf & "</tr>"
        strHTML += vbCrLf & "</form>"
        strHTML += vbCrLf & "</table>"

        Return strHTML
    End Function

    ''' <summary>
    ''' Renders up to PageSize rows starting at the current position of rslist and moves the cursor
    ''' past them, so a second call in the same request would continue from where the first one
    ''' stopped.
    ''' </summary>
    <PageTag()> _
    Protected Function RecordList() As String
        Dim strHTML As String = ""
        Dim i

        strHTML += vbCrLf & "<table style=""width:100%"" border=""0"" cellpadding=""3"" cellspacing=""1"">"
        strHTML += vbCrLf & "<tr style=""background-color:#E4E4E4"">"
        strHTML += vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; height:24; width:15%""><div align=""center"" class=""Nav_title"">图 片</div></td>"
        strHTML += vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:29%""><div align=""center"" class=""Nav_title"">产品/公司</div></td>"
        strHTML += vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:14%""><div align=""center"" class=""Nav_title"">产 地</div></td>"
        strHTML += vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:25%""><div align=""center"" class=""Nav_title"">描 述</div></td>"
        strHTML += vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; width:12%""><div align=""center"" class=""Nav_title"">" & AppConst.SiteNameFW & "状态</div></td>"
        strHTML += vbCrLf & "</tr>"

        strHTML += vbCrLf & "<form name=""AddToMyBox"" action=""SaveSelectProducts.aspx"" method=""post"" >"
        ' The EOF test stops the loop early on a last page that holds fewer than twelve rows.
        For i = 0 To Me.rslist.PageSize - 1 : If rslist.EOF Then Exit For
            ' Alternates the row colour by index: i=0 picks "#f7f7f7", i=1 picks "#ffffff", i=2
            ' picks "#f7f7f7" again.
            strHTML += vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(i Mod 2) & """>"
            strHTML += vbCrLf & "<td style=""height:120""><div align=""center"">"
            strHTML += vbCrLf & "<table style=""background-color:#999999; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            strHTML += vbCrLf & "<tr>"
            ' The thumbnail path is built from P_smallPic under the site's /upload/info/ folder
            ' and wrapped in the product detail link.
            strHTML += vbCrLf & "<td style=""background-color:#FFFFFF"" align=""center""><a href=""" & AppFun.GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """><img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("P_smallPic").Value & """ width=""75"" height=""75"" border=""0"" /></a></td>"
            strHTML += vbCrLf & "</tr>"
            strHTML += vbCrLf & "</table>"
            strHTML += vbCrLf & "</div></td>"
            strHTML += vbCrLf & "<td ><a href=""" & AppFun.GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """ style=""font:14px;text-decoration: underline;font-weight: bold;"">" & Server.HtmlEncode("" & rslist.Fields("P_name").Value) & "</a>"
            ' The company link is built from the member type, company id and user id of the
            ' current row, followed by the logo returned by GetMemberTypeLogo for the same member
            ' type.
            strHTML += vbCrLf & "<br><div style=""padding-top:1px;""><a href=""" & AppFun.GetCompanyUrl(rslist.Fields("M_Habitus").Value, rslist.Fields("C_id").Value, rslist.Fields("P_userid").Value) & """>" & Server.HtmlEncode("" & rslist.Fields("C_name").Value) & "</a>&nbsp;" & GetMemberTypeLogo(rslist.Fields("M_Habitus").Value) & "</div>"
            strHTML += vbCrLf & "<div style=""padding-top:10px;""><br>"
            strHTML += vbCrLf & "<font color=""#666666"">"
            ' Searches by the company name, URL-encoded; the page extension is html or aspx
            ' depending on AppConst.JtHtml.
            strHTML += vbCrLf & "<a href=""../info/search." & IIf(AppConst.JtHtml, "html", "aspx") & "?keyword=" & Server.UrlEncode("" & rslist.Fields("C_name").Value) & """ target=""_blank"" style=""font:12px;Color:#666666"">该会员所有供应信息</a>"
            strHTML += vbCrLf & "<a href=""" & Server.HtmlEncode("" & AppFun.IsNull(rslist.Fields("C_url").Value, "http://")) & """ target=""_blank"" style=""font:12px;Color:#666666"">查看该会员企业网站</a></font>"
            strHTML += vbCrLf & "</div>"
            strHTML += vbCrLf & "</td>"
            ' Province and city are joined with a middle dot.
            strHTML += vbCrLf & "<td><div align=""center"">" & rslist.Fields("M_Province").Value & "·" & rslist.Fields("M_city").Value & "</div></td>"
            ' Left takes the first 40 characters of P_Explain, and the "" & prefix turns a null
            ' field into an empty string before encoding.
            strHTML += vbCrLf & "<td style=""width:25%"">" & Server.HtmlEncode("" & Left(rslist.Fields("P_Explain").Value, 40)) & "<a href=""member.aspx?id=" & rslist.Fields("id").Value & """ target=""_blank"" class=""Font14b""></a></td>"
            ' The status cell loads a script from online.aspx for the product owner's user id.
            strHTML += vbCrLf & "<td><script type=""Text/JavaScript"" src=""../Include/online.aspx?Dallerio_userid=" & rslist.Fields("P_userid").Value & """></script></td>"
            strHTML += vbCrLf & "</tr>"
            ' MoveNext must come before Next, or the loop would render the same row every time.
            rslist.MoveNext() : Next
        strHTML += vbCrLf & "</form>"
        strHTML += vbCrLf & "</table>"
        Return strHTML
    End Function

    ''' <summary>
    ''' Each link passes a view keyword that Page_Load's Select Case maps to an ORDER BY clause.
    ''' </summary>
    <PageTag()> _
    Protected Function ViewLink() As String
        Dim strHTML As String = ""
        strHTML += vbCrLf & "<table style=""width:100%""  border=""0"" align=""right"" cellpadding=""0"" cellspacing=""0"">"
        strHTML += vbCrLf & "<tr>"
        strHTML += vbCrLf & "<td style=""height:25; width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        strHTML += vbCrLf & "<td style=""width:13%""><a href=""" & AppFun.GetSortUrl(Me.BigClassId, Me.SmallClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        strHTML += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strHTML += vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetSortUrl(Me.BigClassId, Me.SmallClassId, Nothing, "price", Nothing, Nothing) & """>按价格高低</a></td>"
        strHTML += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strHTML += vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetSortUrl(Me.BigClassId, Me.SmallClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        strHTML += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strHTML += vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetSortUrl(Me.BigClassId, Me.SmallClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        strHTML += vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strHTML += vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetSortUrl(Me.BigClassId, Me.SmallClassId, Nothing, "hits", Nothing, Nothing) & """>按活跃数</a></td>"
        strHTML += vbCrLf & "</tr>"
        strHTML += vbCrLf & "</table>"
        Return strHTML
    End Function

    ''' <summary>
    ''' Lists the top rowcount products (20 by default) in the current small class, ordered by
    ''' p_unitb and then hits. The left join keeps products with no company row, which is why C_id
    ''' and C_Name are defaulted to 0 and "" below.
    ''' </summary>
    <PageTag()> _
    Protected Function GetChannelHotProducts(Optional ByVal rowcount As Integer = 20)
        Dim rs = DBMS.Execute("select top " & rowcount & " Asean_Productscn.P_name,Asean_Productscn.P_userid,Asean_Productscn.Isprice,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_Productscn.id FROM Asean_Productscn left JOIN Asean_Company ON (Asean_Productscn.p_Userid = Asean_Company.C_Userid) where isprice=0 and (p_unit=1 or p_unitb=1) and P_safe=0 and Asean_Productscn.P_SmallClassID=" & Me.SmallClassId & " order by Asean_Productscn.p_unitb desc,Asean_Productscn.p_hits desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim z = "<table style='width:98%' border='0' cellspacing='0' cellpadding='0'>"
        Do Until rs.eof
            z += "<tr>" & vbCrLf
            z += "<td style='width:9%'><div align='center'><img src='../images/C_YD.gif' /></div></td>" & vbCrLf
            z += "<td style='height:24; width:91%'>" & _
                        "<a href='" & AppFun.GetDetailUrl(rs("id").Value, Nothing, Nothing, True) & "' style='font:12px;' title='" & Server.HtmlEncode("" & rs("P_name").Value) & "'>" & AppFun.FixedLenText(rs("P_name").Value, 28, "…") & "</a></td>" & vbCrLf
            z += "</tr>" & vbCrLf
            z += "<tr>" & vbCrLf
            z += "<td style='height:21'>&nbsp;</td>" & vbCrLf
            z += "<td valign='top'>" & vbCrLf
            ' The Replace inserts a grey colour style into the anchor tag that GetCompanyHyperlink
            ' returns.
            z += "" & AppFun.GetCompanyHyperlink(AppFun.IsNull(rs("C_id").Value, 0), rs("p_userid").Value, AppFun.IsNull(rs("C_Name").Value, ""), 28, False).Replace("<a href", "<a style='color:#999999' href") & vbCrLf
            z += "</td>" & vbCrLf
            z += "</tr>" & vbCrLf
            rs.Movenext()
        Loop
        ' This recordset belongs to this method alone and is closed here, unlike rslist, which
        ' stays open for the other members.
        rs.Close()
        z += "</table>" & vbCrLf
        Return z
    End Function

    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' Total rows over all pages, not just the twelve shown.
            Return rslist.RecordCount
        End Get
    End Property

    <PageTag("分页")> _
    Protected Function Pagination() As String
        ' Passes the page count, total record count and page size to AppFun.ClientPagination,
        ' along with a format string that uses placeholders {0} to {3}.
        Return AppFun.ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    ''' <summary>
    ''' Supplies recommended companies: C_Unit must contain "5", C_tjunit must be 1, and
    ''' C_ProductsSClas is treated as a comma-wrapped id list, so for SmallClassId 12 the value
    ''' ",3,12,7," matches but ",112," does not.
    ''' </summary>
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Dim rs = DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_ProductsSClas like '%," & Me.SmallClassId & ",%' order by C.id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Return rs
    End Function

    ''' <summary>
    ''' Reads the current row of rslist, so it gives a row's link only while RecordList is
    ''' positioned on that row.
    ''' </summary>
    Public Function GetCompUrl()
        Dim memType = rslist.Fields("M_Habitus").Value
        Return AppFun.GetCompanyHyperlink(rslist.Fields("M_Habitus").Value, rslist.Fields("c_id").Value, rslist.Fields("p_userid").Value, rslist.Fields("C_name").Value)
    End Function

    ''' <summary>
    ''' Tests whether a product id is in the comma-separated "strID" cookie. A comma is prepended so
    ''' the first entry can match, but each entry still needs a trailing comma. For id 9, "5,9,"
    ''' gives ",5,9," and returns True, while "5,9" returns False. With no cookie, InStr returns 0,
    ''' so the result is False.
    ''' </summary>
    Public Function FunCheckProducts(ByVal LngProductID)
        Dim strSourceId
        Dim BlnCheckFlag As Boolean = True
        If Request.Cookies("strID") IsNot Nothing Then strSourceId = Request.Cookies("strID").Value
        If AppFun.IsNull(strSourceId) Then BlnCheckFlag = False
        If InStr("," & strSourceId, "," & LngProductID & ",") = 0 Then BlnCheckFlag = False
        Return BlnCheckFlag
    End Function

    ''' <summary>
    ''' Closes the shared DBMS connection, so the queries in Page_Load, GetChannelHotProducts and
    ''' GetTopCompanyRecordset must all run before this point.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
