''' <summary>
''' A member publishes a supply-and-demand entry through this page. Page_Load reads the member's
''' level and how many Asean_info rows they already own, and redirects to the error page once that
''' count reaches the level's cap. It then opens Rs with the member's contact and company details. A
''' post with send=isok runs Exhale, which flags the uploaded picture and adds points in
''' Asean_jifeng. Exhale then inserts the entry, mails a confirmation through SendInfoMail using the
''' name and email Page_Load stored, and shows an alert. Page_Loaded closes Rs and the connection
''' afterwards.
''' </summary>
Public Class user_user_info_add
    Inherits MemberLoginPage

	''' <summary>
	''' Member contact fields plus C_name from a left join, so C_name is null when the member has no
	''' Asean_Company row; it stays open until Page_Loaded closes it.
	''' </summary>
	Protected Rs
	''' <summary>
	''' Filled by Page_Load on every request; SendInfoMail reads them, so a mail sent from Exhale
	''' depends on Page_Load having run first in the same request.
	''' </summary>
	Protected StrM_Name, StrM_email

	''' <summary>
	''' Set to "ok" for levels 11 and 6 and to "no" for level 3; any other level leaves it unset.
	''' </summary>
	Protected p_view
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim Rsa As String, strSql As String
		Dim RsMember As ADODB.Recordset
		Dim Rdb
		' Single quotes in the cookie user id are doubled so the value stays inside the SQL string
		' literal.
		Rsa = "select id,M_Habitus,M_email,M_name from Asean_Member where M_userid='" & Replace(CookieUserID, "'", "''") & "'"
		RsMember = DBMS.Execute(Rsa, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		' This expects exactly one member row for the cookie user; on an empty recordset ADO
		' raises an error when a field is read.
		StrM_Name = RsMember.Fields("M_name").Value
		StrM_email = RsMember.Fields("M_email").Value
		' Only the number of rows matters here; the keyset cursor gives a usable recordcount for
		' the cap checks below.
		strSql = "select I_userid from Asean_info where I_userid='" & Replace(CookieUserID, "'", "''") & "'"
		Rdb = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

		' Each level is compared with its own cap: 11 with Infonum03, 6 with Infonum02, 3 with
		' Infonum01. For example, a level-6 member with 5 entries and Infonum02 = 5 is redirected
		' because 5 >= 5. Any other level is not capped.
		If RsMember.Fields("M_Habitus").Value = 11 Then
			p_view = "ok"
			If Rdb.recordcount >= Infonum03 Then
				' Response.End stops the request after the redirect, so a capped member never
				' reaches Exhale.
				Response.Redirect("User_system_error.aspx" & "?Action=info")
				Response.End()
			End If
		Else
			If RsMember.Fields("M_Habitus").Value = 6 Then
				p_view = "ok"
				If Rdb.recordcount >= Infonum02 Then
					Response.Redirect("User_system_error.aspx" & "?Action=info")
					Response.End()
				End If
			Else
				If RsMember.Fields("M_Habitus").Value = 3 Then
					p_view = "no"
					If Rdb.recordcount >= Infonum01 Then
						Response.Redirect("User_system_error.aspx" & "?Action=info")
						Response.End()
					End If
				End If
			End If
		End If
		' Both lookup recordsets are released before Rs is opened, so only Rs is still open when
		' Page_Loaded runs.
		RsMember.Close()
		RsMember = Nothing
		Rdb.Close()
		Rdb = Nothing
		Rs = DBMS.Execute("Select M_Name,M_Email,M_Tel,M_Fax,M_Combined,M_Adder,C_name From Asean_Member m Left Join Asean_Company c on (m.M_userid=c.c_userid) where m.M_Userid='" & Replace(CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    	' Exhale runs only on a post that carries send=isok, and only after the cap check above
    	' has passed.
    	If Request.Form("send") = "isok" Then Call Exhale()
    End Sub
    Public Sub Exhale()
      Dim I_Type, IP, RS2, RsJifeng, I_title, I_Keyword, I_JzTime, I_explain, I_specification, I_CountNumber, I_packageexplain, I_Pic, I_smallPic, I_BigClassId, I_SmallClassId
        Dim I_company, I_pic2, I_pic3, I_UserId

        I_Type = Request.Form("I_Type")
        I_title = Request.Form("I_title")
        ' CLng throws on an empty or non-numeric value, so a missing category selection aborts the
        ' publish before anything is written.
        I_BigClassId = CLng(Request.Form("s1"))
        I_SmallClassId = CLng(Request.Form("s2"))
        ' The three keyword boxes are always joined with two commas, so only "a" filled in gives
        ' "a,,".
        I_Keyword = Trim(Request.Form("I_Keyword")) & "," & Trim(Request.Form("I_KeywordB")) & "," & Trim(Request.Form("I_KeywordC"))
        I_JzTime = CLng(Request.Form("I_JzTime"))
        ' The posted number of days becomes an expiry date. For example, 30 posted today gives
        ' today plus 30 days, and the same variable then holds a date.
        I_JzTime = DateAdd("d", I_JzTime, Date.Today)
        I_explain = Request.Form("I_explain")
        I_specification = Request.Form("I_specification")
        I_CountNumber = Request.Form("I_CountNumber")
        I_packageexplain = Request.Form("I_packageexplain")
        I_Pic = Request.Form("I_Pic")
        I_smallPic = Request.Form("I_smallPic")
		I_company = Request.Form("company")


		' The extra pictures are stored as "large|small" pairs, for example "p2.jpg|p2_s.jpg".
		I_pic2 = IIf(IsNull(Request.Form("I_pic2")), Nothing, Request.Form("I_pic2") & "|" & Request.Form("I_smallpic2"))
		I_pic3 = IIf(IsNull(Request.Form("I_pic3")), Nothing, Request.Form("I_pic3") & "|" & Request.Form("I_smallpic3"))


		'图片校准
		ModAsean_memberpic(I_Pic)
		I_UserId = CookieUserID
		' Holds one points row per user. The pessimistic lock lets the branches below add a row or
		' update D_num in place.
		RsJifeng = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
		' A user's first publish only creates the row, with a one-day window and no points added.
		' Later publishes add C_Publish_Info, or double it for type 2. For example, C_Publish_Info
		' = 5 and type 2 adds 10.
		If RsJifeng.eof Then
		RsJifeng.addnew()
		RsJifeng("D_userid").Value = CookieUserID
		RsJifeng("D_starttime").Value = Now
		RsJifeng("D_endtime").Value = Date.Now.AddDays(1)
		RsJifeng("D_ip").Value = Request.ServerVariables("REMOTE_ADDR")
		RsJifeng.update()
		ElseIf I_Type = 2 Then
		RsJifeng("D_num").Value = RsJifeng("D_num").Value + C_Publish_Info * 2
		RsJifeng.update()
		Else
		RsJifeng("D_num").Value = RsJifeng("D_num").Value + C_Publish_Info
		RsJifeng.update()
		End If
		RsJifeng.close()
		RsJifeng = Nothing

		' The forwarded-for header is preferred, and REMOTE_ADDR is used only when that header is
		' empty.
		IP = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
		If IP = "" Then IP = Request.ServerVariables("REMOTE_ADDR")
		' A table name is passed instead of a query, opening Asean_info with a dynamic cursor so
		' AddNew can append a row.
		RS2 = DBMS.Execute("Asean_info", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        RS2.AddNew()
		RS2("I_Type").Value = I_Type
        RS2("I_title").Value = I_title
        RS2("I_BigClassId").Value = I_BigClassId
        RS2("I_SmallClassId").Value = I_SmallClassId
        RS2("I_Keyword").Value = I_Keyword
        RS2("I_JzTime").Value = I_JzTime
        RS2("I_explain").Value = I_explain
        RS2("I_specification").Value = I_specification
        RS2("I_CountNumber").Value = I_CountNumber
        RS2("I_packageexplain").Value = I_packageexplain
        RS2("I_Pic").Value = I_Pic
        RS2("I_smallPic").Value = I_smallPic
		RS2("I_Userid").Value = CookieUserID
        RS2("I_company").Value = I_company
        ' New entries start with member flag, sort order and hits at zero, and I_fbtime holds the
        ' date without a time.
        RS2("I_member").Value = 0
        RS2("I_paixu").Value = 0
        RS2("I_hits").Value = 0
        RS2("I_ip").Value = IP
        RS2("I_fbtime").Value = Date.Today
        RS2("I_pic_2").Value = I_pic2
        RS2("I_pic_3").Value = I_pic3
        RS2.Update()
        ' The mail is sent only after Update returns; an insert that throws stops before any mail
        ' or alert.
        SendInfoMail()
        ' The alert sends the user on to User_info_list.aspx once it is shown.
        Call ShowAlertMessage("您的供求商机已成功发布，我们会在24小时内审核后您的信息，审核后将正式对外公布!相关信息已发送到您的邮箱，请注意查收！", "User_info_list.aspx", True)
    End Sub
    ''' <summary>
    ''' Marks the picture-library row whose P_Filename matches the main picture by setting P_LikeTo
    ''' = 1. An empty filename skips the update. On Error Resume Next turns a failing update into an
    ''' error message instead of an exception, and the resume stays in effect for the rest of the
    ''' sub.
    ''' </summary>
    Public Sub ModAsean_memberpic(ByVal FileName)
        If FileName <> "" Then
            On Error Resume Next
            DBMS.ExecNonQuery("Update Asean_memberpic Set P_LikeTo=1 Where P_Filename='" & Replace(FileName, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If Err.Number <> 0 Then Call ShowErrorMessage("对不起！程序在写入图片库的过程中发生了错误！|请与管理员联系！|")
        End If
    End Sub

	''' <summary>
	''' Builds an HTML confirmation from the site settings and the posted title, then sends it to
	''' the member. When TrueMail is False, it returns at once and nothing is sent.
	''' </summary>
	Sub SendInfoMail()

		Dim m_userEmail, strSubject, strContent
        If TrueMail = False Then Exit Sub

		' Concatenating with "" turns a Nothing or null email into an empty string rather than
		' passing a null to SendMail.
		m_userEmail = "" & StrM_email & ""
        strSubject = "您在" & SiteName & "发布的" & Request.Form("I_title") & "已提交成功!"

		' The markup declares gb2312 as its charset, so the Chinese text and styles are built for
		' that encoding.
		strContent = "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">"
        strContent = strContent & "<title>" & SiteName & "</title>"
        strContent = strContent & "<style type=""text/css""><!--"
        strContent = strContent & "td{font-family: ""宋体"";font-size: 14px;text-decoration: none;}"
        strContent = strContent & ".line {border-bottom-width: 1px;border-bottom-style: solid;border-bottom-color: #f5f5f5;}"
        strContent = strContent & ".style3 {font-size: 12px;color: " & SkinColor & "}"
        strContent = strContent & ".style7 {font-size: 12px}"
        strContent = strContent & "a.a:link {font-family: ""宋体"";color: #000000;text-decoration: none;}"
        strContent = strContent & "a.a:visited {font-family: ""宋体"";color: #000000;text-decoration: none;}"
        strContent = strContent & "a.a:hover {font-family: ""宋体"";color: #000000;text-decoration: underline;}"
        strContent = strContent & ".style8 {color: #999999;font-size: 12px}"
        strContent = strContent & "--></style>"
        strContent = strContent & "</head><body>"
        strContent = strContent & "<table width=""464"" border=""0"" align=""center"" cellPadding=""1"" cellSpacing=""0"" bgColor=""" & SkinColor & """>"
        strContent = strContent & "<tbody>"
        strContent = strContent & "<tr>"
        strContent = strContent & "<td>"
        strContent = strContent & "<table cellSpacing=""0"" cellPadding=""0"" width=""100%"" bgColor=""#ffffff"" border=""0"">"
        strContent = strContent & "<tbody><tr>"
        strContent = strContent & "<td vAlign=""top"" width=""4""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter1.gif"" width=""4""></td>"
        strContent = strContent & "<td  vAlign=""top"" width=""460""  rowSpan=""2"">"
        strContent = strContent & "<table height=""332"" cellSpacing=""0"" cellPadding=""0"" width=""460"" border=""0"">"
        strContent = strContent & "<tbody><tr><td width=""460"" align=""middle"" valign=""top"">"
        strContent = strContent & "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strContent = strContent & "<tr><td><table width=""98%"" border=""0"" align=""center"" cellPadding=""0"" cellSpacing=""0"">"
        strContent = strContent & "<tbody><tr>"
        strContent = strContent & "<td width=""43%"" rowSpan=""2"" align=""center""><a href=" & SiteUrl & " target=_blank><img src=" & SiteUrl & "/images/system/" & SiteLogo & " alt=""" & SiteName & """ " & " border=0></a></td>"
        strContent = strContent & "<td vAlign=""bottom"" width=""57%"" height=""38"">&nbsp;</td>"
        strContent = strContent & "</tr><tr>"
        strContent = strContent & "<td width=""57%"" height=""30""><div align=""center"" class=""style7"">"
        strContent = strContent & "<div align=""left"">----" & SiteTitle & "</div>"
        strContent = strContent & "</div></td>"
        strContent = strContent & "</tr>"
        strContent = strContent & "</tbody>"
        strContent = strContent & "</table></td>"
        strContent = strContent & "</tr><tr>"
        strContent = strContent & "<td valign=""top""><table width=96% border=0 align=center cellpadding=0 cellspacing=0>"
        strContent = strContent & "<tr valign=""top""><td width=""100%""><hr size=""1"" noshade></td>"
        ' The member name is HTML-encoded before it is inserted, so markup in the name shows as
        ' text.
        strContent = strContent & "</tr><tr><td height=30 class=line>尊敬的" & Server.HtmlEncode("" & StrM_Name) & ":</td>"
        strContent = strContent & "</tr><tr>"
        ' Only the first 10 characters of the title are shown, encoded, and "..." is always
        ' appended. A 14-character title shows its first 10 characters, and a 6-character title
        ' still ends with "...".
        strContent = strContent & "<td height=30><div align=left>&nbsp;&nbsp;&nbsp;&nbsp;恭喜您，您在" & SiteName & "发布的" & ChrW(8220) & "<font color=red>" & Server.HtmlEncode(Left("" & Request.Form("I_title"), 10)) & "...</font>" & ChrW(8221) & "，<br>"
        strContent = strContent & "</div></td></tr><tr>"
        strContent = strContent & "<td height=30 class=line>已提交成功，我们的服务人员会在一个工作日为您进行审核！</td>"
		strContent = strContent & "</tr><tr><td height=30 class=line>&nbsp;&nbsp;&nbsp;&nbsp;审核通过后，您可以用以下三种方法查看：</td>"
        strContent = strContent & "</tr><tr><td height=30 class=line style=""padding-left:50px"">① 通过搜索查找看自己的信息是否已经上网。</td>"
        strContent = strContent & "</tr><tr>"
        strContent = strContent & "<td height=30 class=line style=""padding-left:50px"">② 您可以到&quot;商业机会&quot;栏目中，根据对应的分类进行查看。</td>"
        strContent = strContent & "</tr><tr>"
        strContent = strContent & "<td height=30 class=line style=""padding-left:50px"">③ 您可以到企业大全，找到自己的企业网站去查看。</td>"
        strContent = strContent & "</tr><tr><td height=30 class=line><div align=""center"">如果有任何疑问，欢迎给<a href=" & SiteUrl & "/Aboutme.aspx target=_blank>我们留言</a>,我们将尽快给您回复！</div></td>"
        strContent = strContent & "</tr></table>"
        strContent = strContent & "<table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strContent = strContent & "<tr><td height=""26"" valign=""bottom""><hr size=""1"" noshade></td>"
        strContent = strContent & "</tr><tr>"
        strContent = strContent & "<td height=""35""><div align=""center"" class=""style7"">"
        strContent = strContent & "<div align=""left"">服务热线:" & SiteTel & " 客服QQ:" & SiteWebQQ & "<br> "
        strContent = strContent & "" & SiteTitle & "<br>"
        strContent = strContent & "</div></div></td></tr><tr>"
        strContent = strContent & "<td height=""25""><div align=""right""><span class=""style7""><a href=""" & SiteUrl & """ target=""_blank"" class=""a"">" & SiteName & "</a>&nbsp;&nbsp;&nbsp;</span></div></td>"
        strContent = strContent & "</tr></table></td></tr><tr>"
        strContent = strContent & "<td height=""4"" valign=""bottom""><table cellSpacing=""0"" cellPadding=""0"" width=""442"" border=""0"">"
        strContent = strContent & "<tbody><tr><td vAlign=""bottom"" height=""4""><img height=""4"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter2.gif"" width=""243""></td>"
        strContent = strContent & "</tr></tbody></table></td></tr></table></td>"
        strContent = strContent & "<td vAlign=""top"" width=""18"" bgColor=""" & SkinColor & """><table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strContent = strContent & "<tr><td height=""64"">&nbsp;</td></tr><tr><td><img src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter3.gif"" ></td>"
        strContent = strContent & "</table></td></tr></tbody></table></td></tr><tr>"
        strContent = strContent & "<td vAlign=""bottom"" height=""2""><img height=""159"" src=""" & SiteUrl & "/" & SkinPath & "/ShowLetter.gif"" width=""4""></td>"
        strContent = strContent & "</tr>"
        strContent = strContent & "</tbody></table></td></tr></tbody></table></body></html>"


        ' The recipient is the email Page_Load read from Asean_Member, not anything posted with
        ' the form.
        Call SendMail(m_userEmail, strSubject, strContent)
    End Sub
    ''' <summary>
    ''' Closes Rs and then the shared DBMS connection, so it must run after any reading of Rs and
    ''' after Exhale's database work.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close() : Rs = Nothing
		DBMS.Close()
    End Sub
End Class
