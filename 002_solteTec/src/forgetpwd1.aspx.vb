Imports System.Web.UI.WebControls


''' <summary>
''' First step of a password reset. Page_Load checks that the posted login name exists. With action
''' "getpwd", pwd then loads the member named by the posted strid, compares the stored email with
''' the posted one, and mails a reset link to getpwd.aspx that carries the id and a token.
''' </summary>
Public Class forgetpwd1
    Inherits ClientPage
    ''' <summary>
    ''' Untyped fields. rs holds the Page_Load lookup and stays open until Page_Loaded closes it.
    ''' </summary>
    Protected M_userid, rs

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        M_userid = Request.Form("M_userid")
        ' Single quotes are doubled so that the login name stays inside the SQL string literal.
        Dim sqlstr = "select M_userid,M_Question,id,M_email from Asean_Member where M_userid='" & Replace(M_userid, "'", "''") & "'"
        rs = DBMS.Execute(sqlstr)
        ' An unknown login name shows an alert and sends the browser back. Response.End stops the
        ' page here, so the action below never runs for it.
        If rs.eof Then
            Response.Write("<script language=""javascript"">alert(""您输入的会员登录名有错误,请返回!"");history.go(-1)</script>")
            Response.End()
        End If
        ' Request("action") searches the combined query string, form, cookie and server-variable
        ' collections. Only "getpwd" does anything; any other value ends the page after the
        ' lookup.
        Select Case Request("action")
            Case "getpwd"
                pwd()
        End Select
    End Sub
    Sub pwd()
        Dim id, email
        ' The member is picked by the posted strid, not by the M_userid that Page_Load looked up.
        id = Trim(Request.Form("strid"))
        email = Request.Form("M_email")
        ' Val reads leading digits, so "12abc" gives 12, and empty or non-numeric text gives 0.
        ' This local rs shadows the field, so the Page_Load recordset is left for Page_Loaded to
        ' close.
        Dim rs = DBMS.Execute("select id,M_email,M_Password,M_userid,M_name from Asean_Member where id=" & Val(id))
        If String.Compare(rs("M_email").Value, email, True) = 0 Then
            Dim m_pwdurl, m_email, m_title, m_msg,m_pwdurl1
            m_pwdurl = AppConst.SiteUrl & "/getpwd.aspx?id="
            ' The token is MD5Encrypt of the stored M_Password, keyed by the id; the "" & prefix
            ' turns a null value into text. getpwd recomputes the same value from the current
            ' M_Password and compares it. Once the password is changed the token stops matching,
            ' which is why the mail says the link works once. For id 42 the link is
            ' getpwd.aspx?id=42&session=<token>.
            m_pwdurl1 = m_pwdurl & rs("id").Value & "&session=" & AppFun.MD5Encrypt("" & rs("M_Password").Value, rs("id").Value)
            m_email = rs("M_Email").Value
            m_title = "您在" & AppConst.SiteName & "会员登录名和密码! "

            ' The mail body is one HTML string built piece by piece. Skin colour, images, logo,
            ' title, phone and links come from AppConst.
            m_msg = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">"
            m_msg &= "<title>" & AppConst.SiteName & "邮件系统</title>"
            m_msg &= "<style type=""text/css""><!--"
            m_msg &= "td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}"
            m_msg &= ".line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}"
            m_msg &= ".style3 {font-size: 12px;color: " & AppConst.SkinColor & "}"
            m_msg &= ".style7 {font-size: 12px}"
            m_msg &= "a.a:link {font-family: ""宋体"";color: #000000;text-decoration: none;}"
            m_msg &= "a.a:visited {font-family: ""宋体"";color: #000000;text-decoration: none;}"
            m_msg &= "a.a:hover {font-family: ""宋体"";color: #000000;text-decoration: underline;}"
            m_msg &= ".style8 {color: #999999;font-size: 12px}"
            m_msg &= "-->"
            m_msg &= "</style>"
            m_msg &= "</head>"
            m_msg &= "<body>"
            m_msg &= "<table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & AppConst.SkinColor & """>"
            m_msg &= "<tbody>"
            m_msg &= "<tr>"
            m_msg &= "<td>"
            m_msg &= "<table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">"
            m_msg &= "<tbody>"
            m_msg &= "<tr>"
            m_msg &= "<td vAlign=""top"" width=""4""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter1.gif"" width=""4""></td>"
            m_msg &= "<td  vAlign=""top"" width=""460""  rowSpan=""2"">"
            m_msg &= "<table height=""332"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">"
            m_msg &= "<tbody>"
            m_msg &= "<tr>"
            m_msg &= "<td width=""460"" align=""middle"" valign=""top"">"
            m_msg &= "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            m_msg &= "<tr>"
            m_msg &= "<td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">"
            m_msg &= "<tbody>"
            m_msg &= "<tr>"
            m_msg &= "<td width=""43%"" rowSpan=""2"" align=""center""><a href=" & AppConst.SiteUrl & " target=_blank><img src=" & AppConst.SiteUrl & "/images/system/" & AppConst.SiteLogo & " alt=""" & AppConst.SiteName & """  width=169 height=59 border=0></a></td>"
            m_msg &= "<td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>"
            m_msg &= "</tr>"
            m_msg &= "<tr>"
            m_msg &= "<td width=""57%"" height=""30""><div align=""center"" class=""style7"">"
            m_msg &= "<div align=""left"">----" & AppConst.SiteTitle & " </div>"
            m_msg &= "</div></td></tr></tbody></table></td></tr><tr>"
            m_msg &= "<td height=""392"" valign=""top"">"
            m_msg &= "<table width=96% border=0 align=center cellpadding=0 cellspacing=0>"
            m_msg &= "<tr valign=""top"">"
            m_msg &= "<td width=""100%"">&nbsp;</td>"
            m_msg &= "</tr><tr>"
            ' The member's M_name is placed into the greeting and the body text as stored.
            m_msg &= "<td height=30 class=line>尊敬的" & rs("M_name").Value & ":</td></tr><tr>"
            m_msg &= "<td height=30><div align=left>&nbsp;&nbsp; 根据您提交的请求，本邮件将引导您重新设置" & rs("M_name").Value & "的用户密码。<br><br>"
            m_msg &= "</div></td></tr><tr>"
            ' The reset link is given twice: here as a clickable anchor, and again below as plain
            ' text to copy.
            m_msg &= "<td height=30 class=line>如果您确认本次" & ChrW(&H201C) & "重新设置密码" & ChrW(&H201D) & "的请求是您自己提交的，<a href=""" & m_pwdurl1 & """>请点这里完成重设操作</a>（本链接仅一次有效）。<br><br></td>"
            m_msg &= "</tr><tr>"
            m_msg &= "<td height=30 class=line> 如果上面的链接无法点击，您也可以复制以下链接，粘贴到您浏览器的地址栏内，然后按" & ChrW(&H201C) & "回车" & ChrW(&H201D) & "键打开重设机密问题页面设置新的机密问题和答案：<br>" & m_pwdurl1 & "<br><br></td>"
            m_msg &= "</tr><tr>"
            m_msg &= "<td height=30 class=line><div align=""center"">如果有任何疑问，欢迎给<a href=" & AppConst.SiteUrl & "/Aboutme.aspx target=_blank>我们留言</a>,我们将尽快给您回复！</div></td>"
            m_msg &= "</tr></table>"

            m_msg &= "<table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            m_msg &= "<tr>"
            m_msg &= "<td height=""75"" valign=""bottom""><hr size=""1"" noshade></td>"
            m_msg &= "</tr>"
            m_msg &= "<tr>"
            m_msg &= "<td height=""35""><div align=""center"" class=""style7"">"
            m_msg &= "<div align=""left"">服务热线:" & AppConst.SiteTel & "<br>" & AppConst.SiteTitle & "<br></div>"
            m_msg &= "</div></td>"
            m_msg &= "</tr>"
            m_msg &= "<tr>"
            m_msg &= "<td height=""25""><div align=""right""><span class=""style7""><a href=""" & AppConst.SiteUrl & """ target=""_blank"" class=""a"">" & AppConst.SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>"
            m_msg &= "</tr></table></td></tr><tr>"
            m_msg &= "<td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">"
            m_msg &= "<tbody>"
            m_msg &= "<tr>"
            m_msg &= "<td vAlign=""bottom"" height=""2""><img height=""4"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter2.gif"" width=""243""></td>"
            m_msg &= "</tr>"
            m_msg &= "</tbody>"
            m_msg &= "</table></td>"
            m_msg &= "</tr></table>"
            m_msg &= "</td>"
            m_msg &= "<td vAlign=""top"" width=""18"" bgColor=""" & AppConst.SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            m_msg &= "<tr><td height=""58"">&nbsp;</td></tr><tr>"
            m_msg &= "<td><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter3.gif"" ></td>"
            m_msg &= "</tr></table></td></tr></tbody></table></td></tr><tr>"
            m_msg &= "<td vAlign=""bottom"" height=""2""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter.gif"" width=""4""></td>"
            m_msg &= "</tr>"
            m_msg &= "</tbody>"
            m_msg &= "</table></td></tr></tbody></table></body></html>"
            ' The mail goes to the stored address, not the posted one, although the two compared
            ' equal ignoring case.
            AppFun.SendMail(m_email, m_title, m_msg)
            ' After sending, the alert names the stored address and the browser goes to
            ' index.html.
            Response.Write("<script language=""javascript"">alert(""您提交的重设密码已受理，相关信息已发送至" & rs("M_email").Value & "邮箱，请查看邮件后按照提示完成操作！"");location.href=""index.html""</script>")
        Else
            ' On a mismatch nothing is sent and the browser returns to the form.
            Response.Write("<script language=""javascript"">alert(""您输入的邮箱地址有误的，请重新输入！"");history.go(-1);</script>")
        End If
        ' This closes only the local recordset from pwd.
        rs.close()
    End Sub
    ''' <summary>
    ''' Closes the field recordset from Page_Load and then the DBMS connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
