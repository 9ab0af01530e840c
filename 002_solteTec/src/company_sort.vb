Imports System.Web.UI
Imports ADODB
Imports DBMS
''' <summary>
''' Lists the companies of one small class, one page at a time. Page_Load builds and opens the
''' shared recordset rslist. The tagged members RecordList, RecordCount and Pagination read that
''' recordset afterwards, so Page_Load must run before any of them.
''' </summary>
Public Class company_sort
    Inherits TempletPage
    ''' <summary>
    ''' Opened and positioned on the requested page in Page_Load. RecordList moves its cursor
    ''' forward, so any read after RecordList sees the position left at the end of the page.
    ''' </summary>
    Protected rslist As Recordset

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' C_ProductsSClas holds comma-wrapped ids, and the pattern keeps the commas so that id 5
        ' matches ",12,5,7," but not ",15,". Rows whose C_unit contains the digit 3 are left out.
        ' SqlText doubles quotes so the id stays inside the quoted literal.
        Dim Str = "select *,Asean_Member.M_Province,C_ProductsBClas,Asean_Member.M_City,Asean_Member.M_Habitus,Asean_Company.id,Asean_Company.C_mb,Asean_Company.C_mode,Asean_Company.C_url from Asean_Company inner join Asean_Member on (Asean_Member.M_userid=Asean_Company.C_userid) where Asean_Company.C_ProductsSClas like '%," & SqlText(Me.SmallClassId) & ",%' and C_unit not like '%3%'"

        ' The "view" query value picks the ORDER BY. A missing or unknown value falls to Case
        ' Else, which gives the same ordering as "detault". ViewLink sends "default", so it also
        ' lands in Case Else with that ordering.
        Dim myorderby = Request("view")
        Select Case myorderby
            Case "detault"
                myorderby = " order by Asean_Member.M_Habitus desc,Asean_Company.C_Time desc"
            Case "layer"
                myorderby = " order by Asean_Member.M_Habitus desc"
            Case "date"
                myorderby = " order by Asean_Company.C_Time desc"
            Case "hits"
                myorderby = " order by Asean_Company.C_hits desc"
            Case Else
                myorderby = " order by Asean_Member.M_Habitus desc,Asean_Company.C_Time desc"
        End Select
        Str &= myorderby

        ' A keyset cursor is opened because RecordCount, PageCount and AbsolutePage are used
        ' later. A forward-only cursor would not support that paging.
        rslist = DBMS.Execute(Str, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' PageSize splits the rows into pages. For example, 45 rows with a size of 20 give a
        ' PageCount of 3.
        rslist.PageSize = AppConst.SiteListnum

        ' AbsolutePage is set only when there are rows. On an empty result there is no page to
        ' move to, and RecordList then renders only its header row.
        If Not rslist.EOF Then
            rslist.AbsolutePage = Me.PageNum
        End If
        Recordsets.Add(rslist)

    End Sub
    <PageTagAttribute("搜索表单")> _
    Protected Function SearchForm() As String
        Dim strStr As String = ""

        strStr &= vbCrLf & "<table  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strStr &= vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        strStr &= vbCrLf & "<tr>"
        strStr &= vbCrLf & "<td style=""height:46; width:120"" align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search.jpg"" width=""105"" height=""37"" /></td>"
        strStr &= vbCrLf & "<td style=""width:252"" align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""38"" /></td>"
        strStr &= vbCrLf & "<td style=""width:151"" align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        strStr &= vbCrLf & "<option value="""">搜索所有行业...</option>"
        strStr &= vbCrLf & AppFun.GetBigClassOptions(Me.BigClassId) & ""
        strStr &= vbCrLf & "</select></td>"
        strStr &= vbCrLf & "<td style=""width:84"" align=""center""><select name=""C_Mode"" id=""C_Mode"">"
        strStr &= vbCrLf & "<option value="""" selected=""selected"">请选择</option>"
        strStr &= vbCrLf & "<option value=""生产型"">生产型</option>"
        strStr &= vbCrLf & "<option value=""贸易型"">贸易型</option>"
        strStr &= vbCrLf & "<option value=""服务型"">服务型</option>"
        strStr &= vbCrLf & "</select></td>"
        strStr &= vbCrLf & "<td style=""width:64"" align=""center""><input type=""image"" class=""font14"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search02.jpg"" width=""48"" height=""21"" /></td>"
        strStr &= vbCrLf & "</tr>"
        strStr &= vbCrLf & "</form>"
        strStr &= vbCrLf & "</table>"
        Return strStr
    End Function
    <PageTagAttribute("视图链接")> _
    Protected Function ViewLink() As String
        Dim strStr As String = ""

        strStr &= vbCrLf & "<table style=""width:99%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strStr &= vbCrLf & "<tr>"
        strStr &= vbCrLf & "<td>&nbsp;</td>"
        strStr &= vbCrLf & "<td style=""height:25; width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        strStr &= vbCrLf & "<td style=""width:13%""><a href=""" & AppFun.GetSortUrl(BigClassId, Me.SmallClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        strStr &= vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strStr &= vbCrLf & "<td style=""width:16%""><a href=""" & AppFun.GetSortUrl(BigClassId, Me.SmallClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        strStr &= vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strStr &= vbCrLf & "<td style=""width:15%""><a href=""" & AppFun.GetSortUrl(BigClassId, Me.SmallClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        strStr &= vbCrLf & "<td style=""width:4%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strStr &= vbCrLf & "<td style=""width:15%""><div align=""left""><a href=""" & AppFun.GetSortUrl(BigClassId, Me.SmallClassId, Nothing, "hits", Nothing, Nothing) & """>按活跃数</a></div></td>"
        strStr &= vbCrLf & "</tr>"
        strStr &= vbCrLf & "</table>"

        Return strStr
    End Function
    <PageTagAttribute("记录列表")> _
    Protected Function RecordList() As String
        Dim strStr As String = ""

        strStr &= vbCrLf & "<table style=""width:100%"" border=""0"" align=""center"" cellpadding=""3"" cellspacing=""1"">"
        strStr &= vbCrLf & "<tr style=""background-color:" & AppConst.SkinColor & """>"
        strStr &= vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; height:24; width:80""><div align=""center"" class=""style3"">企业标志</div></td>"
        strStr &= vbCrLf & "<td style=""width:290""><div align=""center"" class=""style3"">公司/主营产品、服务</div></td>"
        strStr &= vbCrLf & "<td style=""width:85""><div align=""center"" class=""style3"">成立日期</div></td>"
        strStr &= vbCrLf & "<td style=""width:75""><div align=""center"" class=""style3"">员工人数</div></td>"
        strStr &= vbCrLf & "<td style=""width:90""><div align=""center"" class=""style3"">注册资本(元)</div></td>"
        strStr &= vbCrLf & "<td style=""width:90""><div align=""center"" class=""style3"">年营业额(元)</div></td>"
        strStr &= vbCrLf & "<td style=""width:66""><div align=""center"" class=""style3"">" & AppConst.SiteNameFW & "状态</div></td>"
        strStr &= vbCrLf & "</tr>"

        Dim i = 0
        ' The loop stops at EOF or after PageSize rows, so the last page can be shorter. For
        ' example, 45 rows at 20 per page leave 5 rows on page 3.
        Do While Not rslist.EOF AndAlso i < rslist.PageSize

            ' i Mod 2 picks an entry from the two-colour list: rows 0, 2, 4 get #f7f7f7 and rows
            ' 1, 3, 5 get #ffffff.
            strStr &= vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(","c)(i Mod 2) & """>"
            '企业标志开始
            strStr &= vbCrLf & "<td style=""height:80""><div align=""center"">"
            strStr &= vbCrLf & "<table style=""background-color:#666666; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            strStr &= vbCrLf & "<tr>"
            strStr &= vbCrLf & "<td style=""background-color:#FFFFFF"">"
            strStr &= vbCrLf & "<div align=""center"">"
            strStr &= vbCrLf & "<a href=""" & AppFun.GetCompanyUrl(rslist("M_Habitus").Value, rslist("id").Value, rslist("C_userid").Value) & """ class=""ClassTitle14"" target=""_blank"">"
            ' A company with no logo value gets the text placeholder instead of an img tag, still
            ' inside the company link.
            If AppFun.IsNull(rslist("C_logo").Value) = True Then
                strStr &= vbCrLf & "无图"
            Else
                ' The inline onload handler shrinks the image after it loads. A portrait image is
                ' set to height 45; any other image, including a square one, is set to width 75.
                strStr &= vbCrLf & "<img src=""Logo/" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist("C_logo").Value)) & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=45}else{this.width=75}"">"
            End If
            strStr &= vbCrLf & "</a>"
            strStr &= vbCrLf & "</div>"
            strStr &= vbCrLf & "</td>"
            strStr &= vbCrLf & "</tr>"
            strStr &= vbCrLf & "</table>"
            strStr &= vbCrLf & "</div></td>"
            '企业标志结束
            strStr &= vbCrLf & "<td>"
            strStr &= vbCrLf & "<div style=""padding-left:1px;"">"
            strStr &= vbCrLf & "<div style=""float:left;"" class=""Font14b"">"
            ' The company name is passed to the hyperlink helper together with the member level,
            ' id and user id. The 24 is handed to the helper alongside the name.
            strStr &= vbCrLf & "" & AppFun.GetCompanyHyperlink(rslist("M_Habitus").Value, rslist("id").Value, rslist("C_userid").Value, rslist("C_name").Value, 24, False) & ""
            strStr &= vbCrLf & "</div>"
            strStr &= vbCrLf & "<div style=""padding-left:3px;padding-right:5px;"">" & GetMemberTypeLogo(rslist("M_Habitus").Value) & "</div>"
            strStr &= vbCrLf & "</div>"
            ' Province, city and mode are HTML-encoded before output. The partner link carries
            ' C_userid in its jumpurl so the user area can open the add-friend page for this
            ' company.
            strStr &= vbCrLf & "<span class=""style2"">(" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist("M_Province").Value)) & "" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist("M_city").Value)) & ")(" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist("C_Mode").Value)) & ")<img src=""../images/icon_tianjiasy.gif"" width=""13"" height=""12"" />&nbsp;<a href=""../" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=" & rslist("C_userid").Value & """ class=""my""><font color=""#FF6633"">添加为商业伙伴</font></a><br>"
            ' Prefixing "" makes the products field a string before it goes to the hyperlink
            ' helper. The helper receives 35 here instead of the 24 used for the name.
            strStr &= vbCrLf & "主营：" & AppFun.GetCompanyHyperlink(rslist("M_Habitus").Value, rslist("id").Value, rslist("C_userid").Value, "" & rslist("C_PurveyProducts").Value, 35, False) & ""
            strStr &= vbCrLf & "<br>"
            ' A new AppraiseEntity is built for every row, keyed by the company's user id. It
            ' supplies the good, general and bad counts shown next.
            Dim Appraise = New AppraiseEntity(rslist("C_userid").Value)
            strStr &= vbCrLf & "好评：<font color=""#009900""><b>" & Appraise.Good & "</b></font> 条 中评：<b>" & Appraise.General & "</b> 条 批评：<font color=""#ff0000""><strong>" & Appraise.Bad & "</strong></font> 条</span>"
            strStr &= vbCrLf & "</td>"
            strStr &= vbCrLf & "<td><div align=""center"">" & rslist("C_CreateTime").Value & "</div></td>"
            strStr &= vbCrLf & "<td><div align=""center"">" & rslist("C_PeopleCount").Value & "</div></td>"
            strStr &= vbCrLf & "<td><div align=""center"">" & rslist("C_RegFund").Value & "</div></td>"
            strStr &= vbCrLf & "<td><div align=""center"">" & rslist("C_Turnover").Value & "</div></td>"
            ' The browser fetches one script per row, with the row's user id in the query string,
            ' to fill in the online-status cell.
            strStr &= vbCrLf & "<td><script type=""Text/JavaScript"" src=""/Include/online.aspx?Dallerio_userid=" & rslist("C_userid").Value & """></script></td>"
            strStr &= vbCrLf & "</tr>"

            ' i drives both the page-size limit and the row colouring, so it must only change when
            ' a row has actually been written.
            i += 1
            rslist.MoveNext()
        Loop
        strStr &= vbCrLf & "</table>"

        Return strStr
    End Function
    <PageTagAttribute("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' This is the total across all pages, not the number of rows shown on the current
            ' page.
            Return rslist.RecordCount
        End Get
    End Property
    <PageTagAttribute("分页")> _
    Protected Function Pagination() As String
        ' The template shows {2} as the total record count, {1} as the current page, {0} as the
        ' page count and {3} as the rows per page.
        Return AppFun.ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function
    ''' <summary>
    ''' Overrides the base page's top-company query. It uses the same small-class match, but keeps
    ''' only companies whose C_Unit contains 5 and whose C_tjunit equals 1. The newest id comes
    ''' first, limited to rowcount rows.
    ''' </summary>
    Protected Overloads Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Return DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%' " & _
                      " and C.C_tjunit=1 and C.C_ProductsSClas like '%," & SqlText(Me.SmallClassId) & ",%' order by C.id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Function
    ''' <summary>
    ''' Doubling every single quote keeps the value inside the surrounding quoted SQL literal.
    ''' Convert.ToString turns any value, including numbers, into text first.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
    <PageTagAttribute()> _
    Protected Function GetHotCompany(Optional ByVal rowcount As Integer = 20)
        Dim myrcd = "select top " & _
        rowcount _
        & " C.C_name,C.C_mb,C.id,C.c_userid,m.M_Habitus from Asean_Company C left join Asean_Member m on (m.M_userid=c.C_userid) where C.C_ProductsSClas like '%," & SqlText(SmallClassId) & ",%' and C_unit not like '%3%' "
        myrcd &= " order by M_Habitus desc,C_hits desc"
        Dim rstRcd = DBMS.Execute(myrcd, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim rtnHtml = "<table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        Do While Not rstRcd.eof
            rtnHtml &= vbCrLf & "<tr>"
            rtnHtml &= vbCrLf & "<td style=""width:9%""><div align=""center""><img src=""../images/C_YD.gif"" /></div></td>"
            rtnHtml &= vbCrLf & "<td style=""height:24; width:91%"">" & vbCrLf & _
               AppFun.GetCompanyHyperlink(rstRcd("M_Habitus").Value, rstRcd("id").Value, rstRcd("C_userid").Value, rstRcd("C_name").Value).Replace("<a href", "<a style='color:#999999' href") & vbCrLf & "</td>"
            rtnHtml &= vbCrLf & "</tr>"
            rstRcd.movenext()
        Loop
        rtnHtml &= vbCrLf & "</table>"
        ' This recordset is local and is not added to Recordsets, so it is closed here once every
        ' row has been written.
        rstRcd.close()
        rstRcd = Nothing
        Return rtnHtml
    End Function
    ''' <summary>
    ''' Closes DBMS after page processing.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
