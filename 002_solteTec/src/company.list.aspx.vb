' Builds a company listing page for one top-level product class. Page_Load runs a single query,
' filtered by BigClassId and sorted by the "view" request value, into the shared rslist recordset
' and moves it to the requested page. The tag-marked members then read rslist to render the table,
' record count and pager, while ViewLink links back to the same page with each sort value.
' GetHotCompany, GetSmallClassCount and GetTopCompanyRecordset each run their own query through
' DBMS, so Page_Loaded, which closes DBMS, must run after them.
Imports solteTec.DBMS
Imports solteTec.Common
Public Class company_list
    Inherits TempletPage


    ''' <summary>
    ''' Filled by Page_Load and read by RecordList, RecordCount and Pagination, so it must be set
    ''' before any of those runs.
    ''' </summary>
    Protected rslist As ADODB.Recordset

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Class lists are matched with commas on both sides, so a stored value such as ",3,5,9,"
        ' matches BigClassId 5, but "5,9" does not. Any C_unit containing the digit 3 is dropped,
        ' "13" included. The left join keeps companies that have no member row, with their member
        ' fields Null.
        Dim sql = "select *,Asean_Member.M_Province,C_ProductsBClas,Asean_Member.M_City,Asean_Member.M_Habitus,Asean_Company.id,Asean_Company.C_mb,Asean_Company.C_mode,Asean_Company.C_url from Asean_Company left join Asean_Member on (Asean_Member.M_userid=Asean_Company.C_userid) where Asean_Company.C_ProductsBClas like '%," & BigClassId & ",%' and C_unit not like '%3%'"
        ' The sort links from ViewLink send "default", which matches no case and falls to Case
        ' Else; that branch applies the same ordering as "detault".
        Select Case Request("view")
            Case "detault"
                sql &= " order by Asean_Member.M_Habitus desc,Asean_Company.C_Time desc"
            Case "layer"
                sql &= " order by Asean_Member.M_Habitus desc"
            Case "date"
                sql &= " order by Asean_Company.C_Time desc"
            Case Else
                sql &= " order by Asean_Member.M_Habitus desc,Asean_Company.C_Time desc"
        End Select
        rslist = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Page size comes from SiteListnum; with 20 rows per page and PageNum 3, the cursor starts
        ' at the 41st record.
        rslist.PageSize = SiteListnum
        ' On an empty result there is no page to move to, so AbsolutePage is left unset and EOF
        ' stays true for RecordList.
        If Not rslist.EOF Then rslist.AbsolutePage = PageNum
        Recordsets.Add(rslist)
    End Sub

    '记录列表
    <PageTagAttribute("记录列表")> _
    Protected Function RecordList() As String
        Dim rval As String = ""
        rval &= vbCrLf & "<table style=""width:100%"" border=""0"" align=""center"" cellpadding=""3"" cellspacing=""1"">"
        rval &= vbCrLf & "<tr style=""background-color:" & SkinColor & """>"
        rval &= vbCrLf & "<td style=""background-color:" & SkinColor & "; height:24; width:80""><div align=""center"" class=""style3"">企业标志</div></td>"
        rval &= vbCrLf & "<td style=""width:290""><div align=""center"" class=""style3"">公司/主营产品、服务</div></td>"
        rval &= vbCrLf & "<td style=""width:85""><div align=""center"" class=""style3"">成立日期</div></td>"
        rval &= vbCrLf & "<td style=""width:75""><div align=""center"" class=""style3"">员工人数</div></td>"
        rval &= vbCrLf & "<td style=""width:90""><div align=""center"" class=""style3"">注册资本(元)</div></td>"
        rval &= vbCrLf & "<td style=""width:90""><div align=""center"" class=""style3"">年营业额(元)</div></td>"
        rval &= vbCrLf & "<td style=""width:66""><div align=""center"" class=""style3"">" & SiteNameFW & "状态</div></td>"
        rval &= vbCrLf & "</tr>"
        Dim i = 0
        ' Stops after PageSize rows or at EOF, whichever comes first, so the last page may hold
        ' fewer rows; rslist's position is left past the rows it rendered.
        Do While Not rslist.EOF AndAlso i < rslist.PageSize
            ' Rows alternate colours by index: i=0 takes "#f7f7f7", i=1 "#ffffff", i=2 "#f7f7f7"
            ' again.
            rval &= vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(i Mod 2) & """>"
            rval &= vbCrLf & "<td style=""height:80""><div align=""center"">"
            rval &= vbCrLf & "<table style=""background-color:#666666; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            rval &= vbCrLf & "<tr>"
            rval &= vbCrLf & "<td style=""background-color:#FFFFFF"">"
            rval &= vbCrLf & "<div align=""center"">"
            rval &= vbCrLf & "<a href=""" & GetCompanyUrl(rslist.Fields("M_Habitus").Value, rslist.Fields("id").Value, rslist.Fields("C_userid").Value) & """ class=""ClassTitle14"" target=""_blank"">"
            ' Companies without a logo show a text placeholder in place of the image, still inside
            ' the link.
            If AppFun.IsNull(rslist.Fields("C_logo").Value) Then
                rval &= vbCrLf & "无图"
            Else
                ' The onload script scales a taller-than-wide logo to height 45 and any other logo
                ' to width 75.
                rval &= vbCrLf & "<img src=""Logo/" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_logo").Value) & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=45}else{this.width=75}"">"
            End If
            rval &= vbCrLf & "</a>"
            rval &= vbCrLf & "</div>"
            rval &= vbCrLf & "</td>"
            rval &= vbCrLf & "</tr>"
            rval &= vbCrLf & "</table>"
            rval &= vbCrLf & "</div></td>"
            rval &= vbCrLf & "<td>"
            rval &= vbCrLf & "<div style=""padding-left:1px;"">"
            rval &= vbCrLf & "<div style=""float:left;"" class=""Font14b"">"
            rval &= vbCrLf & GetCompanyHyperlink(rslist.Fields("M_Habitus").Value, rslist.Fields("id").Value, rslist.Fields("C_userid").Value, rslist.Fields("C_name").Value, 24, False) & ""
            rval &= vbCrLf & "</div>"
            rval &= vbCrLf & "<div style=""padding-left:3px;padding-right:5px;"">" & GetMemberTypeLogo(rslist.Fields("M_Habitus").Value) & "</div>"
            rval &= vbCrLf & "</div>"
            ' Prefixing "" turns each field value into a string before encoding, so a Null field
            ' prints as empty text.
            rval &= vbCrLf & "<span class=""style2"">(" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("M_Province").Value) & "" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("M_city").Value) & ")(" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_Mode").Value) & ")<img src=""../images/icon_tianjiasy.gif"" width=""13"" height=""12"" />&nbsp;<a href=""../" & UserPath & "/User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_userid").Value) & """ class=""my""><font color=""#FF6633"">添加为商业伙伴</font></a><br>"
            rval &= vbCrLf & "主营：" & GetCompanyHyperlink(rslist.Fields("M_Habitus").Value, rslist.Fields("id").Value, rslist.Fields("C_userid").Value, "" & rslist.Fields("C_PurveyProducts").Value, 35, False) & ""
            rval &= vbCrLf & "<br>"
            ' An AppraiseEntity is built for every listed row, one per company user id.
            Dim eval As New AppraiseEntity(rslist.Fields("C_userid").Value)
            rval &= vbCrLf & "好评：<font color=""#009900""><b>" & eval.Good & "</b></font> 条 中评：<b>" & eval.General & "</b> 条 批评：<font color=""#ff0000""><strong>" & eval.Bad & "</strong></font> 条</span>"
            rval &= vbCrLf & "</td>"
            rval &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_CreateTime").Value) & "</div></td>"
            rval &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_PeopleCount").Value) & "</div></td>"
            rval &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_RegFund").Value) & "</div></td>"
            rval &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_Turnover").Value) & "</div></td>"
            ' Each row loads its own status script, passing that row's user id.
            rval &= vbCrLf & "<td><script type=""Text/JavaScript"" src=""/Include/online.aspx?Dallerio_userid=" & System.Web.HttpUtility.HtmlEncode("" & rslist.Fields("C_userid").Value) & """></script></td>"
            rval &= vbCrLf & "</tr>"
            i += 1
            rslist.MoveNext()
        Loop
        rval &= vbCrLf & "</table>"
        Return rval
    End Function

    '视图链接
    <PageTagAttribute("视图链接")> _
    Protected Function ViewLink() As String
        Dim rval As String = ""
        rval &= vbCrLf & "<table style=""width:99%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        rval &= vbCrLf & "<tr>"
        rval &= vbCrLf & "<td>&nbsp;</td>"
        rval &= vbCrLf & "<td style=""height:25; width:2%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        ' Each link passes one of the view values handled in Page_Load, keeping the current
        ' BigClassId.
        rval &= vbCrLf & "<td style=""width:7%""><a href=""" & GetListUrl(BigClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        rval &= vbCrLf & "<td style=""width:2%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        rval &= vbCrLf & "<td style=""width:9%""><a href=""" & GetListUrl(BigClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        rval &= vbCrLf & "<td style=""width:2%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        rval &= vbCrLf & "<td style=""width:9%""><a href=""" & GetListUrl(BigClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        rval &= vbCrLf & "</tr>"
        rval &= vbCrLf & "</table>"
        Return rval
    End Function

    '搜索表单
    <PageTagAttribute("搜索表单")> _
    Protected Function SearchForm() As String
        Dim rval As String = ""
        rval &= vbCrLf & "<table  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        ' Submits keyword, Dinfo and C_Mode to search.aspx by GET; the onsubmit handler expects a
        ' check() function on the page.
        rval &= vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        rval &= vbCrLf & "<tr>"
        rval &= vbCrLf & "<td style=""height:46; width:120"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/search.jpg"" width=""105"" height=""37"" /></td>"
        rval &= vbCrLf & "<td style=""width:252"" align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""38"" /></td>"
        rval &= vbCrLf & "<td style=""width:151"" align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        rval &= vbCrLf & "<option value="""">搜索所有行业...</option>"
        rval &= vbCrLf & GetBigClassOptions(BigClassId) & ""
        rval &= vbCrLf & "</select></td>"
        rval &= vbCrLf & "<td style=""width:84"" align=""center""><select name=""C_Mode"" id=""C_Mode"">"
        rval &= vbCrLf & "<option value="""" selected=""selected"">请选择</option>"
        rval &= vbCrLf & "<option value=""生产型"">生产型</option>"
        rval &= vbCrLf & "<option value=""贸易型"">贸易型</option>"
        rval &= vbCrLf & "<option value=""服务型"">服务型</option>"
        rval &= vbCrLf & "</select></td>"
        rval &= vbCrLf & "<td style=""width:64"" align=""center""><input type=""image"" class=""font14"" src=""" & SiteUrl & "/" & SkinPath & "/search02.jpg"" width=""48"" height=""21"" /></td>"
        rval &= vbCrLf & "</tr>"
        rval &= vbCrLf & "</form>"
        rval &= vbCrLf & "</table>"
        Return rval
    End Function

    '记录总数
    <PageTagAttribute("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' Counts the whole filtered result, not just the rows on the current page.
            Return rslist.RecordCount
        End Get
    End Property

    '分页
    <PageTagAttribute("分页")> _
    Protected Function Pagination() As String
        ' Page count, record count and page size all come from rslist after Page_Load has set its
        ' page size.
        Return AppFun.ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    Protected Overrides Function GetSmallClassCount(ByVal smallClassId As Integer) As Integer
        ' Counts companies in one small class by the same comma-delimited match and C_unit
        ' exclusion that Page_Load uses for the big class.
        Return DBMS.ExecScalar("select Count(1) from Asean_Company where Asean_Company.C_ProductsSClas like '%," & smallClassId & ",%' and C_unit not like '%3%'")
    End Function

    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer)
        ' Returns up to rowcount rows with a 5 anywhere in C_Unit and C_tjunit equal to 1, limited
        ' to the current big class, newest id first. The recordset is returned open.
        Return DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_ProductsBClas like '%," & BigClassId & ",%' order by C.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Function

    <PageTagAttribute()> _
    Protected Function GetHotCompany(Optional ByVal rowcount As Integer = 20)
        Dim rs, sql, rval
        ' Uses the same class filter and exclusion as the main list, but takes the top rowcount
        ' rows (20 by default) by M_Habitus, then by C_hits.
        sql = "select top " & rowcount & " C.C_name,C.C_mb,C.id,C.c_userid,m.M_Habitus from Asean_Company C left join Asean_Member m on (m.M_userid=c.C_userid) where C.C_ProductsBClas like '%," & BigClassId & ",%' and C_unit not like '%3%' "
        sql &= " order by M_Habitus desc,C_hits desc"
        rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rval = "<table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        Do While Not rs.eof
            rval &= vbCrLf & "<tr>"
            rval &= vbCrLf & "<td style=""width:9%""><div align=""center""><img src=""../images/C_YD.gif"" /></div></td>"
            ' The Replace adds a grey colour to every anchor tag the hyperlink helper returns.
            rval &= vbCrLf & "<td style=""height:24; width:91%"">" & vbCrLf & GetCompanyHyperlink(rs("M_Habitus").Value, rs("id").Value, rs("C_userid").Value, rs("C_name").Value).Replace("<a href", "<a style='color:#999999' href")
            rval &= vbCrLf & "</td>"
            rval &= vbCrLf & "</tr>"
            rs.movenext
        Loop
        rval &= vbCrLf & "</table>"
        ' Unlike rslist, this recordset is local and is closed here once its rows are rendered.
        rs.close
        rs = Nothing
        GetHotCompany = rval
    End Function

    Protected Sub Page_Loaded()
        ' Closes the DBMS connection that Page_Load and the helper queries above use, so any query
        ' made after this point has no open connection.
        DBMS.Close()
    End Sub

End Class
