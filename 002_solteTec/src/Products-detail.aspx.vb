Imports System.Web
Imports System.Web.UI
Imports ADODB

''' <summary>
''' Renders a product detail page from a product id (DetailId): Page_Load queries the product with
''' its company, the owner's company and member rows, and a paged list of the owner's other
''' products. The PageTag functions below then build HTML fragments from those open recordsets, and
''' Page_Loaded closes them all. Every tag method therefore reads recordsets that Page_Load opened
''' and positioned, so they only work between Page_Load and Page_Loaded.
''' </summary>
Public Class Products_detail
    Inherits TempletPage

    ''' <summary>
    ''' Single row for the requested product, joined to its owner's company; opened with a keyset
    ''' cursor and pessimistic lock so the hit counter can be written back through it.
    ''' </summary>
    Protected rslist As Recordset
    ''' <summary>
    ''' Full Aldano_Company row for the product owner, read-only; CompanyInfo and GetCompUrl read
    ''' it.
    ''' </summary>
    Protected rsc As Recordset
    ''' <summary>
    ''' Aldano_Member row for the product owner, read-only; supplies the contact fields shown in the
    ''' name card and company info.
    ''' </summary>
    Protected rsmm As Recordset
    ''' <summary>
    ''' The owner's other products, ordered newest id first and paged ten at a time; RecordList,
    ''' RecordCount and Pagination all read it.
    ''' </summary>
    Protected Strs As Recordset

    ''' <summary>
    ''' Untyped value returned by AppFun.GetMemberHabitus for the owner; CompanyLogo compares it
    ''' with 3 to decide whether to render anything.
    ''' </summary>
    Protected habitus
    ''' <summary>
    ''' Owner's user id copied from the product row; every later query and several links are keyed
    ''' on it.
    ''' </summary>
    Protected p_userid
    ''' <summary>
    ''' Runs all queries up front, in order: product row first, because p_userid from it drives the
    ''' three queries that follow.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rslist = New ADODB.Recordset()
        ' DetailId is concatenated straight into the WHERE clause. A left join is used, so a
        ' product whose owner has no company row still returns one row, with null company columns.
        rslist = DBMS.Execute("select P_name,P_pattern,P_smallPic,p_hits,P_BigClassID,p_smallclassID,P_from,P_Explain,P_pic,Aldano_Productscn.id,Aldano_Productscn.Isprice,Aldano_Productscn.P_Price,P_Userid,Aldano_Company.C_name,Aldano_Company.c_ceo,Aldano_Company.C_logo,Aldano_Company.C_cy,Aldano_Company.C_CreateTime from Aldano_Productscn left join Aldano_Company on(Aldano_Company.C_userid=Aldano_Productscn.P_userid) where Aldano_Productscn.id=" & DetailId, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        ' An unknown id yields an empty recordset. The connection is closed here because
        ' Response.End stops the request, so the field reads below never run on EOF.
        If rslist.EOF Then
            rslist.Close()
            DBMS.Close()
            Response.StatusCode = 404
            Response.End()
        End If

        ' Publishes the product's big and small class ids to the page template through
        ' SetVariable.
        SetVariable("BigClassId", rslist.Fields("P_BigClassID").Value)
        SetVariable("SmallClassId", rslist.Fields("p_smallclassID").Value)

        p_userid = rslist.Fields("p_userid").Value
        ' Increments the view counter on the locked row and saves it with Update. For example,
        ' p_hits 41 becomes 42, and that is the value written back.
        Dim hits = CLng(rslist.Fields("p_hits").Value)
        hits += 1
        rslist.Fields("p_hits").Value = hits
        rslist.Update()
        ' Looked up once here so CompanyLogo can test it without another call.
        habitus = AppFun.GetMemberHabitus(p_userid)

        ' Single quotes in the user id are doubled so the value stays inside the SQL string
        ' literal; for example ab'c is sent as ab''c.
        rsc = DBMS.Execute("select * from Aldano_Company where C_userid='" & Replace(p_userid, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        rsmm = DBMS.Execute("select * from Aldano_Member where M_userid='" & Replace(p_userid, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Dim sql
        ' Lists products of the same owner, including the current one if it matches the filter,
        ' with the company name and URL joined in for each.
        sql = "select P_name,P_from,P_smallPic,P_Explain,P_pic,Aldano_Productscn.id,Aldano_Company.C_name,Aldano_Company.id As C_id,Aldano_Company.C_url,Aldano_Company.C_mb from Aldano_Productscn left join Aldano_Company on(Aldano_Company.C_userid=Aldano_Productscn.P_userid) where p_userid='" & Replace(p_userid, "'", "''") & "'"
        ' Only rows with p_unit=1 or p_unitb=1, and with isprice=0, are listed.
        sql = sql & " and (p_unit=1 or p_unitb=1) and isprice=0"
        sql = sql & " order by Aldano_Productscn.id desc"
        Strs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' The page size must be set before AbsolutePage is assigned, because ADO derives PageCount
        ' and page boundaries from it.
        Strs.PageSize = 10
        ' AbsolutePage can't be set on an empty recordset, so paging is skipped when the owner has
        ' no listed products.
        If Not Strs.EOF Then
            Dim page As Integer
            ' A missing, non-numeric or non-positive page query value falls back to 1.
            If Not Integer.TryParse(Convert.ToString(Request("page")), page) OrElse page < 1 Then page = 1
            ' Clamps to the last page. With 23 records, PageCount is 3, so a request for page 7
            ' shows records 21 to 23.
            If page > Strs.PageCount Then page = Strs.PageCount
            Strs.AbsolutePage = page
        End If

        ' All four recordsets are handed to the base page's Recordsets collection after they are
        ' opened and positioned.
        Recordsets.Add(Strs)
        Recordsets.Add(rslist)
        Recordsets.Add(rsmm)
        Recordsets.Add(rsc)
    End Sub

    ''' <summary>
    ''' Builds the company business card: company name and CEO from rslist, phone, mobile, fax,
    ''' address, zip and contact from rsmm, a homepage link from GetCompUrl, and the logo or a
    ''' placeholder image. On Error Resume Next means any failing statement is skipped and building
    ''' continues. A missing member row, for example, drops just the rows that read rsmm, and the
    ''' partial table is still returned.
    ''' </summary>
    <PageTag("公司名片")> _
    Protected Function CompanyNameCard() As [String]
        On Error Resume Next
        Dim the_html
        the_html = ""
        the_html = the_html & vbNewLine & "<table style=""background-color:" & AppConst.SkinColor & "; width:480""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""background-color:#FFFFFF; height:250"" valign=""top""><table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:34; padding-left:10px;font-size:16px"" >" & rslist.Fields("C_name").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        ' The CEO line uses a skin image as its background, so its URL is built from the site URL
        ' and the skin path.
        the_html = the_html & vbNewLine & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/namecard_2.gif); height:27; padding-left:20px;font-size:16px;color:#FFFFFF"" >" & rslist.Fields("C_CEO").Value & "(总经理)</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:18""></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"
        the_html = the_html & vbNewLine & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:81; width:5"" valign=""top""><div align=""center""><img width=""5"" height=""1"" /></div></td>"
        the_html = the_html & vbNewLine & "<td valign=""top""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80""><div align=""center"">电　　话："
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">" & rsmm.Fields("M_tel").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80""><div align=""center"">移动电话："
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">" & rsmm.Fields("M_Combined").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80""><div align=""center"">传　　真："
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">" & rsmm.Fields("M_Fax").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80""><div align=""center"">地　　址："
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">" & rsmm.Fields("M_Adder").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80""><div align=""center"">邮　　编："
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">" & rsmm.Fields("M_Zipcode").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80"" align=""center"">联 系 人："
        the_html = the_html & vbNewLine & "</td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">" & rsmm.Fields("M_name").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:80""><div align=""center"">公司主页："
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:210"">"
        ' GetCompUrl(False) is passed here and for the logo link below, while CompanyInfo passes
        ' True for its details link.
        the_html = the_html & vbNewLine & "<a href=""" & GetCompUrl(False) & """ target=""_blank""><img src=""../images/namecard_3.gif"" width=""126"" height=""23"" border=""0"" /></a></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "<td style=""width:180"" valign=""middle"">"
        
        ' Null logo shows the shared no-picture image without a link. Otherwise the stored file
        ' name is HTML-encoded into a path under /company/Logo/ and wrapped in the homepage link.
        If AppFun.IsNull(rslist.Fields("C_logo").Value) = True Then
            the_html = the_html & vbNewLine & "<img src=""../images/Nopic.gif"" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 """ & " />"
        Else
            the_html = the_html & vbNewLine & "<a href=""" & GetCompUrl(False) & """><img src=""" & AppConst.SiteUrl & "/company/Logo/" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_logo").Value)) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 """ & " /></a></td>"
        End If
        
        the_html = the_html & vbNewLine & "<td style=""height:81; width:5"" valign=""top""><div align=""center""><img width=""5"" height=""1"" /></div></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"

        Return the_html
    End Function

    ''' <summary>
    ''' Shows the product's main picture from /upload/info/, linked to the same file in a new
    ''' window, with the product name as the link title.
    ''' </summary>
    <PageTag("大图片")> _
    Protected Function BigPicture() As [String]
        On Error Resume Next
        Dim the_html
        the_html = ""
        the_html = the_html & vbNewLine & "<table style=""background-color:#000000; width:420"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""background-color:#FFFFFF; height:350""><div align=""center""><a href=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("p_pic").Value & """ target=""_blank"" title=""" & rslist.Fields("P_name").Value & """>"
        ' The onload handler shrinks images wider than 420 pixels to 420 so they fit the 420-wide
        ' frame table; narrower images keep their size.
        the_html = the_html & vbNewLine & "<img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("p_pic").Value & """ name=""mainpic"" border=""0"" onload=""javascript:if(this.width>420){this.width=420}"" /></a></div></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"

        Return the_html
    End Function

    ''' <summary>
    ''' Wraps the product description in a single table cell; the text passes through
    ''' AppFun.OutputHtml before output.
    ''' </summary>
    <PageTag("详细信息")> _
    Protected Function InfoDetail() As [String]
        On Error Resume Next
        Dim the_html
        the_html = ""
        the_html = the_html & vbNewLine & "<table style=""width:96%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:25; padding-left:15px;padding-top:10px;font:'宋体';font-size:14px"">" & AppFun.OutputHtml(rslist.Fields("P_Explain").Value) & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:12""></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"

        Return the_html
    End Function

    ''' <summary>
    ''' Builds the company information panel from rsc, rsmm and rslist. The first two tbody sections
    ''' are emitted with DISPLAY: none, so only the third, the CEO and contact block, renders
    ''' visibly as sent. Errors are skipped statement by statement, as in CompanyNameCard.
    ''' </summary>
    <PageTag("公司信息")> _
    Protected Function CompanyInfo() As [String]
        On Error Resume Next
        Dim the_html = ""
        the_html = the_html & vbNewLine & "<table style=""width:100%; height:38"" class=""boardMain"" id=""mainTable"" cellspacing=""0"" cellpadding=""0"" border=""0"">"
        the_html = the_html & vbNewLine & "<tbody style=""DISPLAY: none"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td colspan=""2"" align=""center""><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""1"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:30%""><div align=""center""><strong>企业类型：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:70%"">" & rsc.Fields("C_cy").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td><div align=""center""><strong>经营模式：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsc.Fields("C_mode").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td><div align=""center""><strong>员工人数：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsc.Fields("C_peoplecount").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td><div align=""center""><strong>注册资金：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsc.Fields("C_RegFund").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td>&nbsp;</td>"
        the_html = the_html & vbNewLine & "<td><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:37%""><div align=""right""><img src=""../images/icon_point.gif"" width=""18"" height=""19"" /></div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:63%"">"
        ' GetCompUrl(True) produces the link to the company's detail page.
        the_html = the_html & vbNewLine & "<div align=""center""><a href=""" & GetCompUrl(True) & """ target=""_blank"">查看该公司详细资料</a></div></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</tbody>"
        the_html = the_html & vbNewLine & "<tbody style=""DISPLAY: none"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td align=""center"" class=""S lh15""><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""width:35%"" rowspan=""4"">&nbsp;</td>"
        the_html = the_html & vbNewLine & "<td style=""height:24"" colspan=""2""><strong>工商注册信息</strong>：</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24"" colspan=""2""><strong>"
        ' The member type name comes from AppFun.GetMemberTypeName of M_Habitus, and the year
        ' count comes from AppFun.YearDiff of M_time.
        the_html = the_html & vbNewLine & AppFun.GetMemberTypeName(rsmm.Fields("M_Habitus").Value) & "</strong>第" & AppFun.YearDiff(rsmm.Fields("M_time").Value) & "年</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24"" colspan=""2""><strong>证书及荣誉：</strong></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24; width:65%"" colspan=""2""><strong>会员评价总数：</strong></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</tbody>"
        the_html = the_html & vbNewLine & "<tbody>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td align=""center"" class=""S  lh13""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        ' The CEO row is emitted only when the company has a CEO value, so a null C_CEO removes
        ' that row entirely rather than showing an empty one.
        If AppFun.IsNull(rslist.Fields("C_CEO").Value) = False Then
            the_html = the_html & vbNewLine & "<tr>"
            the_html = the_html & vbNewLine & "<td style=""height:22; padding-left:15px "" colspan=""2""><b>" & rslist.Fields("C_CEO").Value & "</b>(总经理)</td>"
            the_html = the_html & vbNewLine & "</tr>"
        End If
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20; width:30%""><div align=""center""><strong>电　　话：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td style=""width:70%"">" & rsmm.Fields("M_tel").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20""><div align=""center""><strong>移动电话：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsmm.Fields("M_Combined").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20""><div align=""center""><strong>传　　真：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsmm.Fields("M_Fax").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20""><div align=""center""><strong>地　　址：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsmm.Fields("M_Adder").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20""><div align=""center""><strong>邮　　编：</strong></div></td>"
        the_html = the_html & vbNewLine & "<td>" & rsmm.Fields("M_Zipcode").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20"" align=""center""><strong>联 系 人：</strong></td>"
        the_html = the_html & vbNewLine & "<td>" & rsmm.Fields("M_name").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:20""><div align=""center""><B>公司主页：</b></div></td>"
        ' The href goes through SafeUrl, which may blank it, while the visible text is the raw
        ' stored URL, HTML-encoded. A rejected URL therefore still shows its text, behind an empty
        ' link.
        the_html = the_html & vbNewLine & "<td><a href=""" & SafeUrl(rsc.Fields("C_url").Value) & """ target=""_blank"">" & HttpUtility.HtmlEncode(Convert.ToString(rsc.Fields("C_url").Value)) & "</a></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</tbody>"
        the_html = the_html & vbNewLine & "</table>"

        Return the_html
    End Function

    ''' <summary>
    ''' Product summary block: name, optional model and origin, company, company type, creation
    ''' time, contact, a partner link and an inquiry button. There is no On Error here, so a failing
    ''' field read raises to the caller.
    ''' </summary>
    <PageTag("产品摘要")> _
    Protected Function InfoSummary() As [String]
        Dim the_html = ""
        the_html = the_html & vbNewLine & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24"" colspan=""2"" class=""Font14b"">产品名称：" & HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("P_name").Value)) & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        ' Model and origin rows are omitted entirely when their fields are null.
        If AppFun.IsNull(rslist.Fields("P_pattern").Value) = False Then the_html = the_html & vbNewLine & "<tr><td style=""height:12"" colspan=""2"">产品型号：" & HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("P_pattern").Value)) & "</td></tr>"
        If AppFun.IsNull(rslist.Fields("P_from").Value) = False Then the_html = the_html & vbNewLine & "<tr><td style=""height:12"" colspan=""2"">产品产地：" & HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("P_from").Value)) & "</td></tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24"">公&nbsp;&nbsp;&nbsp;&nbsp;司：" & HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_name").Value)) & "</td>"
        the_html = the_html & vbNewLine & "<td style=""width:150"" rowspan=""4""><div align=""center"">"
        ' Pulls in a script from the online-status include, keyed by the owner's user id.
        the_html = the_html & vbNewLine & "<script type=""Text/JavaScript"" src=""../Include/online_style1.aspx?Aseanec_userid=" & p_userid & """></script>"
        the_html = the_html & vbNewLine & "</div></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24"">公司性质：" & rslist.Fields("C_cy").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""height:24"">成立时间：" & rslist.Fields("C_CreateTime").Value & "</td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr>"
        ' The contact name is fetched through AppFun.GetMemberInfo by user id, not read from rsmm.
        the_html = the_html & vbNewLine & "<td style=""height:24"">联 系 人：" & AppFun.GetMemberInfo(p_userid, "M_name") & "&nbsp;&nbsp;&nbsp;"
        the_html = the_html & vbNewLine & "<img src=""../images/icon_tianjiasy.gif"" width=""13"" height=""12"" />&nbsp;"
        the_html = the_html & vbNewLine & "<a href=""../" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=" & p_userid & """>添加为商业伙伴</a></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "<tr><td><table style=""width:120""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        ' The inquiry button navigates to sendjx.aspx, passing the product id and the owner id
        ' taken from the current rslist row.
        the_html = the_html & vbNewLine & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/button_01.gif); height:28; padding-left:26px;font-size:14px;color:#FFFFFF;cursor:hand"" onclick=""location.href='sendjx.aspx?id=" & rslist.Fields("id").Value & "&strid=" & rslist.Fields("P_userid").Value & "'""><b>留 言 询 价</b></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"
        Return the_html
    End Function

    ''' <summary>
    ''' Thumbnail of the product's small picture, linked to the #big anchor on the same page. The
    ''' onload handler scales the longer side to 150 pixels: height when the image is taller than
    ''' wide, width otherwise.
    ''' </summary>
    <PageTag("缩略图")> _
    Protected Function SmallPicture() As [String]
        Dim the_html = ""
        the_html = the_html & vbNewLine & "<table style=""background-color:#CCCCCC; height:64; width:64"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
        the_html = the_html & vbNewLine & "<tr>"
        the_html = the_html & vbNewLine & "<td style=""background-color:#FFFFFF""><div align=""center""><a href=""#big""><img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("p_smallpic").Value & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=150}else{this.width=150}""></a></div></td>"
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"
        Return the_html
    End Function

    ''' <summary>
    ''' Reads the product's third-level class id; the SQL IsNull turns a null column into 0, so a
    ''' product without one yields 0.
    ''' </summary>
    Protected Overrides Function GetThreeClassId(ByVal detailId As Int32) As Int32
        Return DBMS.ExecScalar("select IsNull(P_ThreeClassId, 0) FROM Aldano_Productscn WHERE id=" & detailId)
    End Function

    ''' <summary>
    ''' Builds the company page URL from the member's habitus value, the company row id and the
    ''' member user id, using the current rows of rsmm and rsc. onlyDetail is passed through
    ''' unchanged.
    ''' </summary>
    Function GetCompUrl(ByVal onlyDetail)
        GetCompUrl = AppFun.GetCompanyUrl(rsmm.Fields("M_Habitus").Value, rsc.Fields("id").Value, rsmm.Fields("M_userid").Value, onlyDetail)
    End Function

    ''' <summary>
    ''' Blanks any value that starts with a scheme other than http or https, then attribute-encodes
    ''' the result. A colon counts as a scheme only when it comes before the first slash. So
    ''' javascript:x and abc:def become empty, while host/a:b and a plain host name with no colon
    ''' are kept as they are. Null becomes an empty string through Convert.ToString.
    ''' </summary>
    Private Function SafeUrl(ByVal url As Object) As String
        Dim s As String = Trim(Convert.ToString(url))
        Dim colon As Integer = s.IndexOf(":"c)
        Dim slash As Integer = s.IndexOf("/"c)
        If colon >= 0 AndAlso (slash < 0 OrElse colon < slash) AndAlso Not s.StartsWith("http:", StringComparison.OrdinalIgnoreCase) AndAlso Not s.StartsWith("https:", StringComparison.OrdinalIgnoreCase) Then s = ""
        Return HttpUtility.HtmlAttributeEncode(s)
    End Function

    ''' <summary>
    ''' Renders the company banner with logo and name only when habitus is greater than 3; otherwise
    ''' it returns an empty string. There is no On Error here, so read errors propagate.
    ''' </summary>
    <PageTag("企业LOGO")> _
    Protected Function CompanyLogo() As [String]
        Dim the_html As String = ""
        If habitus > 3 Then
            the_html = the_html & vbNewLine & "<table style=""background-color:" & AppConst.SkinColor & "; width:100%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            the_html = the_html & vbNewLine & "<tr>"
            the_html = the_html & vbNewLine & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/detail_banner.gif); background-color:" & AppConst.SkinColor & "; height:120""><table style=""width:98%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            the_html = the_html & vbNewLine & "<tr>"
            the_html = the_html & vbNewLine & "<td style=""height:91; width:25%"" align=""center"">"
            ' A null logo falls back to the placeholder image, whose alt text names the company;
            ' otherwise the encoded file name is served from /company/Logo/.
            If AppFun.IsNull(rslist.Fields("C_logo").Value) = True Then
                the_html = the_html & vbNewLine & "<img class='pic1' src=""../images/Nopic.gif"" border=""1"" width=""180""  alt=""" & rslist.Fields("C_name").Value & "还没有上传LOGO"" height=""60"" style=""border-color:#999999"" />"
            Else
                the_html = the_html & vbNewLine & "<img class='pic1' src=""" & AppConst.SiteUrl & "/company/Logo/" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rslist.Fields("C_logo").Value)) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999"" />"
            End If
            the_html = the_html & vbNewLine & "</td>"
            the_html = the_html & vbNewLine & "<td style=""width:50%""><span class='BigTitle'>" & rslist.Fields("C_name").Value & "</span></td>"
            the_html = the_html & vbNewLine & "<td style=""width:25%"">&nbsp;</td>"
            the_html = the_html & vbNewLine & "</tr>"
            the_html = the_html & vbNewLine & "</table></td>"
            the_html = the_html & vbNewLine & "</tr>"
            the_html = the_html & vbNewLine & "</table>"
        End If
        Return the_html
    End Function

    ''' <summary>
    ''' Lays out the current page of Strs as a two-column grid of thumbnail-plus-name cells, each
    ''' linked through AppFun.GetDetailUrl. The loop stops at PageSize or EOF, starting from the row
    ''' AbsolutePage selected in Page_Load. It advances Strs, so calling this a second time in one
    ''' request would find the cursor past the page.
    ''' </summary>
    <PageTag("记录列表")> _
    Protected Function RecordList() As [String]
        On Error Resume Next
        Dim the_html
        the_html = ""
        the_html = the_html & vbNewLine & "<table style=""width:98%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        the_html = the_html & vbNewLine & "<tr>"
        Dim i
        i = 1
        ' Stops after PageSize cells, so only one page is emitted. With 23 records on page 3, only
        ' the three remaining rows are rendered.
        Do While (Not Strs.EOF) And i <= Strs.PageSize
        
            the_html = the_html & vbNewLine & "<td style=""height:110; width:50%"">"
            the_html = the_html & vbNewLine & "<table style=""width:98%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            the_html = the_html & vbNewLine & "<tr>"
            the_html = the_html & vbNewLine & "<td style=""height:120"" align=""center"" valign=""top""><table style=""width:110"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            the_html = the_html & vbNewLine & "<tr>"
            the_html = the_html & vbNewLine & "<td style=""height:110"" align=""center""><table style=""background-color:#999999; height:100; width:100"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            the_html = the_html & vbNewLine & "<tr>"
            the_html = the_html & vbNewLine & "<td style=""background-color:#FFFFFF"">"
            the_html = the_html & vbNewLine & "<div align=""center""><a href=""" & AppFun.GetDetailUrl(Strs.Fields("id").Value, , , True) & """>"
            the_html = the_html & vbNewLine & "<img src=""" & AppConst.SiteUrl & "/upload/info/" & Strs.Fields("P_smallPic").Value & """ width=""98"" height=""98"" border=""0"" /></a></div></td>"
            the_html = the_html & vbNewLine & "</tr>"
            the_html = the_html & vbNewLine & "</table></td>"
            the_html = the_html & vbNewLine & "</tr>"
            the_html = the_html & vbNewLine & "</table>"
            the_html = the_html & vbNewLine & "<a href=""" & AppFun.GetDetailUrl(Strs.Fields("id").Value, , , True) & """ style=""font:12px;text-decoration: underline;color:#666666;"">" & Strs.Fields("P_name").Value & "</a></td>"
            the_html = the_html & vbNewLine & "</tr>"
            the_html = the_html & vbNewLine & "</table>"
            the_html = the_html & vbNewLine & "</td>"

            ' After every second cell the row is closed and a new one opened. For seven cells, the
            ' breaks follow cells 2, 4 and 6, and the last row holds one cell. With an even count,
            ' the row opened after the final cell is closed empty by the lines after the loop.
            If i Mod 2 = 0 Then
                the_html = the_html & vbNewLine & "</tr><tr>"
            End If
            
            i += 1
            Strs.MoveNext()
        Loop
        the_html = the_html & vbNewLine & "</tr>"
        the_html = the_html & vbNewLine & "</table>"

        Return the_html
    End Function

    ''' <summary>
    ''' Total rows in the owner's product list across all pages. The keyset cursor is what lets ADO
    ''' report a real count here.
    ''' </summary>
    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Int32
        Get
            Return Strs.RecordCount
        End Get
    End Property

    ''' <summary>
    ''' Pager markup from AppFun.ClientPagination, driven by Strs's page count, record count and
    ''' page size of 10.
    ''' </summary>
    <PageTag("分页")> _
    Protected Function Pagination() As [String]
        Return AppFun.ClientPagination(Strs.PageCount, Strs.RecordCount, Strs.PageSize, "共{0}页/{2}条", -1, False)
    End Function

    ''' <summary>
    ''' Closes the four recordsets Page_Load opened and then the connection, so recordsets are
    ''' released before DBMS. After this the fields are Nothing, so any tag method that reads them
    ''' has to run first.
    ''' </summary>
    Protected Sub Page_Loaded()
        rslist.Close()
        rslist = Nothing
        rsc.Close()
        rsc = Nothing
        rsmm.Close()
        rsmm = Nothing
        Strs.Close()
        Strs = Nothing
        DBMS.Close()
    End Sub

End Class
