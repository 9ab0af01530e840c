''' <summary>
''' Handles a posted inquiry about a listed info item. It looks up the email of the member who
''' posted that item, builds an HTML letter from the inquirer's form fields, sends it through
''' AppFun.SendMail, and then records the inquiry as a new row in Asean_xunjia. All the work runs in
''' Page_Load in a fixed order: owner lookup, validation, body assembly, send, insert. A request
''' rejected by the first check therefore stops before any mail goes out or any row is written. Form
''' values are HTML-encoded inside the letter but stored in the table as received, and Page_Loaded
''' closes the DBMS connection that both queries use.
''' </summary>
Public Class Info_send_msg
    Inherits ChannelPage

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' All locals are declared as Object, so comparisons such as title = "" and the
        ' concatenations below are late-bound and resolved at run time.
        Dim str As Object
        Dim toemail As Object
        Dim toname As Object
        Dim fromname As Object
        Dim M_tel As Object
        Dim M_adder As Object
        Dim Formcontent As Object
        Dim title As Object
        Dim InfoID As Object
        Dim userid As Object
        Dim M_userid As Object
        Dim content As Object
        Dim fromemail As Object
        Dim replyto As Object
        Dim atime As Object
        Dim squery As Object
        Dim rsObj As Object
        ' The recipient is found in one query: the subquery takes I_Userid from the Asean_info row
        ' whose id matches the posted id, and the outer query returns that member's M_email. Val
        ' turns the posted text into a number, so "12" looks up 12 and a non-numeric id looks up
        ' 0.
        Dim owner As ADODB.Recordset = DBMS.ExecCommand("select M_email from Asean_Member where M_userid=(select I_Userid from Asean_info where id=?)", Val(Request.Form("id")))
        ' If no row matches, toemail becomes "". Prefixing "" to the field value turns a database
        ' null into "" as well, so an owner with no email is rejected by the check below just like
        ' a missing item.
        toemail = If(owner.EOF, "", "" & owner("M_email").Value)
        owner.Close()
        toname = Request.Form("toname")     'toname
        fromname = Request.Form("fromname")
        M_tel = Request.Form("M_tel")
        M_adder = Request.Form("M_adder")
        ' This sentence is passed as the second SendMail argument and is also stored as the
        ' record's Title. It embeds the raw posted title, while the HTML body uses an encoded
        ' copy.
        Formcontent = "我对贵公司发布的" & Request.Form("title") & "很感兴趣！"
        title = Request.Form("title")
        InfoID = Request.Form("id")
        ' userid comes from the "puid" form field and is only written to the inquiry record.
        userid = Request.Form("puid")
        M_userid = Request.Form("M_userid")
        ' The message text comes from the "object" field, and the sender's address (next line)
        ' comes from the "from" field.
        content = Request.Form("object")
        fromemail = Request.Form("from")
        ' Or does not short-circuit, so all three tests run. A missing title or recipient email
        ' rejects the request, and so does an id that is not a plain integer: "12" passes, while
        ' "12a" or an empty id fails. This check is what lets CInt(InfoID) further down run
        ' without a conversion error.
        If title = "" Or Not Integer.TryParse(CStr(InfoID), Nothing) Or toemail = "" Then
            Response.Write("<script>alert('对不起，由于系统原因您发送的邮件不成功\n请返回重新发送!');history.go(-1);</script>")
            ' Response.End stops the request here, so the browser only gets the alert script and
            ' goes back one page.
            Response.End()
        End If
        ' The letter body is assembled as one string of nested tables. The charset declared here
        ' is gb2312, and site-wide values such as name, URL, logo and skin come from AppConst and
        ' are inserted without encoding.
        str = "<html>" & vbCrLf
        str = str & "<head>" & vbCrLf
        str = str & "<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & vbCrLf
        str = str & "<title>" & AppConst.SiteName & "邮件系统</title>" & vbCrLf
        str = str & "<!--广告提交成功-->" & vbCrLf
        str = str & " <style type=""text/css"">" & vbCrLf
        str = str & " <!--" & vbCrLf
        str = str & " td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}" & vbCrLf
        str = str & " .line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}" & vbCrLf
        str = str & " .style3 {font-size: 12px;color: #CC0000}" & vbCrLf
        str = str & ".style7 {font-size: 12px}" & vbCrLf
        str = str & "a.a:link {" & vbCrLf
        str = str & "	font-family: ""宋体"";" & vbCrLf
        str = str & "	color: #000000;" & vbCrLf
        str = str & "	text-decoration: none;" & vbCrLf
        str = str & "}" & vbCrLf
        str = str & "a.a:visited {" & vbCrLf
        str = str & "	font-family: ""宋体"";" & vbCrLf
        str = str & "	color: #000000;" & vbCrLf
        str = str & "	text-decoration: none;" & vbCrLf
        str = str & "}" & vbCrLf
        str = str & "a.a:hover {" & vbCrLf
        str = str & "	font-family: ""宋体"";" & vbCrLf
        str = str & "	color: #000000;" & vbCrLf
        str = str & "	text-decoration: underline;" & vbCrLf
        str = str & "}" & vbCrLf
        str = str & ".style8 {color: #999999;font-size: 12px}" & vbCrLf
        str = str & "-->" & vbCrLf
        str = str & " </style>" & vbCrLf
        str = str & "</head>" & vbCrLf
        str = str & "<body>" & vbCrLf
        ' The outer table's background uses the site skin colour, which acts as the coloured
        ' border around the white inner table.
        str = str & "  <table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & AppConst.SkinColor & """>" & vbCrLf
        str = str & "    <tbody>" & vbCrLf
        str = str & "      <tr>" & vbCrLf
        str = str & "        <td>" & vbCrLf
        str = str & "          <table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">" & vbCrLf
        str = str & "            <tbody>" & vbCrLf
        str = str & "              <tr>" & vbCrLf
        ' Image sources are built as absolute URLs from SiteUrl and SkinPath, because a mail
        ' client has no page address to resolve relative paths against.
        str = str & "                <td vAlign=""top"" width=""4""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter1.gif"" width=""4""></td>" & vbCrLf
        str = str & "                <td  vAlign=""top"" width=""460""  rowSpan=""2"">" & vbCrLf
        str = str & "                  <table height=""298"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">" & vbCrLf
        str = str & "                    <tbody>" & vbCrLf
        str = str & "                      <tr>" & vbCrLf
        str = str & "                        <td width=""460"" height=""298"" align=""middle"" valign=""top"">" & vbCrLf
        str = str & "                          <table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf
        str = str & "                            <tr>" & vbCrLf
        str = str & "                              <td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">" & vbCrLf
        str = str & "                                <tbody>" & vbCrLf
        str = str & "                                  <tr>" & vbCrLf
        ' The site logo links to the site home page and uses the site name as its alt text.
        str = str & "                                    <td width=""43%"" rowSpan=""2"" align=""center""><a href=""" & AppConst.SiteUrl & """ target=_blank><img src=" & AppConst.SiteUrl & "/images/system/" & AppConst.SiteLogo & " alt=""" & AppConst.SiteName & """ border=0></a></td>" & vbCrLf
        str = str & "                                    <td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>" & vbCrLf
        str = str & "                                  </tr>" & vbCrLf
        str = str & "                                  <tr>" & vbCrLf
        str = str & "                                    <td width=""57%"" height=""30""><div align=""center"" class=""style7"">" & vbCrLf
        str = str & " <div align=""left"">----" & AppConst.SiteTitle & "</div>" & vbCrLf
        str = str & "                                    </div></td>" & vbCrLf
        str = str & "                                  </tr>" & vbCrLf
        str = str & "                                </tbody>" & vbCrLf
        str = str & "                              </table></td>" & vbCrLf
        str = str & "                            </tr>" & vbCrLf
        str = str & "                            <tr>" & vbCrLf
        str = str & "                              <td valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>" & vbCrLf
        str = str & "                                <tr valign=""top"">" & vbCrLf
        str = str & "                                  <td width=""100%"">&nbsp;</td>" & vbCrLf
        str = str & "                                </tr>" & vbCrLf
        str = str & "                                <tr>" & vbCrLf
        ' The salutation addresses the name the inquirer typed in the toname field, not a name
        ' read from the database.
        str = str & "                                  <td height=30 class=line>尊敬的" & Server.HtmlEncode(CStr(toname)) & ":</td>" & vbCrLf
        str = str & "                                </tr>" & vbCrLf
        str = str & "                                <tr>" & vbCrLf
        ' This links to the item's detail page through AppFun.GetDetailUrl using the integer id.
        ' The title between the curly quote characters U+201C and U+201D is HTML-encoded.
        str = str & "                                  <td height=30 class=""line"">&nbsp;&nbsp;&nbsp;&nbsp; 我对您在<a href=""" & AppConst.SiteUrl & """ target=""_blank"">" & AppConst.SiteName & "</a>发布的" & ChrW(&H201C) & "<a href=""" & AppFun.GetDetailUrl(CInt(InfoID), "info", Nothing, True) & """ target=""_blank"">" & Server.HtmlEncode(CStr(title)) & "</a>" & ChrW(&H201D) & "很感兴趣！                                  </td>" & vbCrLf
        str = str & "                                </tr>" & vbCrLf
        str = str & "                                <tr>" & vbCrLf
        ' The inquirer's address appears both as the visible text and as a mailto link, so the
        ' owner can reply straight from the letter.
        str = str & "                                  <td height=30 class=line>希望与您合作,请回复 <a href=""mailto:" & Server.HtmlEncode(CStr(fromemail)) & """><span style=""color:#CC0000;font-weight:bold;"">" & Server.HtmlEncode(CStr(fromemail)) & "</span></a> 这个邮箱！</td>" & vbCrLf
        str = str & "                                </tr>" & vbCrLf
        str = str & "          " & vbCrLf
        str = str & "                                <tr>" & vbCrLf
        str = str & "                                  <td height=30 class=line>" & vbCrLf
        str = str & "								  <fieldset align=""center"" style=""line-height:140%;"" class=""style7"">" & vbCrLf
        ' The fieldset lists the inquirer's own details: name, email, phone, address and message,
        ' each HTML-encoded.
        str = str & "								  <LEGEND align=left class=""style7""> 以下是询价者的回复</LEGEND>" & vbCrLf
        str = str & "								  <table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""2"">" & vbCrLf
        str = str & "                                    <tr>" & vbCrLf
        str = str & "                                      <td width=""15%"" height=""22"" align=""right"" class=""line"">姓 名：</td>" & vbCrLf
        str = str & "                                      <td width=""85%"" class=""line"">" & Server.HtmlEncode(CStr(fromname)) & "</td>" & vbCrLf
        str = str & "                                    </tr>" & vbCrLf
        str = str & "                                    <tr>" & vbCrLf
        str = str & "                                      <td height=""22"" align=""right"" class=""line"">邮 箱：</td>" & vbCrLf
        str = str & "                                      <td class=""line""><a href=""mailto:" & Server.HtmlEncode(CStr(fromemail)) & """>" & Server.HtmlEncode(CStr(fromemail)) & "</a></td>" & vbCrLf
        str = str & "                                    </tr>" & vbCrLf
        str = str & "                                    <tr>" & vbCrLf
        str = str & "                                      <td height=""22"" align=""right"" class=""line"">电 话：</td>" & vbCrLf
        str = str & "                                      <td class=""line"">" & Server.HtmlEncode(CStr(M_tel)) & "</td>" & vbCrLf
        str = str & "                                    </tr>" & vbCrLf
        str = str & "                                    <tr>" & vbCrLf
        str = str & "                                      <td height=""22"" align=""right"" class=""line"">地 址：</td>" & vbCrLf
        str = str & "                                      <td class=""line"">" & Server.HtmlEncode(CStr(M_adder)) & "</td>" & vbCrLf
        str = str & "                                    </tr>" & vbCrLf
        str = str & "                                    <tr>" & vbCrLf
        str = str & "                                      <td height=""22"" align=""right"" class=""line"">内 容：</td>" & vbCrLf
        ' The message text is encoded as one block, so line breaks typed in the form are not
        ' turned into HTML breaks.
        str = str & "                                      <td class=""line"">" & Server.HtmlEncode(CStr(content)) & "</td>" & vbCrLf
        str = str & "                                    </tr>" & vbCrLf
        str = str & "                                  </table>" & vbCrLf
        str = str & "								  <br>" & vbCrLf
        str = str & "								  </fieldset>" & vbCrLf
        str = str & "								  <div align=""center""><br>" & vbCrLf
        ' The footer points the reader to the site's Aboutme.aspx page for questions.
        str = str & "								    如果有任何疑问，请与<a href=" & AppConst.SiteUrl & "/Aboutme.aspx target=_blank>" & AppConst.SiteName & "联系</a>,我们将尽快给您答复！                                    </div></td>" & vbCrLf
        str = str & "                                </tr>" & vbCrLf
        str = str & "                              </table>" & vbCrLf
        str = str & "                                <table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf
        str = str & "                                  <tr>" & vbCrLf
        str = str & "                                    <td height=""52"" valign=""bottom""><hr size=""1"" noshade></td>" & vbCrLf
        str = str & "                                  </tr>" & vbCrLf
        str = str & "                                  <tr>" & vbCrLf
        str = str & "                                    <td height=""35""><div align=""center"" class=""style7"">" & vbCrLf
        ' The service phone and QQ contact come from AppConst, so they are the same in every
        ' letter.
        str = str & "                                      <div align=""left"">服务热线:" & AppConst.SiteTel & " 客服QQ:" & AppConst.SiteWebQQ & "<br> " & vbCrLf
        str = str & "                                        " & AppConst.SiteTitle & "<br>" & vbCrLf
        str = str & "                                      </div>" & vbCrLf
        str = str & "                                    </div></td>" & vbCrLf
        str = str & "                                  </tr>" & vbCrLf
        str = str & "                                  <tr>" & vbCrLf
        str = str & "                                    <td height=""25""><div align=""right""><span class=""style7""><a href=""" & AppConst.SiteUrl & """ target=""_blank"" class=""a"">敬请关注" & AppConst.SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>" & vbCrLf
        str = str & "                                  </tr>" & vbCrLf
        str = str & "                              </table></td>" & vbCrLf
        str = str & "                            </tr>" & vbCrLf
        str = str & "                            <tr>" & vbCrLf
        str = str & "                              <td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">" & vbCrLf
        str = str & "                                <tbody>" & vbCrLf
        str = str & "                                  <tr>" & vbCrLf
        str = str & "                                    <td vAlign=""bottom"" height=""4""><img height=""4"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter2.gif"" width=""243""></td>" & vbCrLf
        str = str & "                                  </tr>" & vbCrLf
        str = str & "                                </tbody>" & vbCrLf
        str = str & "                              </table></td>" & vbCrLf
        str = str & "                            </tr>" & vbCrLf
        str = str & "                          </table>" & vbCrLf
        str = str & "                        </td>" & vbCrLf
        str = str & "                        <td vAlign=""top"" width=""18"" bgColor=""" & AppConst.SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf
        str = str & "                          <tr>" & vbCrLf
        str = str & "                            <td height=""64"">&nbsp;</td>" & vbCrLf
        str = str & "                          </tr>" & vbCrLf
        str = str & "                          <tr>" & vbCrLf
        str = str & "                            <td><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter3.gif"" ></td>" & vbCrLf
        str = str & "                          </tr>" & vbCrLf
        str = str & "                        </table></td>" & vbCrLf
        str = str & "                      </tr>" & vbCrLf
        str = str & "                    </tbody>" & vbCrLf
        str = str & "                  </table>" & vbCrLf
        str = str & "                </td>" & vbCrLf
        str = str & "              </tr>" & vbCrLf
        str = str & "              <tr>" & vbCrLf
        ' This bottom-left image pairs with the one at the top of the first column and completes
        ' the letter frame.
        str = str & "                <td vAlign=""bottom"" height=""159""><img height=""159"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/ShowLetter.gif"" width=""4""></td>" & vbCrLf
        str = str & "              </tr>" & vbCrLf
        str = str & "            </tbody>" & vbCrLf
        str = str & "          </table>" & vbCrLf
        str = str & "        </td>" & vbCrLf
        str = str & "      </tr>" & vbCrLf
        str = str & "    </tbody>" & vbCrLf
        str = str & "</table>" & vbCrLf
        str = str & "</body>" & vbCrLf
        str = str & "</html>" & vbCrLf
        str = str & vbCrLf
        replyto = fromemail
        atime = "留言询价"
        ' The arguments are the recipient, the Formcontent sentence, the HTML body, and the
        ' inquirer's email and name. The mail is sent before the inquiry row is written, so a
        ' later failure while inserting does not undo a mail that has already gone out.
        AppFun.SendMail(toemail, Formcontent, str, fromemail, fromname)
        squery = "select * from Asean_xunjia"
        ' The table is opened with a dynamic cursor and optimistic locking so that the AddNew and
        ' Update calls below can append a row through the recordset.
        rsObj = DBMS.Execute(CStr(squery), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Formcontent = "" Or InfoID = "" Then
            ' Uses the same alert and early stop as the first check, here after the mail has been
            ' sent.
            Response.Write("<script>alert('对不起，由于系统原因您发送的邮件不成功\n请返回重新发送!');history.go(-1);</script>")
            Response.End()
        End If
        ' Each posted field is copied into the new row as received, together with the owner's
        ' email that was looked up earlier.
        rsObj.addnew()
        rsObj("Title").Value = Formcontent
        rsObj("I_id").Value = InfoID
        rsObj("Tel").Value = M_tel
        rsObj("Address").Value = M_adder
        rsObj("content").Value = content
        rsObj("Formname").Value = fromname
        rsObj("Formemail").Value = fromemail
        rsObj("toemail").Value = toemail
        rsObj("userid").Value = userid
        rsObj("M_userid").Value = M_userid
        ' Now gives the web server's local date and time for the moment the row is written.
        rsObj("s_date").Value = Now
        ' S_type is always set to 1 on rows written by this page.
        rsObj("S_type").Value = 1
        ' Update commits the new row. The recordset is then closed and released, while the
        ' connection itself stays open for Page_Loaded to close.
        rsObj.update()
        rsObj.close()
        rsObj = Nothing

    End Sub

    ''' <summary>
    ''' Closes the DBMS object that the owner lookup and the inquiry insert both ran through.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
