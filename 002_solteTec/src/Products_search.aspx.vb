''' <summary>
''' Searches products by keyword, industry class, province and city, and renders the matches as a
''' paged HTML list. Page_Load builds one SQL query from the request and opens the read-only
''' recordset rslist, positioned on the requested page. The page tags then read that shared
''' recordset: RecordList walks the rows of the current page, and RecordCount and Pagination report
''' its totals. SearchForm emits the GET form whose keyword, postTime and Dinfo fields Page_Load
''' reads back. Page_Loaded closes the connection, so it has to run after every tag that reads
''' rslist.
''' </summary>
Public Class Products_search
    Inherits TempletPage
    Protected rslist As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rowcount, postTime, province, city
        Dim strKeyword=IsNull(Request("keyword"), "")
        ' Removing the LIKE wildcard characters makes each keyword match as plain text, so "a%b"
        ' becomes "ab" rather than matching anything between a and b.
        strKeyword=strKeyword.Replace("%","").Replace("_","").Replace("[","").Replace("]","")
        Dim arrKeyword
        Dim sql
        Dim k As String
        ' 1=1 is always true, so each keyword can be appended as " AND (...)" without checking
        ' whether it is the first condition.
        Dim strSearch = " AND 1=1"
        ' Spaces, plus signs and commas all separate keywords. "pump,valve  steel" splits into
        ' pump, valve, an empty piece and steel, and the empty piece is skipped below.
        arrKeyword = strKeyword.Split(" "c, "+"c, ","c)
        For Each k In arrKeyword
            If (String.IsNullOrEmpty(k)) Then Continue For
            k = k.Replace("'", "''")
            ' Each keyword adds its own AND group, so a row must match every keyword. Each keyword
            ' can be found in any of the product name, user id, product keywords or company name.
            strSearch &= " AND (Asean_Productscn.P_Name like '%" & k & "%' OR Asean_Productscn.P_userid like '%" & k & "%' OR Asean_Productscn.P_keyword like '%" & k & "%' OR Asean_Company.C_name like '%" & k & "%') "
        Next
        ' Dinfo is the industry select in SearchForm. Its "all industries" option sends an empty
        ' value, and the class filter below is added only when the value is above 0.
        rowcount = IsNull(Request("Dinfo"), 0)
        postTime = IsNull(Request("posttime"), 520)
        rslist = New ADODB.Recordset()
        sql = "select P_name,P_from,P_userid,P_BigClassID,P_Explain,P_pic,P_smallpic,Asean_Productscn.id,Asean_Productscn.Isprice,Asean_Productscn.P_price,Asean_Company.C_name,Asean_Company.id As C_id,Asean_Company.C_url,Asean_Company.C_mb,Asean_Member.M_province,Asean_Member.M_city,M_Habitus from Asean_Productscn inner join Asean_Company on Asean_Company.C_userid=Asean_Productscn.P_userid inner join Asean_Member on Asean_Productscn.p_userid=Asean_Member.M_userid "
        ' The shopping channel lists only rows with Isprice=1, and every other channel lists only
        ' rows with Isprice=0.
        sql &= "where Isprice=" & IIf(GetChannel(Nothing) = "shopping", 1, 0)
        sql &= strSearch
        if rowcount>0 then sql &= " and Asean_Productscn.P_BigClassID=" & CLng(rowcount)

        province = Request("province")
        city = Request("city")
        ' Single quotes are doubled so that a province such as O'x stays inside the SQL string
        ' literal. City gets the same treatment below.
        if province<>"" Then sql &= " and Asean_Member.M_province='" & Replace(province, "'", "''") & "'"
        if city<>"" Then sql &= " and Asean_Member.M_city='" & Replace(city, "'", "''") & "'"

        sql &= " and (p_unit=1 or p_unitb=1) and P_safe=0" 
        ' Rows are sorted by member habitus, highest first, and by newest product date within each
        ' habitus.
        sql &= " order by Asean_Member.M_Habitus desc,Asean_Productscn.datatime desc"
        ' A keyset cursor is opened, which gives RecordCount, PageCount and AbsolutePage the
        ' values that Pagination and RecordList rely on.
        rslist = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rslist.PageSize = SiteListnum
        ' ADO raises an error when AbsolutePage is set on an empty recordset, so the page is
        ' chosen only when there is at least one row.
        If Not rslist.EOF Then rslist.AbsolutePage = PageNum
        Recordsets.Add(rslist)
    End Sub
    <PageTag("搜索表单", Nothing)> Protected Function SearchForm() As String
        Dim Php As String
        Php = ""
        Php &= vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        ' The GET field names keyword, postTime and Dinfo are the ones Page_Load reads. Request
        ' lookups ignore case, so postTime reaches Request("posttime").
        Php &= vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        Php &= vbCrLf & "<tr>"
        Php &= vbCrLf & "<td style=""height:46; width:105""><div align=""right""><img src=""" & SiteUrl & "/" & SkinPath & "/search.jpg"" width=""105"" height=""37"" /></div></td>"
        Php &= vbCrLf & "<td align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""36"" /></td>"
        ' The date-range select is emitted only when InfoDQTime is false. Its default value 520
        ' matches the fallback in Page_Load.
        IF not InfoDQTime Then
            Php &= vbCrLf & "<td align=""center""><select name=""postTime"" value=""0"">"
            Php &= vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            Php &= vbCrLf & "<option value=""1"">显示今日最新</option>"
            Php &= vbCrLf & "<option value=""3"">显示最近3天</option>"
            Php &= vbCrLf & "<option value=""5"">显示最近5天</option>"
            Php &= vbCrLf & "<option value=""7"">显示最近7天</option>"
            Php &= vbCrLf & "<option value=""15"">显示最近15天</option>"
            Php &= vbCrLf & "<option value=""30"">显示最近30天</option>"
            Php &= vbCrLf & "<option value=""60"">显示最近60天</option>"
            Php &= vbCrLf & "<option value=""180"">显示最近半年</option>"
            Php &= vbCrLf & "</select></td>"
        End If
        Php &= vbCrLf & "<td align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        Php &= vbCrLf & "<option value="""" selected=""selected"">搜索所有行业...</option>"
        Php &= vbCrLf & GetBigClassOptions(Me.BigClassId)
        Php &= vbCrLf & "</select></td>"
        Php &= vbCrLf & "<td align=""center""><div align=""left"">"
        Php &= vbCrLf & "<input type=""image"" class=""font14"" src=""" & SiteUrl & "/" & SkinPath & "/search02.jpg"" width=""48"" height=""21"" />"
        Php &= vbCrLf & "</div></td>"
        Php &= vbCrLf & "</tr>"
        Php &= vbCrLf & "</form>"
        Php &= vbCrLf & "</table>"
        Return Php
    End Function

    <PageTag("记录列表", Nothing)> Protected Function RecordList() As String
        Dim Php As String, i
        Php = ""
        Php &= vbCrLf & "<table style=""width:776"" border=""0"" align=""center"" cellpadding=""3"" cellspacing=""1"">"
        Php &= vbCrLf & "<tr style=""background-color:#E4E4E4"">"
        Php &= vbCrLf & "<td style=""background-color:" & SkinColor & "; height:24; width:15%""><div align=""center"" class=""Nav_title"">图 片</div></td>"
        Php &= vbCrLf & "<td style=""background-color:" & SkinColor & "; width:32%""><div align=""center"" class=""Nav_title"">产品/公司</div></td>"
        Php &= vbCrLf & "<td style=""background-color:" & SkinColor & "; width:14%""><div align=""center"" class=""Nav_title"">产 地</div></td>"
        Php &= vbCrLf & "<td style=""background-color:" & SkinColor & "; width:27%""><div align=""center"" class=""Nav_title"">描 述</div></td>"
        Php &= vbCrLf & "<td style=""background-color:" & SkinColor & "; width:12%""><div align=""center"" class=""Nav_title"">" & SiteNameFW & "状态</div></td>"
        Php &= vbCrLf & "</tr>"
        Php &= vbCrLf & "<form name=""AddToMyBox"" action=""SaveSelectProducts.aspx"" method=""post"" >"
        i = 0
        ' The loop starts from the row that AbsolutePage selected and stops after PageSize rows or
        ' at the end of the data, whichever comes first.
        Do While i < rslist.PageSize AndAlso Not rslist.EOF
            ' Row colours alternate by the row index on the page: i=0 gives #ffffff, i=1 gives
            ' #f7f7f7, i=2 gives #ffffff again.
            Php &= vbCrLf & "<tr style=""background-color:" & "#ffffff,#f7f7f7".Split(",")(i Mod 2) & """>"
            Php &= vbCrLf & "<td style=""height:120""><div align=""center"">"
            Php &= vbCrLf & "<table style=""background-color:#999999; height:100; width:100"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
            Php &= vbCrLf & "<tr>"
            Php &= vbCrLf & "<td style=""background-color:#FFFFFF""><div align=""center""><a href=""" & GetDetailUrl(rslist.Fields("id").value, Nothing, Nothing, True) & """><img src=""" & SiteUrl & "/upload/info/" & rslist.Fields("P_smallPic").value & """ border=""0"" /></a></div></td>"
            Php &= vbCrLf & "</tr>"
            Php &= vbCrLf & "</table>"
            Php &= vbCrLf & "</div></td>"
            ' The product name is cut to 34 characters with an ellipsis before the raw
            ' query-string keyword is highlighted in it.
            Php &= vbCrLf & "<td ><a href=""" & GetDetailUrl(rslist.Fields("id").value, Nothing, Nothing, True) & """ style=""font:14px;text-decoration: underline;font-weight: bold;"">" & Highlight(FixedLenText(rslist.Fields("P_name").value, 34, "…"), Keyword) & "</a><br>"
            Php &= vbCrLf & "<div style=""padding-left:1px;"">"
            Php &= vbCrLf & GetCompanyLink(rslist.Fields("M_Habitus").value,rslist.Fields("c_id").value, rslist.Fields("P_userid").value, rslist.Fields("C_name").value, 32,Keyword) & "" & GetMemberTypeLogo(rslist.Fields("M_Habitus").value) & ""
            Php &= vbCrLf & "</div>"
            ' Appending "" turns a null company name into an empty string before encoding. The
            ' link reruns this search with the company name as the keyword, and that name matches
            ' the C_name condition.
            Php &= vbCrLf & "<a href=""?keyword=" & Server.UrlEncode(rslist.Fields("c_name").value & "") & """ style=""font:12px;Color:#666666"">该会员所有产品信息</a> <a href=""" & GetCompanyUrl(rslist.Fields("M_Habitus").value,rslist.Fields("c_id").value,rslist.Fields("P_userid").value) & """ target=""_blank"" style=""font:12px;Color:#666666"">查看该会员企业网站</a></td>"
            Php &= vbCrLf & "<td><div align=""center"">" & rslist.Fields("M_Province").value & "·" & rslist.Fields("M_city").value & "</div></td>"
            Php &= vbCrLf & "<td>"& FixedLenText(rslist.Fields("P_Explain").value,40,"…")&"</td>"
            ' Each row loads a script for its product owner's user id, and that script fills the
            ' status column.
            Php &= vbCrLf & "<td><script type=""Text/JavaScript"" src=""../Include/online.aspx?Dallerio_userid=" & rslist.Fields("P_userid").value & """></script></td>"
            Php &= vbCrLf & "</tr>"
            i = i + 1
            rslist.MoveNext()
        Loop
        Php &= vbCrLf & "</form>"
        Php &= vbCrLf & "</table>"
        Return Php
    End Function

    <PageTag("记录总数", Nothing)> Protected ReadOnly Property RecordCount As Integer
        Get
            Return rslist.RecordCount
        End Get
    End Property
    <PageTag("分页", Nothing)> Protected Function Pagination() As String
        ' The page count, record count and page size of rslist are passed to the shared pager
        ' together with its summary format text.
        Return ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function
    <PageTag()> Protected ReadOnly Property Keyword() As String
        Get
            Return Request.QueryString("keyword")
        End Get
    End Property
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        ' Lists up to rowcount companies whose name contains the page keyword, whose C_Unit
        ' contains 5 and whose C_tjunit is 1, newest id first.
        Return DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_name like '%" & Replace(Keyword, "'", "''") & "%' order by C.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Function
    Protected Sub Page_Loaded()
        ' The rows of rslist are read while the page renders, so the connection must not close
        ' before those tags have run.
        DBMS.Close()
    End Sub
End Class
