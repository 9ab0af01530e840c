Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB
Imports System.Web.Caching

Public Class shopping_detail
    Inherits TempletPage
    ''' <summary>
    ''' Product row for DetailId joined with its company; it feeds most tag functions and the hit
    ''' counter.
    ''' </summary>
    Protected rslist As ADODB.Recordset
    ''' <summary>
    ''' Company row of the product's owner, read by CompanyInfo and GetCompUrl.
    ''' </summary>
    Protected rsc As ADODB.Recordset
    ''' <summary>
    ''' Member row of the product's owner: contact fields, level and registration time.
    ''' </summary>
    Protected rsmm As ADODB.Recordset
    ''' <summary>
    ''' Paged list of the same owner's products, read by RecordList, RecordCount and Pagination.
    ''' </summary>
    Protected Strs As ADODB.Recordset
    ''' <summary>
    ''' Owner's member level from GetMemberHabitus; CompanyLogo renders only when it exceeds 3.
    ''' </summary>
    Protected habitus

    ''' <summary>
    ''' Owner user id taken from the product row; every owner-based query below is keyed on it.
    ''' </summary>
    Protected p_userid



    ''' <summary>
    ''' Loads the product row first, because its P_Userid drives the company, member and list
    ''' queries. A missing product stops with 404 before any of those queries run.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        rslist = New ADODB.Recordset()
        ' The left join keeps the product even when its owner has no company row, in which case
        ' the C_ columns are null. A keyset cursor with pessimistic locking is used because p_hits
        ' is written back below.
        rslist = DBMS.Execute("select P_name,P_pattern,P_smallPic,p_hits,P_BigClassID,p_smallclassID,P_from,P_Explain,P_pic,Asean_Productscn.id,Asean_Productscn.Isprice,Asean_Productscn.P_Price,P_Userid,Asean_Company.C_name,Asean_Company.c_ceo,Asean_Company.C_logo,Asean_Company.C_cy,Asean_Company.C_CreateTime from Asean_Productscn left join Asean_Company on(Asean_Company.C_userid=Asean_Productscn.P_userid) where Asean_Productscn.id=" & DetailId, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        ' For an unknown id the recordset is closed and the response ends with status 404, so no
        ' template output follows.
        If rslist.EOF Then
            rslist.Close()
            Response.StatusCode = 404
            Response.End()
        End If
        ' The product's big and small class ids are handed to SetVariable under the names
        ' BigClassId and SmallClassId.
        SetVariable("BigClassId", rslist.Fields("P_BigClassID").Value)
        SetVariable("SmallClassId", rslist.Fields("p_smallclassID").Value)

        p_userid = rslist.Fields("p_userid").Value

        ' Each view adds one to p_hits and saves it at once, e.g. 41 becomes 42; p_hits must hold
        ' a number, because CLng of a DB null throws.
        Dim hits As Object = CLng(rslist.Fields("p_hits").Value)
        hits = hits + 1
        rslist.Fields("p_hits").Value = hits
        rslist.Update()

        habitus = GetMemberHabitus(p_userid)

        ' Both owner lookups double single quotes in the id so it stays inside the SQL literal,
        ' and they open read-only because the rows are only displayed.
        rsc = DBMS.Execute("select * from Asean_Company where C_userid='" & Replace(p_userid, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        rsmm = DBMS.Execute("select * from Asean_Member where M_userid='" & Replace(p_userid, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Lists the owner's products with isprice=1 and p_unit or p_unitb equal to 1, newest id
        ' first; the product on display is included too.
        Dim sql = "select P_name,P_from,P_smallPic,P_Explain,P_pic,Asean_Productscn.id,Asean_Company.C_name,Asean_Company.id As C_id,Asean_Company.C_url,Asean_Company.C_mb from Asean_Productscn left join Asean_Company on(Asean_Company.C_userid=Asean_Productscn.P_userid) where p_userid='" & Replace(p_userid, "'", "''") & "'"
        sql &= " and (p_unit=1 or p_unitb=1) and isprice=1"
        sql &= " order by Asean_Productscn.id desc"

        Strs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        ' Ten products per list page. Page selection is skipped on an empty result, where
        ' PageCount is 0 and the clamp would ask for page 0.
        Strs.PageSize = 10
        If Strs.EOF = False Then
            Dim page As Integer
            ' A missing, non-numeric or below-1 page becomes 1, and a page past the end becomes
            ' the last, e.g. 25 products give PageCount 3, so page=7 shows page 3.
            If Not Integer.TryParse(Convert.ToString(Request("page")), page) OrElse page < 1 Then page = 1
            If page > Strs.PageCount Then page = Strs.PageCount
            Strs.AbsolutePage = page
        End If

        ' All four recordsets go into the inherited Recordsets collection only after Strs has been
        ' positioned.
        Recordsets.Add(Strs)
        Recordsets.Add(rslist)
        Recordsets.Add(rsmm)
        Recordsets.Add(rsc)
    End Sub

    ''' <summary>
    ''' Banner with the company logo and name; member levels of 3 or less get an empty string.
    ''' </summary>
    <PageTag("企业LOGO")> _
    Protected Function CompanyLogo() As String
        ' With On Error Resume Next, a statement that throws (such as a field read on a missing
        ' row) is skipped and the following lines still append, so the result can be partial
        ' instead of failing. The same holds for every tag function below that uses it.
        On Error Resume Next
        CompanyLogo = ""
        If habitus > 3 Then
            CompanyLogo = CompanyLogo & vbNewLine & "<table style=""background-color:" & SkinColor & "; width:100%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            CompanyLogo = CompanyLogo & vbNewLine & "<tr>"
            CompanyLogo = CompanyLogo & vbNewLine & "<td style=""background-image:url(" & SiteUrl & "/" & SkinPath & "/detail_banner.gif); background-color:" & SkinColor & "; height:120""><table style=""width:98%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            CompanyLogo = CompanyLogo & vbNewLine & "<tr>"
            CompanyLogo = CompanyLogo & vbNewLine & "<td style=""height:91; width:25%"" align=""center"">"
            ' A missing logo shows Nopic.gif with alt text built from the company name; otherwise
            ' the file is served from company/Logo under SiteUrl.
            If IsNull(rslist.Fields("C_logo").Value) Then
                CompanyLogo = CompanyLogo & vbNewLine & "<img class='pic1' src=""../images/Nopic.gif"" border=""1"" width=""180""  alt=""" & HtmlText(rslist.Fields("C_name").Value) & "还没有上传LOGO"" height=""60"" style=""border-color:#999999"" />"
            Else
                ' The stored logo file name is HTML-encoded before it goes into the src attribute.
                CompanyLogo = CompanyLogo & vbNewLine & "<img class='pic1' src=""" & SiteUrl & "/company/Logo/" & HtmlText(rslist.Fields("C_logo").Value) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999"" />"
            End If
            CompanyLogo = CompanyLogo & vbNewLine & "</td>"
            CompanyLogo = CompanyLogo & vbNewLine & "<td style=""width:50%""><span class='BigTitle'>" & HtmlText(rslist.Fields("C_name").Value) & "</span></td>"
            CompanyLogo = CompanyLogo & vbNewLine & "<td style=""width:25%"">&nbsp;</td>"
            CompanyLogo = CompanyLogo & vbNewLine & "</tr>"
            CompanyLogo = CompanyLogo & vbNewLine & "</table></td>"
            CompanyLogo = CompanyLogo & vbNewLine & "</tr>"
            CompanyLogo = CompanyLogo & vbNewLine & "</table>"
        End If
    End Function

    ''' <summary>
    ''' Business-card block: company name and CEO from rslist, contact details from rsmm, a homepage
    ''' button and the logo on the right.
    ''' </summary>
    <PageTag("公司名片")> _
    Protected Function CompanyNameCard() As String
        On Error Resume Next
        CompanyNameCard = ""
        CompanyNameCard = CompanyNameCard & vbNewLine & "<table style=""background-color:" & SkinColor & "; width:480""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""background-color:#FFFFFF; height:250"" valign=""top""><table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""height:34; padding-left:10px;font-size:16px"" >" & HtmlText(rslist.Fields("C_name").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"

        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""background-image:url(" & SiteUrl & "/" & SkinPath & "/namecard_2.gif); height:27; padding-left:20px;font-size:16px;color:#FFFFFF"" >" & HtmlText(rslist.Fields("C_CEO").Value) & "(总经理)</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""height:18""></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</table>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""height:81; width:5"" valign=""top""><div align=""center""><img width=""5"" height=""1"" /></div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td valign=""top""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80""><div align=""center"">电　　话：</div></td>"
        ' HtmlText turns a null contact field into an empty cell instead of an error.
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">" & HtmlText(rsmm.Fields("M_tel").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80""><div align=""center"">移动电话：</div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">" & HtmlText(rsmm.Fields("M_Combined").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80""><div align=""center"">传　　真：</div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">" & HtmlText(rsmm.Fields("M_Fax").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80""><div align=""center"">地　　址：</div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">" & HtmlText(rsmm.Fields("M_Adder").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80""><div align=""center"">邮　　编：</div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">" & HtmlText(rsmm.Fields("M_Zipcode").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80"" align=""center"">联 系 人：</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">" & HtmlText(rsmm.Fields("M_name").Value) & "</td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:80""><div align=""center"">公司主页：</div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:210"">"
        ' The name card passes False to GetCompUrl for both the homepage button and the logo link;
        ' CompanyInfo passes True.
        CompanyNameCard = CompanyNameCard & vbNewLine & "<a href=""" & GetCompUrl(False) & """ target=""_blank""><img src=""../images/namecard_3.gif"" width=""126"" height=""23"" border=""0"" /></a></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</table></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""width:180"" valign=""middle"">"
        ' The logo becomes a link to the company page only when it exists; the placeholder image
        ' is not clickable.
        If IsNull(rslist.Fields("C_logo").Value) Then
            CompanyNameCard = CompanyNameCard & vbNewLine & "<img src=""../images/Nopic.gif"" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 "" /></td>"
        Else
            CompanyNameCard = CompanyNameCard & vbNewLine & "<a href=""" & GetCompUrl(False) & """><img src=""" & SiteUrl & "/company/Logo/" & HtmlText(rslist.Fields("C_logo").Value) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 "" /></a></td>"
        End If
        CompanyNameCard = CompanyNameCard & vbNewLine & "<td style=""height:81; width:5"" valign=""top""><div align=""center""><img width=""5"" height=""1"" /></div></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</table></td>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</tr>"
        CompanyNameCard = CompanyNameCard & vbNewLine & "</table>"
    End Function

    ''' <summary>
    ''' Full-size product image from p_pic, linked to itself in a new window, with the product name
    ''' as its title.
    ''' </summary>
    <PageTag("大图片")> _
    Protected Function BigPicture() As String
        On Error Resume Next
        BigPicture = ""
        BigPicture = BigPicture & vbNewLine & "<table style=""background-color:#000000; width:420"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
        BigPicture = BigPicture & vbNewLine & "<tr>"
        BigPicture = BigPicture & vbNewLine & "<td style=""background-color:#FFFFFF; height:350""><div align=""center""><a href=""" & SiteUrl & "/upload/info/" & HtmlText(rslist.Fields("p_pic").Value) & """ target=""_blank"" title=""" & HtmlText(rslist.Fields("P_name").Value) & """>"
        ' On load the browser shrinks images wider than 420 pixels to 420, matching the table
        ' width; smaller images keep their size.
        BigPicture = BigPicture & vbNewLine & "<img src=""" & SiteUrl & "/upload/info/" & HtmlText(rslist.Fields("p_pic").Value) & """ name=""mainpic"" border=""0"" onload=""javascript:if(this.width>420){this.width=420}""></a></div></td>"
        BigPicture = BigPicture & vbNewLine & "</tr>"
        BigPicture = BigPicture & vbNewLine & "</table>"
    End Function

    <PageTag("详细信息")> _
    Protected Function InfoDetail() As String
        On Error Resume Next
        InfoDetail = ""
        InfoDetail = InfoDetail & vbNewLine & "<table style=""width:96%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        InfoDetail = InfoDetail & vbNewLine & "<tr>"
        ' P_Explain goes through OutputHtml rather than HtmlText, so the description is inserted
        ' as whatever markup OutputHtml returns instead of being entity-encoded.
        InfoDetail = InfoDetail & vbNewLine & "<td style=""height:25; padding-left:15px;padding-top:10px;font:'宋体';font-size:14px"">" & OutputHtml(rslist.Fields("P_Explain").Value) & "</td>"
        InfoDetail = InfoDetail & vbNewLine & "</tr>"
        InfoDetail = InfoDetail & vbNewLine & "<tr>"
        InfoDetail = InfoDetail & vbNewLine & "<td style=""height:12""></td>"
        InfoDetail = InfoDetail & vbNewLine & "</tr>"
        InfoDetail = InfoDetail & vbNewLine & "</table>"
    End Function

    ''' <summary>
    ''' Company panel made of three table bodies. The first two are written with display:none, so
    ''' only the third, with the CEO and contact details, is visible as sent.
    ''' </summary>
    <PageTag("公司信息")> _
    Protected Function CompanyInfo() As String
        On Error Resume Next
        CompanyInfo = ""
        CompanyInfo = CompanyInfo & vbNewLine & "<table style=""width:100%; height:38"" class=""boardMain"" id=""mainTable"" cellspacing=""0"" cellpadding=""0"" border=""0"">"
        ' The first hidden body holds company type, business mode, staff count, registered capital
        ' and a link from GetCompUrl(True).
        CompanyInfo = CompanyInfo & vbNewLine & "<tbody style=""DISPLAY: none"">"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td colspan=""2"" align=""center""><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""1"">"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""width:30%""><div align=""center""><strong>企业类型：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""width:70%"">" & HtmlText(rsc.Fields("C_cy").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td><div align=""center""><strong>经营模式：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsc.Fields("C_mode").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td><div align=""center""><strong>员工人数：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsc.Fields("C_peoplecount").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td><div align=""center""><strong>注册资金：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsc.Fields("C_RegFund").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>&nbsp;</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""width:37%""><div align=""right""><img src=""../images/icon_point.gif"" width=""18"" height=""19"" /></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""width:63%"">"
        CompanyInfo = CompanyInfo & vbNewLine & "<div align=""center""><a href=""" & GetCompUrl(True) & """ target=""_blank"">查看该公司详细资料</a></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</table></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</table></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tbody>"
        ' The second hidden body holds the registration heading, member type with membership year,
        ' and the honours and rating labels without values.
        CompanyInfo = CompanyInfo & vbNewLine & "<tbody style=""DISPLAY: none"">"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td align=""center"" class=""S lh15""><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""width:35%"" rowspan=""4"">&nbsp;</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:24"" colspan=""2""><strong>工商注册信息</strong>：</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:24"" colspan=""2""><strong>"
        ' The member type name comes from GetMemberTypeName of M_Habitus, and the year number
        ' comes from YearDiff of M_time.
        CompanyInfo = CompanyInfo & vbNewLine & GetMemberTypeName(rsmm.Fields("M_Habitus").Value) & "</strong>第" & YearDiff(rsmm.Fields("M_time").Value) & "年</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:24"" colspan=""2""><strong>证书及荣誉：</strong></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:24; width:65%"" colspan=""2""><strong>会员评价总数：</strong></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</table></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tbody>"
        ' The visible body comes last: an optional CEO line, then phone, mobile, fax, address,
        ' postcode, contact and homepage.
        CompanyInfo = CompanyInfo & vbNewLine & "<tbody>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td align=""center"" class=""S  lh13""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        ' The CEO row is left out when C_CEO is null.
        If Not IsNull(rslist.Fields("C_CEO").Value) Then
            CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
            CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:22; padding-left:15px "" colspan=""2""><b>" & HtmlText(rslist.Fields("C_CEO").Value) & "</b>(总经理)</td>"
            CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        End If
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20; width:30%""><div align=""center""><strong>电　　话：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""width:70%"">" & HtmlText(rsmm.Fields("M_tel").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20""><div align=""center""><strong>移动电话：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsmm.Fields("M_Combined").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20""><div align=""center""><strong>传　　真：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsmm.Fields("M_Fax").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20""><div align=""center""><strong>地　　址：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsmm.Fields("M_Adder").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20""><div align=""center""><strong>邮　　编：</strong></div></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsmm.Fields("M_Zipcode").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20"" align=""center""><strong>联 系 人：</strong></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td>" & HtmlText(rsmm.Fields("M_name").Value) & "</td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "<td style=""height:20""><div align=""center""><B>公司主页：</b></div></td>"
        ' SafeHref builds the link target, while the visible text is the stored C_url,
        ' HTML-encoded unchanged.
        CompanyInfo = CompanyInfo & vbNewLine & "<td><a href=""" & SafeHref(rsc.Fields("C_url").Value) & """ target=""_blank"">" & HtmlText(rsc.Fields("C_url").Value) & "</a></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</table></td>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tr>"
        CompanyInfo = CompanyInfo & vbNewLine & "</tbody>"
        CompanyInfo = CompanyInfo & vbNewLine & "</table>"
    End Function

    ''' <summary>
    ''' Summary block: name, price in yuan, order and favourite buttons, optional model and origin
    ''' rows, and company facts beside an online-status script.
    ''' </summary>
    <PageTag("信息摘要")> _
    Protected Function InfoSummary() As String
        On Error Resume Next
        InfoSummary = ""
        InfoSummary = InfoSummary & vbNewLine & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:24"" colspan=""2"" class=""Font14b"">产品名称：" & HtmlText(rslist.Fields("P_name").Value) & "</td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:24"" colspan=""2"" class=""bottomline""><span class=""ClassTitle14""><font face=""Verdana, Arial, Helvetica, sans-serif"">产品价格：" & HtmlText(rslist.Fields("P_price").Value) & "元</font></span></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:42"" colspan=""2"" class=""bottomline""><table style=""width:250"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""width:50%""><table style=""width:120""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        ' The order button navigates to shoppingform.aspx with this product's id.
        InfoSummary = InfoSummary & vbNewLine & "<td style=""background-image:url(" & SiteUrl & "/" & SkinPath & "/button_01.gif); height:28; padding-left:26px;font-size:14px;color:#FFFFFF;cursor:hand"" onclick=""location.href='shoppingform.aspx?id=" & rslist.Fields("id").Value & "'""><b>在 线 订 购</b></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "</table></td>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""width:50%""><table style=""width:120""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        ' The favourite button sends the product id, F_type=3, send=add and this detail page's
        ' address as url to user_favorite_info.aspx in the member area.
        InfoSummary = InfoSummary & vbNewLine & "<td style=""background-image:url(" & SiteUrl & "/" & SkinPath & "/button_01.gif); height:28; padding-left:26px;font-size:14px;color:#FFFFFF;cursor:hand"" onclick=""location.href='../" & UserPath & "/user_favorite_info.aspx?F_id=" & rslist.Fields("id").Value & "&F_type=3&send=add&url=" & SiteUrl & "/Shopping/detail.aspx?id=" & rslist.Fields("id").Value & "'""><b>加 入 收 藏</b></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "</table></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "</table></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        ' The model and origin rows are left out when their fields are null.
        If Not IsNull(rslist.Fields("P_pattern").Value) Then
            InfoSummary = InfoSummary & vbNewLine & "<tr><td style=""height:12"" colspan=""2"" class=""Uline"">产品型号：" & HtmlText(rslist.Fields("P_pattern").Value) & "</td></tr>"
        End If
        If Not IsNull(rslist.Fields("P_from").Value) Then
            InfoSummary = InfoSummary & vbNewLine & "<tr><td style=""height:12"" colspan=""2"" class=""Uline"">产品产地：" & HtmlText(rslist.Fields("P_from").Value) & "</td></tr>"
        End If
        InfoSummary = InfoSummary & vbNewLine & "<tr>"

        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:24"" class=""Uline"">公&nbsp;&nbsp;&nbsp;&nbsp;司：" & HtmlText(rslist.Fields("C_name").Value) & "</td>"
        ' rowspan=4 lets this cell span the company, company-nature, founding-date and contact
        ' rows that follow.
        InfoSummary = InfoSummary & vbNewLine & "<td style=""width:150"" rowspan=""4"" class=""Uline""><div align=""center"">"
        ' Loads online_style1.aspx as a script, with the owner's HTML-encoded id as
        ' Dallerio_userid.
        InfoSummary = InfoSummary & vbNewLine & "<script type=""Text/JavaScript"" src=""../Include/online_style1.aspx?Dallerio_userid=" & HtmlText(p_userid) & """></script>"
        InfoSummary = InfoSummary & vbNewLine & "</div></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"

        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:24"" class=""Uline"">公司性质：" & HtmlText(rslist.Fields("C_cy").Value) & "</td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:24"" class=""Uline"">成立时间：" & HtmlText(rslist.Fields("C_CreateTime").Value) & "</td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "<tr>"
        ' The contact name comes from a separate GetMemberInfo lookup for p_userid rather than
        ' from rsmm.
        InfoSummary = InfoSummary & vbNewLine & "<td style=""height:24"" class=""Uline"">联 系 人：" & HtmlText(GetMemberInfo(p_userid, "M_name")) & "&nbsp;&nbsp;&nbsp;"
        InfoSummary = InfoSummary & vbNewLine & "<img src=""../images/icon_tianjiasy.gif"" width=""13"" height=""12"" />&nbsp;"
        ' Links to user_Friend_add.aspx with the owner's id as F_Userid, passed as the jumpurl of
        ' User_system_index.aspx.
        InfoSummary = InfoSummary & vbNewLine & "<a href=""../" & UserPath & "/User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=" & HtmlText(p_userid) & """>添加为商业伙伴</a></td>"
        InfoSummary = InfoSummary & vbNewLine & "</tr>"
        InfoSummary = InfoSummary & vbNewLine & "</table>"
    End Function

    ''' <summary>
    ''' Product thumbnail inside a 64-pixel frame that links to the #big anchor.
    ''' </summary>
    <PageTag("缩略图")> _
    Protected Function SmallPicture() As String
        On Error Resume Next
        SmallPicture = ""
        SmallPicture = SmallPicture & vbNewLine & "<table style=""background-color:#CCCCCC; height:64; width:64"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
        SmallPicture = SmallPicture & vbNewLine & "<tr>"

        ' On load the longer side is set to 150: an image taller than it is wide gets height 150,
        ' and any other image gets width 150.
        SmallPicture = SmallPicture & vbNewLine & "<td style=""background-color:#FFFFFF""><div align=""center""><a href=""#big""><img src=""" & SiteUrl & "/upload/info/" & HtmlText(rslist.Fields("p_smallpic").Value) & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=150}else{this.width=150}""></a></div></td>"
        SmallPicture = SmallPicture & vbNewLine & "</tr>"
        SmallPicture = SmallPicture & vbNewLine & "</table>"
    End Function

    ''' <summary>
    ''' Two-column grid of the owner's products for the current list page.
    ''' </summary>
    <PageTag("记录列表")> _
    Protected Function RecordList() As String
        On Error Resume Next
        Dim i
        RecordList = ""
        RecordList = RecordList & vbNewLine & "<table style=""width:98%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        RecordList = RecordList & vbNewLine & "<tr>"
        i = 1

        ' Starts where Page_Load positioned Strs and stops at the end of data or after PageSize
        ' (10) items. The cursor is left moved on, so a second call would continue from where this
        ' one stopped.
        Do While Not Strs.EOF AndAlso i <= Strs.PageSize
            RecordList = RecordList & vbNewLine & "<td style=""height:110; width:50%"">"

            RecordList = RecordList & vbNewLine & "<table style=""width:98%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            RecordList = RecordList & vbNewLine & "<tr>"
            RecordList = RecordList & vbNewLine & "<td style=""height:120"" align=""center"" valign=""top""><table style=""width:110"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            RecordList = RecordList & vbNewLine & "<tr>"
            RecordList = RecordList & vbNewLine & "<td style=""height:110"" align=""center""><table style=""background-color:#999999; height:100; width:100"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            RecordList = RecordList & vbNewLine & "<tr>"
            RecordList = RecordList & vbNewLine & "<td style=""background-color:#FFFFFF"">"
            ' Both the image and the name link to GetDetailUrl for the listed product's id.
            RecordList = RecordList & vbNewLine & "<div align=""center""><a href=""" & GetDetailUrl(Strs.Fields("id").Value, Nothing, Nothing, True) & """>"
            RecordList = RecordList & vbNewLine & "<img src=""" & SiteUrl & "/upload/info/" & HtmlText(Strs.Fields("P_smallPic").Value) & """ width=""98"" height=""98"" border=""0"" /></a></div></td>"
            RecordList = RecordList & vbNewLine & "</tr>"
            RecordList = RecordList & vbNewLine & "</table></td>"
            RecordList = RecordList & vbNewLine & "</tr>"
            RecordList = RecordList & vbNewLine & "</table>"

            RecordList = RecordList & vbNewLine & "<a href=""" & GetDetailUrl(Strs.Fields("id").Value, Nothing, Nothing, True) & """ style=""font:12px;text-decoration: underline;color:#666666;"">" & HtmlText(Strs.Fields("P_name").Value) & "</a></td>"
            RecordList = RecordList & vbNewLine & "</tr>"
            RecordList = RecordList & vbNewLine & "</table>"
            RecordList = RecordList & vbNewLine & "</td>"
            ' A row break follows every second item; with three items, the break after the second
            ' puts the third alone in a new row.
            If i Mod 2 = 0 Then
                RecordList = RecordList & vbNewLine & "</tr><tr>"
            End If

            i = i + 1

            Strs.MoveNext()
        Loop
        ' Closes whatever row is open after the loop; after an even item count this is the row
        ' opened by the last break, which has no cells.
        RecordList = RecordList & vbNewLine & "</tr>"
        RecordList = RecordList & vbNewLine & "</table>"
    End Function

    ''' <summary>
    ''' Total rows in the list result across all pages, not only the current page.
    ''' </summary>
    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            Return Strs.RecordCount
        End Get
    End Property

    ''' <summary>
    ''' Pager text from ClientPagination, given the list's page count, total rows, page size and the
    ''' format string.
    ''' </summary>
    <PageTag("分页")> _
    Protected Function Pagination() As String
        Pagination = ClientPagination(Strs.PageCount, Strs.RecordCount, Strs.PageSize, "共{0}页/{2}条", -1, False)
    End Function

    ''' <summary>
    ''' Third-level class id for a detail id; the SQL IsNull turns a null P_ThreeClassId into 0.
    ''' </summary>
    Protected Overrides Function GetThreeClassId(ByVal detailId As Integer) As Integer
        Return DBMS.ExecScalar("select IsNull(P_ThreeClassId, 0) FROM Asean_Productscn WHERE id=" & detailId)
    End Function

    ''' <summary>
    ''' Encoding helper for every field shown as text: Nothing and DB null give an empty string, and
    ''' anything else is converted to a string and HTML-encoded.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    Private Function SafeHref(ByVal value As Object) As String
        Dim url As String = Convert.ToString(value).Trim()
        If url = "" OrElse url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse url.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then Return HtmlText(url)
        Return HtmlText("http://" & url)
    End Function

    ''' <summary>
    ''' Company page address from GetCompanyUrl, given the owner's member level, company row id and
    ''' user id, with onlyDetail passed through; rsc and rsmm must both be on a row.
    ''' </summary>
    Function GetCompUrl(ByVal onlyDetail)
        GetCompUrl = GetCompanyUrl(rsmm.Fields("M_Habitus").Value, _
        rsc.Fields("id").Value, _
        rsmm.Fields("M_userid").Value, _
        onlyDetail)
    End Function

    ''' <summary>
    ''' Closes the four recordsets opened in Page_Load, then the connection.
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
