Imports System
Imports System.Web
Imports System.Data.SqlTypes
Imports ADODB
Public Class Products_sendjx_msg
    Inherits ChannelPage
    ''' <summary>
    ''' Handles the inquiry form post. It looks up the product owner's email, builds an HTML inquiry
    ''' mail from the posted fields, and sends it. It then stores a copy of the inquiry in
    ''' Asean_xunjia. The email address, the product id and the title must all be non-empty before
    ''' anything is sent or stored.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The nested subquery goes from the product id to its P_userid, and from there to the
        ' member's M_email. The id is passed separately for the "?" placeholder. Val turns the
        ' posted text into a number: "12abc" gives 12, and a missing or non-numeric value gives 0.
        ' When no product or member matches, the recordset is at EOF.
        Dim owner As Recordset = DBMS.ExecCommand("select M_email from Asean_Member where M_userid=(select P_userid from Asean_Productscn where id=?)", Val(Request.Form("id")))
        ' An empty string here stands for "no recipient found". The guard before sending relies on
        ' that to refuse the request. Concatenating with "" makes the field value a string.
        Dim toemail As Object = If(owner.EOF, "", "" & owner("M_email").Value)
        ' The lookup recordset is closed at once, because only the email is needed. The DBMS
        ' connection itself stays open for the insert further down.
        owner.Close()
        ' The posted fields stay as Object values. They are compared, HTML-encoded and stored
        ' below without further conversion. Several form names differ from the variable names:
        ' M_tel feeds tel, M_adder feeds add, "object" feeds content and "from" feeds fromemail.
        Dim toname As Object = Request.Form("toname")
        Dim fromname As Object = Request.Form("fromname")
        Dim tel As Object = Request.Form("M_tel")
        Dim add As Object = Request.Form("M_adder")
        Dim subject As Object = "我对贵公司发布的" & Request.Form("title") & "很感兴趣！"
        Dim title As Object = Request.Form("title")
        Dim id As Object = Request.Form("id")
        ' puid and userid are taken from the form as posted and are written to the userid and
        ' M_userid columns. The owner lookup above uses only id.
        Dim puid As Object = Request.Form("puid")
        Dim userid As Object = Request.Form("M_userid")

        Dim content As Object = Request.Form("object")
        Dim fromemail As Object = Request.Form("from")


        Dim body As Object
        ' The mail body is built by appending to one Object variable, one line at a time. Each
        ' line ends with vbCrLf so the HTML source keeps its line breaks. The markup is assembled
        ' before the validity check below, so it is built even for requests that are rejected.
        body = "<html>" & vbCrLf
        body = body & "<head>" & vbCrLf
        ' The meta tag declares gb2312 as the charset to the mail client reading the Chinese text.
        body = body & "<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & vbCrLf
        body = body & "<title>" & AppConst.SiteName & "邮件系统</title>" & vbCrLf
        body = body & "<!--广告提交成功-->" & vbCrLf
        body = body & " <style type=""text/css"">" & vbCrLf


        ' Wrapping the rules in HTML comment markers keeps clients that ignore style blocks from
        ' showing the CSS as text.
        body = body & " <!--" & vbCrLf
        body = body & " td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}" & vbCrLf
        body = body & " .line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}" & vbCrLf
        body = body & " .style3 {font-size: 12px;color: #CC0000}" & vbCrLf
        body = body & ".style7 {font-size: 12px}" & vbCrLf
        body = body & "a.a:link {" & vbCrLf
        body = body & "	font-family: ""宋体"";" & vbCrLf
        body = body & "	color: #000000;" & vbCrLf
        body = body & "	text-decoration: none;" & vbCrLf
        body = body & "}" & vbCrLf
        body = body & "a.a:visited {" & vbCrLf
        body = body & "	font-family: ""宋体"";" & vbCrLf
        body = body & "	color: #000000;" & vbCrLf
        body = body & "	text-decoration: none;" & vbCrLf
        body = body & "}" & vbCrLf
        body = body & "a.a:hover {" & vbCrLf
        body = body & "	font-family: ""宋体"";" & vbCrLf
        body = body & "	color: #000000;" & vbCrLf
        body = body & "	text-decoration: underline;" & vbCrLf
        body = body & "}" & vbCrLf
        body = body & ".style8 {color: #999999;font-size: 12px}" & vbCrLf
        body = body & "-->" & vbCrLf
        body = body & " </style>" & vbCrLf
        body = body & "</head>" & vbCrLf
        body = body & "<body>" & vbCrLf
        ' The outer table has cellPadding 1 and the SkinColor background. This draws a one-pixel
        ' coloured frame around the white inner table.
        body = body & "  <table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & AppConst.SkinColor & """>" & vbCrLf
        body = body & "    <tbody>" & vbCrLf
        body = body & "      <tr>" & vbCrLf
        body = body & "        <td>" & vbCrLf
        body = body & "          <table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">" & vbCrLf
        body = body & "            <tbody>" & vbCrLf
        body = body & "              <tr>" & vbCrLf
        ' The 4-pixel-wide left column holds two 159-pixel images, one here at the top and one in
        ' the second row. The content cell next to it uses rowSpan 2 so it runs beside both.
        body = body & "                <td vAlign=""top"" width=""4""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter1.gif"" width=""4""></td>" & vbCrLf
        body = body & "                <td  vAlign=""top"" width=""460""  rowSpan=""2"">" & vbCrLf
        body = body & "                  <table height=""298"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">" & vbCrLf
        body = body & "                    <tbody>" & vbCrLf
        body = body & "                      <tr>" & vbCrLf
        body = body & "                        <td width=""460"" height=""298"" align=""middle"" valign=""top"">" & vbCrLf
        body = body & "                          <table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf
        body = body & "                            <tr>" & vbCrLf
        body = body & "                              <td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">" & vbCrLf
        body = body & "                                <tbody>" & vbCrLf
        body = body & "                                  <tr>" & vbCrLf
        ' The logo links to the site root. Its path is SiteUrl plus /images/system/ plus the
        ' SiteLogo file name.
        body = body & "                                    <td width=""43%"" rowSpan=""2"" align=""center""><a href=""" & AppConst.SiteUrl & """ target=_blank><img src=" & AppConst.SiteUrl & "/images/system/" & AppConst.SiteLogo & " alt=""" & AppConst.SiteUrl & """ border=0></a></td>" & vbCrLf
        body = body & "                                    <td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>" & vbCrLf
        body = body & "                                  </tr>" & vbCrLf
        body = body & "                                  <tr>" & vbCrLf
        body = body & "                                    <td width=""57%"" height=""30""><div align=""center"" class=""style7"">" & vbCrLf
        body = body & "                                      <div align=""left"">----" & AppConst.SiteTitle & "</div>" & vbCrLf
        body = body & "                                    </div></td>" & vbCrLf

        body = body & "                                  </tr>" & vbCrLf

        body = body & "                                </tbody>" & vbCrLf
        body = body & "                              </table></td>" & vbCrLf
        body = body & "                            </tr>" & vbCrLf
        body = body & "                            <tr>" & vbCrLf
        body = body & "                              <td valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>" & vbCrLf
        body = body & "                                <tr valign=""top"">" & vbCrLf
        body = body & "                                  <td width=""100%"">&nbsp;</td>" & vbCrLf
        body = body & "                                </tr>" & vbCrLf
        body = body & "                                <tr>" & vbCrLf
        ' Every posted value placed in the body goes through Server.HtmlEncode, so markup typed
        ' into the form shows as text in the mail. Here it greets the recipient by the posted
        ' toname.
        body = body & "                                  <td height=30 class=line>尊敬的" & Server.HtmlEncode(CStr(toname)) & ":</td>" & vbCrLf
        body = body & "                                </tr>" & vbCrLf
        body = body & "                                <tr>" & vbCrLf
        ' The product link comes from AppFun.GetDetailUrl for this id, and it is encoded for use
        ' in the href. ChrW(8220) and ChrW(8221) are the curly double quotes placed around the
        ' product title.
        body = body & "                                  <td height=30 class=""line"">&nbsp;&nbsp;&nbsp;&nbsp; 我对您在<a href=""" & AppConst.SiteUrl & """ target=""_blank"">" & AppConst.SiteName & "</a>发布的" & ChrW(8220) & "<a href=""" & Server.HtmlEncode(CStr(AppFun.GetDetailUrl(id, "Products", Nothing, True))) & """ target=""_blank"">" & Server.HtmlEncode(CStr(title)) & "</a>" & ChrW(8221) & "很感兴趣！                                  </td>" & vbCrLf
        body = body & "                                </tr>" & vbCrLf
        body = body & "                                <tr>" & vbCrLf
        ' The sender's posted address appears twice, as a mailto link and as bold red text. This
        ' way the owner can reply straight to the inquirer.
        body = body & "                                  <td height=30 class=line>希望与您合作,请回复 <a href=""mailto:" & Server.HtmlEncode(CStr(fromemail)) & """><span style=""color:#CC0000;font-weight:bold;"">" & Server.HtmlEncode(CStr(fromemail)) & "</span></a> 这个邮箱！</td>" & vbCrLf
        body = body & "                                </tr>" & vbCrLf
        body = body & "          " & vbCrLf
        body = body & "                                <tr>" & vbCrLf
        body = body & "                                  <td height=30 class=line>" & vbCrLf
        ' The fieldset groups the inquirer's name, email, phone, address and message. Each is one
        ' label/value row, and each value is HTML-encoded.
        body = body & "								  <fieldset align=""center"" style=""line-height:140%;"" class=""style7"">" & vbCrLf
        body = body & "								  <LEGEND align=left class=""style7""> 以下是询价者的回复</LEGEND>" & vbCrLf
        body = body & "								  <table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""2"">" & vbCrLf
        body = body & "                                    <tr>" & vbCrLf
        body = body & "                                      <td width=""15%"" height=""22"" align=""right"" class=""line"">姓 名：</td>" & vbCrLf
        body = body & "                                      <td width=""85%"" class=""line"">" & Server.HtmlEncode(CStr(fromname)) & "</td>" & vbCrLf
        body = body & "                                    </tr>" & vbCrLf
        body = body & "                                    <tr>" & vbCrLf
        body = body & "                                      <td height=""22"" align=""right"" class=""line"">邮 箱：</td>" & vbCrLf
        body = body & "                                      <td class=""line""><a href=""mailto:" & Server.HtmlEncode(CStr(fromemail)) & """>" & Server.HtmlEncode(CStr(fromemail)) & "</a></td>" & vbCrLf
        body = body & "                                    </tr>" & vbCrLf
        body = body & "                                    <tr>" & vbCrLf
        body = body & "                                      <td height=""22"" align=""right"" class=""line"">电 话：</td>" & vbCrLf
        body = body & "                                      <td class=""line"">" & Server.HtmlEncode(CStr(tel)) & "</td>" & vbCrLf
        body = body & "                                    </tr>" & vbCrLf
        body = body & "                                    <tr>" & vbCrLf
        body = body & "                                      <td height=""22"" align=""right"" class=""line"">地 址：</td>" & vbCrLf
        body = body & "                                      <td class=""line"">" & Server.HtmlEncode(CStr(add)) & "</td>" & vbCrLf
        body = body & "                                    </tr>" & vbCrLf
        body = body & "                                    <tr>" & vbCrLf
        body = body & "                                      <td height=""22"" align=""right"" class=""line"">内 容：</td>" & vbCrLf
        body = body & "                                      <td class=""line"">" & Server.HtmlEncode(CStr(content)) & "</td>" & vbCrLf
        body = body & "                                    </tr>" & vbCrLf
        body = body & "                                  </table>" & vbCrLf

        body = body & "								  <br>" & vbCrLf
        body = body & "								  </fieldset>" & vbCrLf
        body = body & "								  <div align=""center""><br>" & vbCrLf
        ' This footer line points readers to the site's Aboutme.aspx page for questions.
        body = body & "								    如果有任何疑问，请与<a href=" & AppConst.SiteUrl & "/Aboutme.aspx target=_blank>" & AppConst.SiteName & "联系</a>,我们将尽快给您答复！                                    </div></td>" & vbCrLf
        body = body & "                                </tr>" & vbCrLf
        body = body & "                              </table>" & vbCrLf

        ' The second content table holds a rule, the service phone and QQ line, and a login link.
        ' All of these come from AppConst values.
        body = body & "                                <table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf
        body = body & "                                  <tr>" & vbCrLf
        body = body & "                                    <td height=""52"" valign=""bottom""><hr size=""1"" noshade></td>" & vbCrLf
        body = body & "                                  </tr>" & vbCrLf
        body = body & "                                  <tr>" & vbCrLf
        body = body & "                                    <td height=""35""><div align=""center"" class=""style7"">" & vbCrLf
        body = body & "                                      <div align=""left"">服务热线:" & AppConst.SiteTel & " 客服QQ:" & AppConst.SiteWebQQ & "<br> " & vbCrLf
        body = body & "                                        " & AppConst.SiteTitle & "<br>" & vbCrLf
        body = body & "                                      </div>" & vbCrLf
        body = body & "                                    </div></td>" & vbCrLf
        body = body & "                                  </tr>" & vbCrLf
        body = body & "                                  <tr>" & vbCrLf
        body = body & "                                    <td height=""25""><div align=""right""><span class=""style7""><a href=""" & AppConst.SiteUrl & """ target=""_blank"" class=""a"">关注你的生意，请登录" & AppConst.SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>" & vbCrLf
        body = body & "                                  </tr>" & vbCrLf
        body = body & "                              </table></td>" & vbCrLf
        body = body & "                            </tr>" & vbCrLf
        body = body & "                            <tr>" & vbCrLf
        ' The 4-pixel-high bottom strip holds the ShowLetter2 image at 243 pixels wide. Together
        ' with the side images it forms the letter frame.
        body = body & "                              <td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">" & vbCrLf
        body = body & "                                <tbody>" & vbCrLf
        body = body & "                                  <tr>" & vbCrLf
        body = body & "                                    <td vAlign=""bottom"" height=""4""><img height=""4"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter2.gif"" width=""243""></td>" & vbCrLf
        body = body & "                                  </tr>" & vbCrLf
        body = body & "                                </tbody>" & vbCrLf
        body = body & "                              </table></td>" & vbCrLf
        body = body & "                            </tr>" & vbCrLf
        body = body & "                          </table>" & vbCrLf
        body = body & "                        </td>" & vbCrLf
        ' The 18-pixel right column shares the SkinColor background. It shows ShowLetter3 below a
        ' 64-pixel spacer.
        body = body & "                        <td vAlign=""top"" width=""18"" bgColor=""" & AppConst.SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf
        body = body & "                          <tr>" & vbCrLf
        body = body & "                            <td height=""64"">&nbsp;</td>" & vbCrLf
        body = body & "                          </tr>" & vbCrLf
        body = body & "                          <tr>" & vbCrLf
        body = body & "                            <td><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter3.gif"" ></td>" & vbCrLf
        body = body & "                          </tr>" & vbCrLf
        body = body & "                        </table></td>" & vbCrLf
        body = body & "                      </tr>" & vbCrLf
        body = body & "                    </tbody>" & vbCrLf
        body = body & "                  </table>" & vbCrLf
        body = body & "                </td>" & vbCrLf
        body = body & "              </tr>" & vbCrLf
        body = body & "              <tr>" & vbCrLf
        body = body & "                <td vAlign=""bottom"" height=""159""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter.gif"" width=""4""></td>" & vbCrLf
        body = body & "              </tr>" & vbCrLf
        body = body & "            </tbody>" & vbCrLf
        body = body & "          </table>" & vbCrLf
        body = body & "        </td>" & vbCrLf
        body = body & "      </tr>" & vbCrLf
        body = body & "    </tbody>" & vbCrLf
        body = body & "</table>" & vbCrLf
        body = body & "</body>" & vbCrLf
        body = body & "</html>" & vbCrLf
        body = body & vbCrLf

        ' The sender's posted address is passed to SendMail as its fourth argument, next to
        ' fromname.
        Dim MM_editRedirectUrl As Object = fromemail

        Dim sFromName As Object = "留言询价"
        ' If the title, the product id or the looked-up recipient address is empty, the request is
        ' refused. A form value that was never posted comes back as Nothing. With late binding,
        ' that compares equal to "" here, so a missing field is treated the same as a blank one.
        If title = "" Or id = "" Or toemail = "" Then
            ' The script shows a failure alert ("sorry, the mail could not be sent for system
            ' reasons, please go back and resend"). history.go(-1) then returns the browser to the
            ' form.
            Response.Write("<script>alert('对不起，由于系统原因您发送的邮件不成功\n请返回重新发送!');history.go(-1);</script>")
            ' Response.End stops the request at this point. On a rejected request, neither the
            ' mail nor the inquiry row is produced.
            Response.End()
        End If
        ' Sending comes before the insert. If SendMail throws, no inquiry row is written.
        AppFun.SendMail(toemail, subject, body, MM_editRedirectUrl, fromname)

        Dim strSelect As Object
        ' rs is declared as Object, so the field and method calls below are resolved at run time
        ' on the returned recordset.
        Dim rs As Object
        strSelect = "select * from Asean_xunjia"
        ' The dynamic cursor with optimistic locking gives an updatable recordset, and AddNew and
        ' Update need that.
        rs = DBMS.Execute(strSelect, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' AddNew starts a new row, and the assignments below fill it. Nothing reaches the table
        ' until Update is called.
        rs.addnew()
        ' Title gets the composed subject sentence rather than the bare product title. toemail
        ' keeps the address resolved from the database, not one taken from the form.
        rs("Title").Value = subject
        rs("I_id").Value = id
        rs("Tel").Value = tel
        rs("Address").Value = add
        rs("content").Value = content
        rs("Formname").Value = fromname
        rs("Formemail").Value = fromemail
        rs("toemail").Value = toemail
        rs("userid").Value = puid
        rs("M_userid").Value = userid
        ' The send time is the web server's local clock at the moment of the insert.
        rs("s_date").Value = Now()
        rs("S_type").Value = 2

        ' Update writes the new row. Close then releases the recordset, but the connection is
        ' closed separately in Page_Loaded.
        rs.update()
        rs.close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Closes the shared DBMS connection. The owner lookup and the inquiry insert in Page_Load both
    ''' use it, so it has to run after both are finished.
    ''' </summary>
    Protected Sub Page_Loaded()

        '执行结束，关闭连接
        DBMS.Close()
    End Sub
End Class
