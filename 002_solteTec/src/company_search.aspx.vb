Imports solteTec.DBMS
Imports solteTec.AppFun
Imports solteTec.AppConst
Imports System.Web
Imports System.Web.UI

''' <summary>
''' Implements a company search results page that builds one SQL query from the request, pages
''' through it with an ADO recordset and renders the results as HTML fragments. Page_Load must run
''' first, because it fills the shared rslist field. RecordList, RecordCount and Pagination all read
''' from rslist. Those three members and SearchForm are exposed to the page template through
''' PageTagAttribute labels. The keyword drives both the main query and the GetTopCompanyRecordset
''' override, and the DBMS connection is closed in Page_Loaded.
''' </summary>
Public Class company_search
Inherits TempletPage
    ''' <summary>
    ''' Keyset, read-only recordset opened in Page_Load and positioned on the requested page; later
    ''' members read from it and move through it.
    ''' </summary>
    Protected rslist As ADODB.Recordset
    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim k, Condition, sArray
        k = IsNull(Request("keyword"), "")
        ' Removes LIKE wildcard characters so each keyword matches literally inside the '%word%'
        ' patterns; for example "a_b%" becomes "ab".
        k = k.Replace("%", "").Replace("_", "").Replace("[", "").Replace("]", "")
        ' Starting with a true condition lets every keyword append its own " AND (...)" clause the
        ' same way. With no keywords, the filter changes nothing.
        Condition = " AND 1=1"
        ' Spaces, plus signs and commas all separate keywords. "steel, pipe" yields "steel", ""
        ' and "pipe", and the empty entry is skipped below.
        sArray = k.Split(" "c, "+"c, ","c)
        For Each i As String In sArray
            If String.IsNullOrEmpty(i) Then
                Continue For
            End If
            Dim word As String = i.Replace("'", "''")
            ' Each word must appear in at least one of the five columns. Words are joined with
            ' AND, so every word must match somewhere, though not necessarily in the same column.
            Condition = Condition & " AND (C_name like '%" & word & "%' OR C_userid like '%" & word & "%' OR Asean_Company.C_PurveyProducts like '%" & word & "%' OR Asean_Company.C_BuyProducts like '%" & word & "%' OR Asean_Member.M_adder like '%" & word & "%') "
        Next
        Dim Dinfo, province, city, C_Mode
        Dinfo = Request("Dinfo")
        province = Request("province")
        city = Request("city")
        C_Mode = Trim(Request("C_Mode"))
        Dim sql
        sql = "select *,Asean_Member.M_Province,Asean_Member.M_City,M_Habitus,Asean_Company.id,Asean_Company.C_mb,Asean_Company.C_url "
        ' The left join keeps companies that have no matching member row. Their member columns are
        ' then null, so the province and city filters below exclude them.
        sql &= "from Asean_Company left join Asean_Member on (Asean_Member.M_userid=Asean_Company.C_userid) where  C_unit not like '%3%' "
        sql = sql & Condition
        If IsNull(C_Mode) = False Then
            sql = sql & " and C_Mode='" & Replace(C_Mode, "'", "''") & "'"
        End If
        If IsNull(Dinfo) = False Then
            ' The value is wrapped in commas, so the column is matched as a comma-delimited list.
            ' Dinfo=12 matches ",5,12," but not ",112,".
            sql = sql & " and C_ProductsBClas like '%," & Replace(Dinfo, "'", "''") & ",%'"
        End If
        If IsNull(province) = False Then
            sql = sql & " and Asean_Member.M_province='" & Replace(province, "'", "''") & "'"
        End If
        If IsNull(city) = False Then
            sql = sql & " and Asean_Member.M_city='" & Replace(city, "'", "''") & "'"

        End If
        ' Sorts by M_Habitus descending first, then newest C_Time, so both ordering and paging
        ' depend on these two columns.
        sql = sql & " order by Asean_Member.M_Habitus desc,Asean_Company.C_Time desc"

        ' A keyset cursor is used because PageSize, AbsolutePage, PageCount and RecordCount all
        ' need a scrollable cursor that reports counts.
        rslist = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rslist.PageSize = SiteListnum
        If rslist.EOF = False Then
            ' Guarded by EOF because an empty result has no page to move to. An empty result
            ' leaves the recordset at EOF, and RecordList then renders only the header row.
            rslist.AbsolutePage = PageNum
        End If
        Recordsets.Add(rslist)
    End Sub
    ''' <summary>
    ''' Renders from the current recordset position. It stops at EOF or after PageSize rows, so the
    ''' last page can be shorter.
    ''' </summary>
    <PageTagAttribute("记录列表")> Protected Function RecordList() As String
        Dim t As String = ""
        t &= vbCrLf & "<table style=""width:100%"" border=""0"" align=""center"" cellpadding=""3"" cellspacing=""1"">"

        t &= vbCrLf & "<tr style=""background-color:" & SkinColor & """>"
        t &= vbCrLf & "<td style=""background-color:" & SkinColor & "; height:24; width:80""><div align=""center"" class=""style3"">企业标志</div></td>"
        t &= vbCrLf & "<td style=""width:290""><div align=""center"" class=""style3"">公司/主营产品、服务</div></td>"
        t &= vbCrLf & "<td style=""width:85""><div align=""center"" class=""style3"">成立日期</div></td>"
        t &= vbCrLf & "<td style=""width:75""><div align=""center"" class=""style3"">员工人数</div></td>"
        t &= vbCrLf & "<td style=""width:90""><div align=""center"" class=""style3"">注册资本(元)</div></td>"
        t &= vbCrLf & "<td style=""width:90""><div align=""center"" class=""style3"">年营业额(元)</div></td>"
        t &= vbCrLf & "<td style=""width:66""><div align=""center"" class=""style3"">" & SiteNameFW & "状态</div></td>"
        t &= vbCrLf & "</tr>"

        Dim I
        I = 0
        Do While Not rslist.EOF AndAlso I < rslist.PageSize
            ' Row colours alternate on I Mod 2: row 0 gets #f7f7f7, row 1 gets #ffffff, and so on.
            t &= vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(I Mod 2) & """>"
            t &= vbCrLf & "<td style=""height:80""><div align=""center"">"

            t &= vbCrLf & "<table style=""background-color:#666666; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            t &= vbCrLf & "<tr>"
            t &= vbCrLf & "<td style=""background-color:#FFFFFF"">"
            t &= vbCrLf & "<div align=""center"">"
            t &= vbCrLf & "<a href=""" & AppFun.GetCompanyUrl(rslist.Fields("M_Habitus").Value, rslist.Fields("id").Value, rslist.Fields("C_userid").Value) & """ class=""ClassTitle14"" target=""_blank"">"
            ' A company with a null logo shows placeholder text instead of an image.
            If IsNull(rslist.Fields("C_logo").Value) Then
                t &= vbCrLf & "无图"
            Else
                ' The onload script scales the logo: a tall image gets height 45, and any other
                ' image gets width 75.
                t &= vbCrLf & "<img src=""Logo/" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_logo").Value)) & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=45}else{this.width=75}"">"
            End If
            t &= vbCrLf & "</a>"
            t &= vbCrLf & "</div>"
            t &= vbCrLf & "</td>"
            t &= vbCrLf & "</tr>"
            t &= vbCrLf & "</table>"

            t &= vbCrLf & "</div></td>"

            t &= vbCrLf & "<td>"
            t &= vbCrLf & "<div style=""padding-left:1px;"">"
            t &= vbCrLf & "<div style=""float:left;"" class=""Font14b"">"
            ' The company name goes to GetCompanyLink with 24 and the raw query-string Keyword.
            ' The main products on the "主营" line go with 35.
            t &= vbCrLf & GetCompanyLink(rslist.Fields("M_Habitus").Value, rslist.Fields("id").Value, rslist.Fields("C_userid").Value, rslist.Fields("C_name").Value, 24, Keyword)
            t &= vbCrLf & "</div>"
            t &= vbCrLf & "<div style=""padding-left:3px;padding-right:5px;"">" & GetMemberTypeLogo(rslist.Fields("M_Habitus").Value) & "</div>"
            t &= vbCrLf & "</div>"
            t &= vbCrLf & "<span class=""style2"">(" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("M_Province").Value)) & "" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("M_city").Value)) & ")(" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_Mode").Value)) & ")<img src=""../images/icon_tianjiasy.gif"" width=""13"" height=""12"" />&nbsp;<a href=""../" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_userid").Value)) & """ class=""my""><font color=""#FF6633"">添加为商业伙伴</font></a><br>"
            t &= vbCrLf & "主营：" & GetCompanyLink(rslist.Fields("M_Habitus").Value, rslist.Fields("id").Value, rslist.Fields("C_userid").Value, "" & rslist.Fields("C_PurveyProducts").Value, 35, Keyword) & ""
            t &= vbCrLf & "<br>"
            Dim appraise
            ' A new AppraiseEntity is built for each row to supply that company's good, general
            ' and bad counts.
            appraise = New AppraiseEntity(rslist.Fields("C_userid").Value)
            t &= vbCrLf & "好评：<font color=""#009900""><b>" & appraise.Good & "</b></font> 条 中评：<b>" & appraise.General & "</b> 条 批评：<font color=""#ff0000""><strong>" & appraise.Bad & "</strong></font> 条</span>"

            t &= vbCrLf & "</td>"

            t &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_CreateTime").Value)) & "</div></td>"
            t &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_PeopleCount").Value)) & "</div></td>"
            t &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_RegFund").Value)) & "</div></td>"
            t &= vbCrLf & "<td><div align=""center"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_Turnover").Value)) & "</div></td>"
            ' Online status is loaded per company by an external script that receives the
            ' HTML-encoded user id.
            t &= vbCrLf & "<td><script type=""Text/JavaScript"" src=""/Include/online.aspx?Dallerio_userid=" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_userid").Value)) & """></script></td>"
            t &= vbCrLf & "</tr>"
            I = I + 1
            ' Advancing the cursor here means RecordList consumes the page. A second call in the
            ' same request would continue from where this one stopped.
            rslist.MoveNext()
        Loop
        t &= vbCrLf & "</table>"
        Return t
    End Function
    ''' <summary>
    ''' Counts the whole result set, not just the page being shown.
    ''' </summary>
    <PageTagAttribute("记录总数")> Protected ReadOnly Property RecordCount As Integer
        Get
            Return rslist.RecordCount
        End Get
    End Property

    <PageTagAttribute("分页")> Protected Function Pagination() As String
        ' In the template text, {2} is labelled as the record total, {1} as the current page, {0}
        ' as the page count and {3} as the rows per page.
        Return ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function
    ''' <summary>
    ''' The form submits by GET the keyword, Dinfo and C_Mode fields that Page_Load reads. The
    ''' C_Mode option values are matched exactly by the C_Mode filter.
    ''' </summary>
    <PageTagAttribute("搜索表单")> Protected Function SearchForm() As String
        Dim t As String = ""
        t &= vbCrLf & "<table  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        t &= vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        t &= vbCrLf & "<tr>"
        t &= vbCrLf & "<td style=""height:46; width:120"" align=""center""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Search.jpg"" width=""105"" height=""37"" /></div></td>"
        ' The current keyword is HTML-encoded when it is written back into the text box, so the
        ' user's search stays visible.
        t &= vbCrLf & "<td style=""width:252"" align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""38"" value=""" & HttpUtility.HtmlEncode(Keyword) & """ /></td>"
        t &= vbCrLf & "<td style=""width:151"" align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        t &= vbCrLf & "<option value="""" selected=""selected"">搜索所有行业...</option>"
        t &= vbCrLf & AppFun.GetBigClassOptions(-1) & ""
        t &= vbCrLf & "</select></td>"


        t &= vbCrLf & "<td style=""width:84"" align=""center""><select name=""C_Mode"" id=""C_Mode"">"
        t &= vbCrLf & "<option value="""" selected=""selected"">请选择</option>"
        t &= vbCrLf & "<option value=""生产型"">生产型</option>"
        t &= vbCrLf & "<option value=""贸易型"">贸易型</option>"
        t &= vbCrLf & "<option value=""服务型"">服务型</option>"
        t &= vbCrLf & "</select></td>"
        t &= vbCrLf & "<td style=""width:64"" align=""center""><input type=""image"" class=""font14"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search02.jpg"" width=""48"" height=""21"" /></td>"
        t &= vbCrLf & "</tr>"
        t &= vbCrLf & "</form>"
        t &= vbCrLf & "</table>"
        Return t
    End Function
    ''' <summary>
    ''' Reads only the query string and returns the keyword unchanged, unlike Page_Load, which uses
    ''' Request and strips wildcards.
    ''' </summary>
    <PageTagAttribute()> Protected ReadOnly Property Keyword As String
        Get
            Return Request.QueryString("keyword")
        End Get
    End Property
    Protected Overrides Function GetTopCompanyRecordset(rowcount As Integer) As Object
        ' Selects the rowcount newest companies by id whose C_Unit contains 5, with C_tjunit = 1
        ' and a name containing Keyword. Here only quotes are doubled, so wildcards in the keyword
        ' still act as wildcards.
        Return DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_name like '%" & Replace(Keyword, "'", "''") & "%' order by C.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Function
    Protected Sub Page_Loaded()
        ' Closes the shared DBMS connection, so every database read must be finished before this
        ' runs.
        DBMS.Close()
    End Sub
End Class
