Imports System.Web.UI
Imports solteTec.AppFun, solteTec.DBMS, solteTec.AppConst
''' <summary>
''' Registration page. Page_Load issues a check code and sends a posted registration to SaveData.
''' SaveData validates the input, rejects a login id or company name that already exists, and mails
''' the applicant through SendInformMail. It then inserts one member row and one company row and
''' redirects to the next registration page.
''' </summary>
Public Class user_rega
    Inherits SafePage
    ''' <summary>
    ''' Late-bound field that holds the code generated on the current load. It is Protected so the
    ''' page markup class, which derives from this one, can read it.
    ''' </summary>
    Protected RegCheckCode

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reseeds from the system timer on each load so Rnd does not replay the same sequence on
        ' every request.
        Randomize()
        ' Rnd returns a value in [0,1), so 99999*Rnd+11111 lies in [11111, 111110) and Int
        ' truncates it to 11111..111109. For example, Rnd 0.5 gives 61610.5, which is kept as
        ' 61610. The result can have five or six digits.
        RegCheckCode = Int(99999 * Rnd() + 11111)
        ' Overwritten on every load, including the postback that saves the registration. Only the
        ' code from the most recent load of this page stays in the session.
        Session("GetRegCode") = RegCheckCode
        Dim actionstr
        ' Request("action") looks through the query string, form, cookies and server variables in
        ' turn, so action=send works from the URL or from a form field. Trim drops surrounding
        ' spaces before the comparisons below.
        actionstr = Trim(Request("action"))

        ' The outside-submission check runs when either the form field send is "reg" or the action
        ' is "send". Or evaluates both sides.
        If Request.Form("send") = "reg" Or actionstr = "send" Then
            ' When CheckFromOuter returns true, the message is shown and Response.End stops the
            ' request, so SaveData below is never reached.
            If CheckFromOuter() Then
                ShowErrorMessage("禁止从外部提交数据！|")
                Response.End()
            End If
        End If
        ' Only action=send saves data. A post carrying only send=reg passes the check above and
        ' then just renders the page again.
        If actionstr = "send" Then Call SaveData()
    End Sub

    ''' <summary>
    ''' Writes one registration in a fixed order: required fields, duplicate login id, duplicate
    ''' company name, notice mail, member insert, company insert, redirect. Each rejection writes a
    ''' script that alerts and steps back one page in browser history, then ends the response, so a
    ''' later step runs only if every earlier check passed.
    ''' </summary>
    Sub SaveData()
        Dim J_z_Z_LoginId, J_z_Z_Company, J_z_Z_Email, J_z_Z_Habitus
        J_z_Z_LoginId = Request.Form("J_z_Z_LoginId")
        J_z_Z_Company = Request.Form("J_z_Z_Company")

        ' The login id is tested first, so when both fields are blank only the member-name alert
        ' appears. A field missing from the form compares equal to "" here as well.
        If J_z_Z_LoginId = "" Then
            Response.Write("<script>alert('会员名不能为空.');history.go(-1);</script>")
            Response.End()
        Else
            If J_z_Z_Company = "" Then
                Response.Write("<script>alert('公司名称不能为空.');history.go(-1);</script>")
                Response.End()
            End If
        End If
        Dim Con1, M_Type
        Dim rs As ADODB.Recordset '会员记录集
        ' Single quotes in the login id are doubled, so O'Brien becomes O''Brien inside the
        ' literal. The recordset is opened keyset with optimistic locking and stays open. When it
        ' finds no row, the same recordset takes the new member through AddNew further down.
        rs = Execute("select * from Asean_Member where M_userid='" & Replace(J_z_Z_LoginId, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Any returned row means the id is taken. What counts as a match is decided by the
        ' database's string comparison.
        If Not rs.EOF Then
            Response.Write("<script>alert('该会员名已被使用.');history.go(-1);</script>")
            Response.End()
        End If

        ' Same pattern for the company name. Con1 is late-bound, so its EOF, AddNew and field
        ' access resolve at run time. It stays open to receive the company insert.
        Con1 = Execute("select * from Asean_Company where C_name='" & Replace(J_z_Z_Company, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' The company name must be unique across all companies. Only C_name is compared, so the
        ' owning login id plays no part.
        If Not Con1.EOF Then
            Response.Write("<script>alert('该公司名称已被使用.');history.go(-1);</script>")
            Response.End()
        End If

        J_z_Z_Email = Request.Form("J_z_Z_Email")
        ' This form value is what ends up in the M_user column and in the redirect query.
        J_z_Z_Habitus = Request.Form("M_Habitus")
        ' When TrueMail is false, the submitted value is replaced by 3 whatever the form sent.
        If Not TrueMail Then J_z_Z_Habitus = 3

        ' The mail goes out before either row is written. If an insert below fails, the applicant
        ' has still received the message.
        SendInformMail()
        ' AddNew on the recordset opened by the login-id check. That query returned no rows, so
        ' the new member is the only row it holds.
        rs.AddNew()
        M_Type = 0
        ' M_Type is 0 when TrueMail is true and 3 otherwise.
        If Not TrueMail Then M_Type = 3
        ' The variables go into the columns crosswise: M_Habitus receives M_Type, and M_user
        ' receives the form's M_Habitus value, or 3 when TrueMail is false.
        rs.Fields("M_Habitus").Value = M_Type '会员身份--默认成人
        rs.Fields("M_user").Value = J_z_Z_Habitus '会员类型,普通会员
        rs.Fields("M_userid").Value = J_z_Z_LoginId '会员名
        ' The stored value is what MD5Encrypt returns for the submitted password together with the
        ' login id, not the raw password.
        rs.Fields("M_password").Value = MD5Encrypt(Request.Form("J_z_Z_Md5Password"), J_z_Z_LoginId)  '密码
        rs.Fields("M_name").Value = Request.Form("J_z_Z_FirstName") '姓名--公司+姓名
        rs.Fields("M_sex").Value = Request.Form("J_z_Z_Title") '性别
        rs.Fields("M_email").Value = Request.Form("J_z_Z_Email") 'E-mail'电邮
        ' Three parts joined by hyphens. Country 86, area 10 and number 12345678 give
        ' 86-10-12345678. Blank parts keep their separators, so an empty phone is stored as --.
        rs.Fields("M_tel").Value = Request.Form("J_z_Z_PhoneCountry") & "-" & Request.Form("J_z_Z_PhoneArea") & "-" & Request.Form("J_z_Z_PhoneNumber") '国家-地区号-座机
        ' The fax uses the same joining rule as the phone, including -- when all three parts are
        ' blank.
        rs.Fields("M_fax").Value = Request.Form("J_z_Z_FaxCountry") & "-" & Request.Form("J_z_Z_FaxArea") & "-" & Request.Form("J_z_Z_FaxNumber") '国家-地区号-传真
        rs.Fields("M_Combined").Value = Request.Form("J_z_Z_MobileNo") '手机
        rs.Fields("M_Country").Value = Request.Form("CountryListCN") '国家
        rs.Fields("M_Province").Value = Request.Form("provinceCN") '省
        rs.Fields("M_City").Value = Request.Form("capitalCN") '市
        rs.Fields("M_Citycn").Value = Request.Form("cityCN") '县
        rs.Fields("M_Adder").Value = Request.Form("J_z_Z_Address") '街道
        ' The security question is fixed text, and M_key on the next line copies the first-name
        ' field, so the user does not choose this pair on this form.
        rs.Fields("M_Question").Value = "你的公司名称"
        rs.Fields("M_key").Value = Request.Form("J_z_Z_FirstName")
        ' The mail flag, star level and online flag all start at zero for a new member. M_time
        ' takes the server clock.
        rs.Fields("M_Sendtome").Value = 0
        rs.Fields("M_Star").Value = 0
        rs.Fields("M_online").Value = 0
        rs.Fields("M_time").Value = Now() '注册时间
        ' Update commits the member row. Close and Nothing then release the recordset before the
        ' company row is written, so the two rows are saved by separate updates.
        rs.Update()
        rs.Close()
        rs = Nothing

        ' Con1 came from the company-name check and held no rows, so AddNew appends the single
        ' company row. C_userid links it to the member.
        Con1.AddNew()
        Con1("C_jobs").Value = Request.Form("J_z_Z_JobTitle") '职位
        Con1("C_cy").Value = Request.Form("J_z_Z_BizType") '行业 
        Con1("C_name").Value = J_z_Z_Company '公司名称
        ' The value is wrapped in commas so each id sits between delimiters. Category 12 is stored
        ' as ,12,. When the field is null, the fallback "0" passed to AppFun.IsNull gives ,0,.
        Con1("C_ProductsBClas").Value = "," & AppFun.IsNull(Request.Form("J_z_Z_CategoryId"), "0") & ","  '主营产品行业
        Con1("C_PurveyProducts").Value = Request.Form("J_z_Z_SaleKeywords") '主营产品
        Con1("C_BuyProducts").Value = Request.Form("J_z_Z_BuyKeywords") '采购产品
        Con1("C_userid").Value = J_z_Z_LoginId '登录名
        ' Fixed defaults for a new company: ,0, here, template page1, unit 3 and a starting hit
        ' count of 1.
        Con1("C_ProductsSClas").Value = ",0," '语言
        Con1("C_mb").Value = "page1" '模板
        Con1("C_unit").Value = 3  '浏览权限
        Con1("C_hits").Value = 1  '点击数默认为1 
        Con1.update()
        Con1.close()
        Con1 = Nothing
        ' SiteUrl and UserPath come from the imported modules. The query carries the habitus
        ' value, which is 3 whenever TrueMail is false, and the email as posted. Response.Redirect
        ' ends the current response, so nothing after it runs.
        Response.Redirect("" & SiteUrl & "/" & UserPath & "/Regb.aspx?strmd5=s4f5g8gff59g64k48t89g2&M_user=" & J_z_Z_Habitus & "&M_email=" & J_z_Z_Email & "")
    End Sub

    ''' <summary>
    ''' Sends a notice only when TrueMail is true. The form's M_Habitus picks one of three HTML
    ''' templates: "3" is a welcome with an email verification link, "6" confirms a SiteNameFW
    ''' application, and "11" confirms a gold supplier application. Any other value leaves subject
    ''' and body empty, and SendMail is still called with them.
    ''' </summary>
    Sub SendInformMail()
        ' The empty Then branch means nothing is built or sent when TrueMail is false, the same
        ' case in which SaveData forces the habitus to 3.
        If Not TrueMail Then
        Else
            Dim toAddress
            toAddress = Request.Form("J_z_Z_Email") '获得E-mail
            Dim subject, body
            Dim M_Habitus As String
            subject = ""
            body = ""
            ' Read straight from the form, not from SaveData's variable. This code runs only when
            ' TrueMail is true, and in that case SaveData keeps the form value too, so both agree.
            M_Habitus = Request.Form("M_Habitus")
            ' This is a plain string comparison, so " 3" or "03" does not match here and falls
            ' through to the later tests.
            If M_Habitus = "3" Then
                subject = "马上就成为" & SiteName & "会员,体验网上贸易的乐趣！"
                ' The body is built as one string by repeated concatenation. SiteName, SkinColor,
                ' SkinPath, SiteUrl and SiteLogo come from the imported modules.
                body = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312""><title>" & SiteName & "邮件系统</title>"
                body = body & "<style type=""text/css""><!--"
                body = body & "td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}"
                body = body & ".line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}"
                body = body & ".style4 {color: " & SkinColor & ";;font-weight: bold;}"
                body = body & ".style3 {font-size: 12px;color: " & SkinColor & "}"
                body = body & ".style7 {font-size: 12px}"
                body = body & "a.a:link {font-family: ""宋体"";color: #000000;text-decoration: none;}"
                body = body & "a.a:visited {font-family: ""宋体"";color: #000000;text-decoration: none;}"
                body = body & "a.a:hover {font-family: ""宋体"";color: #000000;text-decoration: underline;}"
                body = body & "--></style>"
                body = body & "</head><body>"
                ' The outer table is filled with SkinColor and has cell padding 1, which draws a
                ' one-pixel frame around the white inner table.
                body = body & "<table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & SkinColor & """>"
                body = body & "<tbody>"
                body = body & "<tr><td>"
                body = body & "<table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">"
                body = body & "<tbody>"
                body = body & "<tr>"
                ' A 4-pixel image column on the left and a 460-pixel content column make up the
                ' 464-pixel outer width.
                body = body & "<td vAlign=""top"" width=""4""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter1.gif"" width=""4""></td>"
                body = body & "<td  vAlign=""top"" width=""460""  rowSpan=""2"">"
                body = body & "<table height=""332"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">"
                body = body & "<tbody>"
                body = body & "<tr>"
                body = body & "<td width=""460"" align=""middle"" valign=""top"">"
                body = body & "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
                body = body & "<tr>"
                body = body & "<td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">"
                body = body & "<tbody>"
                body = body & "<tr>"
                body = body & "<td width=""43%"" rowSpan=""2"" align=""center""><a href=" & SiteUrl & " target=_blank><img src=" & SiteUrl & "/images/system/" & SiteLogo & " alt=""" & SiteName & """  border=0></a></td>"
                body = body & "<td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td width=""57%"" height=""30""><div align=""center"" class=""style7"">"
                body = body & "<div align=""left"">----" & SiteTitle & "</div>"
                body = body & "</div></td>"
                body = body & "</tr>"
                body = body & "</tbody>"
                body = body & "</table></td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=""392"" valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>"
                body = body & "<tr valign=""top"">"
                body = body & "<td colspan=2><hr size=""1"" noshade></td>"
                body = body & "</tr>"
                body = body & " <tr>"
                ' The greeting inserts the posted first-name field as it was submitted.
                body = body & "<td height=30 colspan=2 class=line>尊敬的" & Request.Form("J_z_Z_FirstName") & ":</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=30 colspan=2>&nbsp;&nbsp;&nbsp;&nbsp;恭喜您，您已经成功注册为" & SiteName & "免费会员!</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                ' Shows the posted login id, the same value SaveData stored in M_userid.
                body = body & "<td height=30 colspan=2><div align=""center""><span class=""style7"">会员登录名：</span><span class=""style3"">" & Request.Form("J_z_Z_LoginId") & "</span></div></td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=71 colspan=2><table width=""100%"" height=""56""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"" bgcolor=""#E6E6E6"">"
                body = body & "<tr>"
                ' ChrW(8220) and ChrW(8221) are the left and right curly double quotes around the
                ' button label.
                body = body & "<td height=""56"" bgcolor=""#FDFDFD""><div align=""center"" class=""style4"" style=""line-height:160%""> 请点击下面的" & ChrW(8220) & "立即验证" & ChrW(8221) & "按钮，验证您的邮箱是真实有效!<br>确保客户能够及时准确的与您联系!</div></td>"
                body = body & "</tr>"
                body = body & "</table></td>"
                body = body & "</tr>"
                body = body & "<tr>"
                ' The verification link passes the login id in L_n_user_id. The same URL is used
                ' here behind an image and again further down as a text link for mail clients that
                ' do not show the image.
                body = body & "<td height=30 colspan=2 class=line>&nbsp;&nbsp;&nbsp;&nbsp;请 <a href=""" & SiteUrl & "/" & UserPath & "/confirm_email.aspx?strmd5=00eb15fb31de14f7&L_n_user_id=" & Request.Form("J_z_Z_LoginId") & """ target=""blank""><img src=""" & SiteUrl & "/images/oke.jpg"" alt=""完成验证"" border=""0""></a> 完成验证，以便客户及时有效与您联系。</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=30 colspan=2 class=line>如果有任何疑问，欢迎给<a href=" & SiteUrl & "/Aboutme.aspx target=_blank>我们留言</a>,我们将尽快给您回复！</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=30 colspan=2 class=line>&nbsp;</td>"
                body = body & " </tr>"
                body = body & "<tr>"
                ' Text version of the verification link above, with the same target URL.
                body = body & "<td height=30 colspan=2 class=line><div align=""center"">如果以上按钮无法显示，请点此<strong><a href=""" & SiteUrl & "/" & UserPath & "/confirm_email.aspx?strmd5=00eb15fb31de14f7&L_n_user_id=" & Request.Form("J_z_Z_LoginId") & """ target=""_blank"">完成验证</a></strong> ！</div></td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=30 colspan=2 class=line>&nbsp;</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=30 colspan=2 class=line><div align=left>&nbsp;&nbsp;&nbsp;&nbsp;完成确认后，您就可以：</div></td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td width=21% height=30 class=line><div align=right><img src=" & SiteUrl & "/" & SkinPath & "/gojump01.gif></div></td>"
                ' The jumpurl parameter names the member page to open after User_system_index;
                ' here it is the company edit page.
                body = body & "<td width=79% height=""30"" class=line>&nbsp;<A href=" & SiteUrl & "/" & UserPath & "/User_system_index.aspx?jumpurl=user_company_modi.aspx target=_blank><FONT color=" & SkinColor & ">补充公司信息</FONT></A>：加入" & SiteName & "企业大全！</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=30><div align=right><img src=" & SiteUrl & "/" & SkinPath & "/gojump01.gif></div></td>"
                body = body & "<td height=30>&nbsp;<A href=" & SiteUrl & "/" & UserPath & "/user_info_add.aspx target=_blank><FONT color=" & SkinColor & ">发布供求信息</FONT></A>：宣传您的产品，让买家<font color=""#FF5C00""><b>盯上您</b></font>!</td>"
                body = body & "</tr>"
                body = body & "</table>"
                body = body & "<table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
                body = body & "<tr>"
                body = body & "<td height=""26"" valign=""bottom""><hr size=""1"" noshade></td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td height=""35""><div align=""center"" class=""style7"">"
                body = body & "<div align=""left"">服务热线:" & SiteTel & "<br> " & SiteTitle & "<br>"
                body = body & "</div>"
                body = body & "</div></td>"
                body = body & "</tr><tr>"
                body = body & "<td height=""25""><div align=""right""><span class=""style7""><a href=""" & SiteUrl & """ target=""_blank"" class=""a"">关注你的生意，请登录" & SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>"
                body = body & "</tr></table></td>"
                body = body & "</tr><tr>"
                body = body & "<td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">"
                body = body & "<tbody>"
                body = body & "<tr>"
                body = body & "<td vAlign=""bottom"" height=""2""><img height=""4"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter2.gif"" width=""243""></td>"
                body = body & "</tr>"
                body = body & "</tbody>"
                body = body & " </table></td>"
                body = body & "</tr>"
                body = body & "</table>"
                body = body & "</td>"
                ' A narrow SkinColor column 18 pixels wide closes the right edge of the letter
                ' frame.
                body = body & "<td vAlign=""top"" width=""18"" bgColor=""" & SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
                body = body & "<tr>"
                body = body & "<td height=""58"">&nbsp;</td>"
                body = body & "</tr>"
                body = body & "<tr>"
                body = body & "<td><img src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter3.gif"" ></td>"
                body = body & "</tr>"
                body = body & "</table></td>"
                body = body & "</tr></tbody></table>"
                body = body & "</td></tr>"
                body = body & " <tr>"
                body = body & "<td vAlign=""bottom"" height=""2""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter.gif"" width=""4""></td>"
                body = body & "</tr></tbody></table>"
                body = body & "</td></tr></tbody></table>"
                body = body & "</body></html>"
            Else
                ' This branch is reached only when the value is not "3". It uses the same frame as
                ' the welcome letter but has no verification link. Instead, it says customer
                ' service will phone the applicant.
                If M_Habitus = "6" Then
                    subject = "您在" & SiteName & "申请的" & SiteNameFW & "会员提交成功！"
                    body = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312""><title>" & SiteName & "邮件系统</title>"
                    body = body & "<style type=""text/css""><!--"
                    body = body & "td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}"
                    body = body & ".line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}"
                    body = body & ".style3 {font-size: 12px;color: " & SkinColor & "}"
                    body = body & ".style7 {font-size: 12px}"
                    body = body & "a.a:link {font-family: ""宋体"";color: #000000;text-decoration: none;}"
                    body = body & "a.a:visited {font-family: ""宋体"";color: #000000;text-decoration: none;}"
                    body = body & "a.a:hover {font-family: ""宋体"";color: #000000;text-decoration: underline;}"
                    body = body & ".style8 {color: #999999;font-size: 12px}-->"
                    body = body & "</style>"
                    body = body & "</head><body>"
                    body = body & "<table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & SkinColor & """>"
                    body = body & "<tbody><tr><td>"
                    body = body & "<table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">"
                    body = body & "<tbody><tr><td vAlign=""top"" width=""4""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter1.gif"" width=""4""></td>"
                    body = body & "<td  vAlign=""top"" width=""460""  rowSpan=""2"">"
                    body = body & "<table height=""332"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">"
                    body = body & "<tbody>"
                    body = body & "<tr><td width=""460"" align=""middle"" valign=""top"">"
                    body = body & "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
                    body = body & "<tr><td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">"
                    body = body & "<tbody><tr><td width=""43%"" rowSpan=""2"" align=""center""><a href=" & SiteUrl & " target=_blank><img src=" & SiteUrl & "/images/system/" & SiteLogo & " alt=""" & SiteName & """ border=0></a></td>"
                    body = body & "<td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>"
                    body = body & "</tr><tr><td width=""57%"" height=""30""><div align=""center"" class=""style7"">"
                    body = body & "<div align=""left"">----" & SiteTitle & "</div>"
                    body = body & "</div></td></tr></tbody></table></td></tr><tr>"
                    body = body & "<td height=""326"" valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>"
                    body = body & "<tr valign=""top"">"
                    body = body & "<td width=""100%""><hr size=""1"" noshade></td>"
                    ' The same greeting as the welcome letter, built from the posted first name.
                    body = body & "</tr><tr><td height=30 class=line>尊敬的" & Request.Form("J_z_Z_FirstName") & ":</td></tr><tr>"
                    body = body & "<td height=30><div align=left>&nbsp;&nbsp;&nbsp;&nbsp;恭喜您，您在" & SiteName & "申请注册的" & SiteNameFW & "已经提交成功，<br>"
                    body = body & "</div></td></tr><tr>"
                    body = body & "<td height=30 class=line>我们的客服会在第一时间与您电话联系，指导您加入" & SiteNameFW & "。</td>"
                    body = body & "</tr><tr><td height=30 class=line>"
                    ' Repeats the login id so the applicant can recognise the account the staff
                    ' will call about.
                    body = body & "<div align=""center""><span class=""style7"">会员登录名：</span><span class=""style3"">" & Request.Form("J_z_Z_LoginId") & " </span></div></td>"
                    body = body & "</tr><tr>"
                    body = body & "<td height=30 class=""line"" >&nbsp;&nbsp;&nbsp;" & SiteNameFW & "会员优先享受发布产品信息、供求信息等，让买家一</td>"
                    body = body & "</tr><tr>"
                    body = body & "<td height=30 class=""line"">眼<font color=""ff6600"">盯上您!</font> 每一条信息均有" & SiteNameFW & "会员专用标志，独有诚信保</td>"
                    body = body & "</tr><tr><td height=30 class=""line"">证，提高交易成功率！</td>"
                    body = body & "</tr><tr>"
                    body = body & "<td height=30 class=line><div align=""center"">如果有任何疑问，欢迎给<a href=" & SiteUrl & "/Aboutme.aspx target=_blank>我们留言</a>,我们将尽快给您回复！</div></td>"
                    body = body & "</tr></table>"
                    body = body & "<table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
                    body = body & "<tr><td height=""23"" valign=""bottom""><hr size=""1"" noshade></td>"
                    body = body & "</tr><tr><td height=""35""><div align=""center"" class=""style7"">"
                    ' Unlike the other two templates, this phone line has no hotline label before
                    ' SiteTel.
                    body = body & "<div align=""left"">" & SiteTel & "<br> "
                    body = body & "" & SiteTitle & "<br>"
                    body = body & "</div></div></td></tr><tr>"
                    body = body & "<td height=""25""><div align=""right""><span class=""style7""><a href=""" & SiteUrl & """ target=""_blank"" class=""a"">" & SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>"
                    body = body & "</tr></table></td></tr><tr>"
                    body = body & "<td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">"
                    body = body & "<tbody><tr>"
                    body = body & "<td vAlign=""bottom"" height=""2""><img height=""4"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter2.gif"" width=""243""></td>"
                    body = body & "</tr></tbody></table></td></tr></table></td>"
                    body = body & "<td vAlign=""top"" width=""18"" bgColor=""" & SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
                    body = body & "<tr><td height=""64"">&nbsp;</td></tr>"
                    body = body & "<tr>"
                    body = body & "<td><img src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter3.gif"" ></td>"
                    body = body & "</tr> </table></td></tr></tbody></table></td></tr><tr>"
                    body = body & "<td vAlign=""bottom"" height=""2""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter.gif"" width=""4""></td>"
                    body = body & "</tr></tbody></table></td></tr></tbody></table>"
                    body = body & "</body></html>"
                Else
                    ' The gold supplier letter is reached only when the value is neither "3" nor
                    ' "6". Its frame and flow match the "6" letter, with fixed gold supplier
                    ' wording and a labelled hotline.
                    If M_Habitus = "11" Then
                        subject = "您在" & SiteName & "申请的金牌供应商提交成功！"
                        body = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312""><title>" & SiteName & "邮件系统</title>"
                        body = body & "<style type=""text/css""><!--"
                        body = body & "td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}"
                        body = body & ".line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}"
                        body = body & ".style3 {font-size: 12px;color: " & SkinColor & "}"
                        body = body & ".style7 {font-size: 12px}"
                        body = body & "a.a:link {font-family: ""宋体"";color: #000000;text-decoration: none;}"
                        body = body & "a.a:visited {font-family: ""宋体"";color: #000000;text-decoration: none;}"
                        body = body & "a.a:hover {font-family: ""宋体"";color: #000000;text-decoration: underline;}"
                        body = body & ".style8 {color: #999999;font-size: 12px}-->"
                        body = body & "</style>"
                        body = body & "</head><body>"
                        body = body & "<table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & SkinColor & """>"
                        body = body & "<tbody><tr><td>"
                        body = body & "<table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">"
                        body = body & "<tbody><tr><td vAlign=""top"" width=""4""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter1.gif"" width=""4""></td>"
                        body = body & "<td  vAlign=""top"" width=""460""  rowSpan=""2"">"
                        body = body & "<table height=""332"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">"
                        body = body & "<tbody>"
                        body = body & "<tr><td width=""460"" align=""middle"" valign=""top"">"
                        body = body & "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
                        body = body & "<tr><td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">"
                        body = body & "<tbody><tr><td width=""43%"" rowSpan=""2"" align=""center""><a href=" & SiteUrl & " target=_blank><img src=" & SiteUrl & "/images/system/" & SiteLogo & " alt=""" & SiteName & """ border=0></a></td>"
                        body = body & "<td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>"
                        body = body & "</tr><tr><td width=""57%"" height=""30""><div align=""center"" class=""style7"">"
                        body = body & "<div align=""left"">----" & SiteTitle & "</div>"
                        body = body & "</div></td></tr></tbody></table></td></tr><tr>"
                        body = body & "<td height=""326"" valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>"
                        body = body & "<tr valign=""top"">"
                        body = body & "<td width=""100%""><hr size=""1"" noshade></td>"
                        body = body & "</tr><tr><td height=30 class=line>尊敬的" & Request.Form("J_z_Z_FirstName") & ":</td></tr><tr>"
                        body = body & "<td height=30><div align=left>&nbsp;&nbsp;&nbsp;&nbsp;恭喜您，您在" & SiteName & "申请注册的金牌供应商已经提交成功，<br>"
                        body = body & "</div></td></tr><tr>"
                        body = body & "<td height=30 class=line>我们的客服会在第一时间与您电话联系，指导您加入金牌供应商。</td>"
                        body = body & "</tr><tr><td height=30 class=line>"
                        body = body & "<div align=""center""><span class=""style7"">会员登录名：</span><span class=""style3"">" & Request.Form("J_z_Z_LoginId") & " </span></div></td>"
                        body = body & "</tr><tr>"
                        ' The curly quotes from ChrW(8220) and ChrW(8221) wrap the gold supplier
                        ' title in this line and the next.
                        body = body & "<td height=30 class=""line"" >&nbsp;&nbsp;&nbsp;" & ChrW(8220) & "金牌供应商" & ChrW(8221) & "会员优先享受发布产品信息、供求信息等，让买</td>"
                        body = body & "</tr><tr>"
                        body = body & "<td height=30 class=""line"">家一眼<font color=""ff6600"">盯上您!</font> 每一条信息均有" & ChrW(8220) & "金牌供应商" & ChrW(8221) & "会员专用标志，独有</td>"
                        body = body & "</tr><tr><td height=30 class=""line"">诚信保证，提高交易成功率！</td>"
                        body = body & "</tr><tr>"
                        body = body & "<td height=30 class=line><div align=""center"">如果有任何疑问，欢迎给<a href=" & SiteUrl & "/Aboutme.aspx target=_blank>我们留言</a>,我们将尽快给您回复！</div></td>"
                        body = body & "</tr></table>"
                        body = body & "<table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
                        body = body & "<tr><td height=""23"" valign=""bottom""><hr size=""1"" noshade></td>"
                        body = body & "</tr><tr><td height=""35""><div align=""center"" class=""style7"">"
                        body = body & "<div align=""left"">服务热线:" & SiteTel & "<br> "
                        body = body & "" & SiteTitle & "<br>"
                        body = body & "</div></div></td></tr><tr>"
                        body = body & "<td height=""25""><div align=""right""><span class=""style7""><a href=""" & SiteUrl & """ target=""_blank"" class=""a"">关注你的生意，请登录" & SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>"
                        body = body & "</tr></table></td></tr><tr>"
                        body = body & "<td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">"
                        body = body & "<tbody><tr>"
                        body = body & "<td vAlign=""bottom"" height=""2""><img height=""4"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter2.gif"" width=""243""></td>"
                        body = body & "</tr></tbody></table></td></tr></table></td>"
                        body = body & "<td vAlign=""top"" width=""18"" bgColor=""" & SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
                        body = body & "<tr><td height=""64"">&nbsp;</td></tr>"
                        body = body & "<tr>"
                        body = body & "<td><img src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter3.gif"" ></td>"
                        body = body & "</tr> </table></td></tr></tbody></table></td></tr><tr>"
                        body = body & "<td vAlign=""bottom"" height=""2""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter.gif"" width=""4""></td>"
                        body = body & "</tr></tbody></table></td></tr></tbody></table>"
                        body = body & "</body></html>"
                    End If
                End If
            End If
            ' Runs for every TrueMail case after the If chain, even when M_Habitus matched none of
            ' "3", "6" or "11" and both strings are still empty.
            Call SendMail(toAddress, subject, body)
        End If
    End Sub

    ''' <summary>
    ''' Calls Close with no arguments. It has no Handles clause and nothing in this class calls it,
    ''' so it runs only when other code invokes it.
    ''' </summary>
    Protected Sub Page_Loaded()
        Close()
    End Sub
End Class
