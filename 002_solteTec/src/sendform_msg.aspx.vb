Imports System.Web 
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports b2bBase
Imports b2bDbms

''' <summary>
''' Handles a posted "send to a friend" form. It first checks a single-use verification code kept in
''' session, then reads the sender, recipients, subject, message and link from the form. It builds a
''' fixed HTML letter around site branding taken from AppConst, with the visitor's text HTML-encoded
''' inside it. Finally it hands the letter to AppFun.SendMail. All of the work happens in Page_Load.
''' Page_Loaded closes DBMS, but it has no Handles clause and nothing in this class calls it, so it
''' runs only if the page base invokes it by name.
''' </summary>
Public Class shopping_sendform_msg
	Inherits ChannelPage

	Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load


		Dim mailto2 As String
		' The stored code is lowercased so the match ignores case. If no code was ever stored for
		' this session, the value comes out empty and the check on the next line rejects the post.
		Dim savedCode As String = LCase(Session("GetCode"))
		' The code is removed before it is compared, so a wrong guess uses it up too. Each
		' generated code serves one submission only, and the user must load a new one to try
		' again.
		Session.Remove("GetCode") '验证码只用一次
		' The submitted code is trimmed and lowercased before the comparison. For example, a
		' stored "Ab3K" and a typed " ab3k " both become "ab3k" and pass. An empty stored value
		' fails whatever the user typed.
		If savedCode = "" OrElse savedCode <> LCase(Trim(Request.Form("Checkcode"))) Then AppFun.ShowErrorMessage("验证码不正确！|")

		' These variables have no type, so they are Object. Each holds the posted string, or
		' Nothing when the form omits that field.
		Dim fromname, frommail, mailto1, title, mailContent, strurl, msg
		fromname = Request.Form("fromname")
		frommail = Request.Form("Frommail")
		mailto1 = Request.Form("mailto1")
		' mailto2 is the second recipient field. It is typed String, unlike the other fields, and
		' later becomes the first part of the comma-joined address list passed to SendMail.
		mailto2 = Request.Form("mailto2")
		title = Request.Form("title")
		mailContent = Request.Form("mailContent")
		strurl = Request.Form("strurl")
	
		' The letter is built by plain string concatenation with CRLF line breaks. The meta tag
		' declares gb2312, so the mail client must read the body in that charset for the Chinese
		' text to display correctly.
		msg = "<html>" & vbCrLf
		msg = msg & "<head>" & vbCrLf
		msg = msg & "<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & vbCrLf
		msg = msg & "<title>" & AppConst.SiteName & "邮件系统</title>" & vbCrLf
		msg = msg & "<!--广告提交成功-->" & vbCrLf
		msg = msg & " <style type=""text/css"">" & vbCrLf
		msg = msg & " <!--" & vbCrLf
		msg = msg & " td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}" & vbCrLf
		msg = msg & " .line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}" & vbCrLf
		msg = msg & " .style3 {font-size: 12px;color: #CC0000}" & vbCrLf
		msg = msg & ".style7 {font-size: 12px}" & vbCrLf
		msg = msg & "a.a:link {" & vbCrLf
		msg = msg & "	font-family: ""宋体"";" & vbCrLf
		msg = msg & "	color: #000000;" & vbCrLf
		msg = msg & "	text-decoration: none;" & vbCrLf
		msg = msg & "}" & vbCrLf
		msg = msg & "a.a:visited {" & vbCrLf
		msg = msg & "	font-family: ""宋体"";" & vbCrLf
		msg = msg & "	color: #000000;" & vbCrLf
		msg = msg & "	text-decoration: none;" & vbCrLf
		msg = msg & "}" & vbCrLf
		msg = msg & "a.a:hover {" & vbCrLf
		msg = msg & "	font-family: ""宋体"";" & vbCrLf
		msg = msg & "	color: #000000;" & vbCrLf
		msg = msg & "	text-decoration: underline;" & vbCrLf
		msg = msg & "}" & vbCrLf
		msg = msg & ".style8 {color: #999999;font-size: 12px}" & vbCrLf
		msg = msg & "-->" & vbCrLf
		msg = msg & " </style>" & vbCrLf
		msg = msg & "</head>" & vbCrLf
		msg = msg & "<body>" & vbCrLf
		' The outer table uses the skin colour as its background, and its cellPadding of 1 lets
		' that colour show as a one-pixel frame around the white inner table.
		msg = msg & "  <table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & AppConst.SkinColor & """>" & vbCrLf
		msg = msg & "    <tbody>" & vbCrLf
		msg = msg & "      <tr>" & vbCrLf
		msg = msg & "        <td>" & vbCrLf
		msg = msg & "          <table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">" & vbCrLf
		msg = msg & "            <tbody>" & vbCrLf
		msg = msg & "              <tr>" & vbCrLf
		' Skin images use absolute URLs built from SiteUrl and SkinPath, so they still resolve
		' when the letter is opened in a mail client rather than on the site.
		msg = msg & "                <td vAlign=""top"" width=""4""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter1.gif"" width=""4""></td>" & vbCrLf
		msg = msg & "                <td  vAlign=""top"" width=""460""  rowSpan=""2"">" & vbCrLf
		msg = msg & "                  <table height=""298"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">" & vbCrLf
		msg = msg & "                    <tbody>" & vbCrLf
		msg = msg & "                      <tr>" & vbCrLf
		msg = msg & "                        <td width=""460"" height=""298"" align=""middle"" valign=""top"">" & vbCrLf
		msg = msg & "                          <table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf
		msg = msg & "                            <tr>" & vbCrLf
		msg = msg & "                              <td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">" & vbCrLf
		msg = msg & "                                <tbody>" & vbCrLf
		msg = msg & "                                  <tr>" & vbCrLf
		' The logo, link and alt text come from AppConst site settings, not from the form, and are
		' inserted as they stand.
		msg = msg & "                                    <td width=""43%"" rowSpan=""2"" align=""center""><a href=""" & AppConst.SiteUrl & """ target=_blank><img src=" & AppConst.SiteUrl & "/images/system/" & AppConst.SiteLogo & " alt=""" & AppConst.SiteName & """ border=0></a></td>" & vbCrLf
		msg = msg & "                                    <td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>" & vbCrLf
		msg = msg & "                                  </tr>" & vbCrLf
		msg = msg & "                                  <tr>" & vbCrLf
		msg = msg & "                                    <td width=""57%"" height=""30""><div align=""center"" class=""style7"">" & vbCrLf
		msg = msg & "                                      <div align=""left"">----" & AppConst.SiteTitle & "</div>" & vbCrLf
		msg = msg & "                                    </div></td>" & vbCrLf
		msg = msg & "                                  </tr>" & vbCrLf
		msg = msg & "                                </tbody>" & vbCrLf
		msg = msg & "                              </table></td>" & vbCrLf
		msg = msg & "                            </tr>" & vbCrLf
		msg = msg & "                            <tr>" & vbCrLf
		msg = msg & "                              <td valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>" & vbCrLf
		msg = msg & "                                <tr valign=""top"">" & vbCrLf
		msg = msg & "                                  <td width=""100%"">&nbsp;</td>" & vbCrLf
		msg = msg & "                                </tr>" & vbCrLf
		msg = msg & "                                <tr>" & vbCrLf
		msg = msg & "                                  <td height=30 class=line>您好:</td>" & vbCrLf
		msg = msg & "                                </tr>" & vbCrLf
		msg = msg & "                                <tr>" & vbCrLf
		' The visitor's message is HTML-encoded so markup shows as text; for example "a<b" becomes
		' "a&lt;b". The link is attribute-encoded because it sits inside a double-quoted href,
		' where an unescaped quote would end the attribute early.
		msg = msg & "                                  <td height=30 class=""line"">" & HttpUtility.HtmlEncode(mailContent) & " <a href=""" & HttpUtility.HtmlAttributeEncode(strurl) & """ target=_blank>点击浏览</a></td>" & vbCrLf
		msg = msg & "                                </tr>" & vbCrLf
		msg = msg & "                                <tr>" & vbCrLf
		' The sender's name and address, shown on the next line, are encoded the same way as the
		' message because both come straight from the form.
		msg = msg & "                                  <td height=30 align=""right"">" & HttpUtility.HtmlEncode(fromname) & "" & vbCrLf
		msg = msg & "                                    (" & HttpUtility.HtmlEncode(frommail) & ")</td>" & vbCrLf
		msg = msg & "                                </tr>" & vbCrLf
		msg = msg & "          " & vbCrLf
		msg = msg & "                                <tr>" & vbCrLf
		msg = msg & "                                  <td height=30 class=line>" & vbCrLf
		msg = msg & "								 " & vbCrLf
		' The contact link points to the site's Aboutme page, built from the SiteUrl and SiteName
		' settings.
		msg = msg & "								    如果有任何疑问，请与<a href=" & AppConst.SiteUrl & "/Aboutme.aspx target=_blank>" & AppConst.SiteName & "联系</a>,我们将尽快给您答复！</div></td>" & vbCrLf
		msg = msg & "                                </tr>" & vbCrLf
		msg = msg & "                              </table>" & vbCrLf
		msg = msg & "                                <table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf
		msg = msg & "                                  <tr>" & vbCrLf
		msg = msg & "                                    <td height=""52"" valign=""bottom""><hr size=""1"" noshade></td>" & vbCrLf
		msg = msg & "                                  </tr>" & vbCrLf
		msg = msg & "                                  <tr>" & vbCrLf
		msg = msg & "                                    <td height=""35""><div align=""center"" class=""style7"">" & vbCrLf
		' The footer's hotline, QQ number and title are read from AppConst on each request, so
		' changing those settings changes every letter sent after that.
		msg = msg & "                                      <div align=""left"">服务热线:" & AppConst.SiteTel & " 客服QQ:" & AppConst.SiteWebQQ & "<br> " & vbCrLf
		msg = msg & "                                        " & AppConst.SiteTitle & "<br>" & vbCrLf
		msg = msg & "                                      </div>" & vbCrLf
		msg = msg & "                                    </div></td>" & vbCrLf
		msg = msg & "                                  </tr>" & vbCrLf
		msg = msg & "                                  <tr>" & vbCrLf
		msg = msg & "                                    <td height=""25""><div align=""right""><span class=""style7""><a href=""" & AppConst.SiteUrl & """ target=""_blank"" class=""a"">关注你的生意，请登录" & AppConst.SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>" & vbCrLf
		msg = msg & "                                  </tr>" & vbCrLf
		msg = msg & "                              </table></td>" & vbCrLf
		msg = msg & "                            </tr>" & vbCrLf
		msg = msg & "                            <tr>" & vbCrLf
		msg = msg & "                              <td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">" & vbCrLf
		msg = msg & "                                <tbody>" & vbCrLf
		msg = msg & "                                  <tr>" & vbCrLf
		msg = msg & "                                    <td vAlign=""bottom"" height=""4""><img height=""4"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter2.gif"" width=""243""></td>" & vbCrLf
		msg = msg & "                                  </tr>" & vbCrLf
		msg = msg & "                                </tbody>" & vbCrLf
		msg = msg & "                              </table></td>" & vbCrLf
		msg = msg & "                            </tr>" & vbCrLf
		msg = msg & "                          </table>" & vbCrLf
		msg = msg & "                        </td>" & vbCrLf
		' The right-hand column reuses the skin colour and places its image below a 64-pixel
		' spacer row.
		msg = msg & "                        <td vAlign=""top"" width=""18"" bgColor=""" & AppConst.SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf
		msg = msg & "                          <tr>" & vbCrLf
		msg = msg & "                            <td height=""64"">&nbsp;</td>" & vbCrLf
		msg = msg & "                          </tr>" & vbCrLf
		msg = msg & "                          <tr>" & vbCrLf
		msg = msg & "                            <td><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter3.gif"" ></td>" & vbCrLf
		msg = msg & "                          </tr>" & vbCrLf
		msg = msg & "                        </table></td>" & vbCrLf
		msg = msg & "                      </tr>" & vbCrLf
		msg = msg & "                    </tbody>" & vbCrLf
		msg = msg & "                  </table>" & vbCrLf
		msg = msg & "                </td>" & vbCrLf
		msg = msg & "              </tr>" & vbCrLf
		msg = msg & "              <tr>" & vbCrLf
		' This lower-left image completes the left border, in the second row beneath the
		' upper-left image. The content cell beside both images spans the two rows.
		msg = msg & "                <td vAlign=""bottom"" height=""159""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter.gif"" width=""4""></td>" & vbCrLf
		msg = msg & "              </tr>" & vbCrLf
		msg = msg & "            </tbody>" & vbCrLf
		msg = msg & "          </table>" & vbCrLf
		msg = msg & "        </td>" & vbCrLf
		msg = msg & "      </tr>" & vbCrLf
		msg = msg & "    </tbody>" & vbCrLf
		msg = msg & "</table>" & vbCrLf
		msg = msg & "</body>" & vbCrLf
		msg = msg & "</html>" & vbCrLf
		msg = msg & vbCrLf

		Call AppFun.SendMail(mailto1, title, msg, frommail, fromname, mailto2 & "," & frommail)
	
	End Sub

	''' <summary>
	''' This method takes no event arguments and has no Handles clause, so it runs only when the
	''' page base calls it by this name.
	''' </summary>
	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub

End Class
