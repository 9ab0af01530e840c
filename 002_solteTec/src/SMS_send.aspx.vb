' Renders a page for sending a short message to one member, chosen by the id query value.
' Page_Load stores that id in Session("recvid") and loads the recipient's name, email, face and
' company into protected fields. namecard, info, c_info, c_products and jilu each read the id back
' from the session, run their own query through DBMS and return an HTML fragment or a count, so
' Page_Load has to run before any of them. Page_Loaded closes DBMS after them. Text built into SQL
' goes through SqlText, and most database text placed in markup goes through HtmlText.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Public Class SMS_send : Inherits MemberSmsPage
	''' <summary>
	''' These recipient fields are filled only by Page_Load and only when a member row matches.
	''' </summary>
	Protected recvid
	Protected recvname
	Protected recvmail
	Protected recvface
	Protected C_name
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		recvid = Request.QueryString("id")
		' The id is copied into the session because every other function reads it from there, not
		' from recvid.
		Session("recvid") = recvid
		Dim rs = DBMS.Execute("select M_name,M_face,M_Email,C_name from Asean_Member left join Asean_Company on(Asean_Company.c_userid=Asean_Member.m_userid) where M_userid='" & SqlText(Session("recvid")) & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		If Not rs.eof Then
			recvname = rs("M_name").Value
			' An empty name is shown as 匿名; if no row matches, all four fields stay unset.
			If recvname = "" Then recvname = "匿名"
			recvmail = rs("M_Email").Value
			recvface = rs("M_face").Value
			C_name = rs("c_name").Value
		End If

	End Sub
	Private Function SqlText(ByVal value As Object) As String
		' Doubles each single quote so the value can sit inside the single-quoted literals these
		' queries build.
		Return Replace(CStr(value) & "", "'", "''")
	End Function
	Private Function HtmlText(ByVal value As Object) As String
		' Convert.ToString turns null and DBNull into an empty string before encoding.
		Return Server.HtmlEncode(Convert.ToString(value))
	End Function
	''' <summary>
	''' Builds the recipient's business card table from the member row and its left-joined company
	''' row, plus two counts from c_info and c_products.
	''' </summary>
	Function namecard()
		Dim m_userid = Session("recvid")
		Dim rs = DBMS.Execute("select Asean_Member.m_habitus,Asean_Member.M_name,M_sex,C_name,C_logo,C_mode,Asean_Company.id as c_id,C_PurveyProducts,C_BuyProducts,C_mb from Asean_Member left join Asean_Company on (Asean_Member.M_userid=Asean_Company.C_userid) where M_userid='" & SqlText(m_userid) & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		' With no member row the recordset is closed and an empty card is returned.
		If rs.eof Then rs.close() : Return ""
		' One company URL serves both company links on the card.
		Dim cwurl = AppFun.GetCompanyUrl(rs("m_habitus").Value, rs("c_id").Value, m_userid)
		Dim strTemp
		strTemp = ""
		strTemp = strTemp & "<table width=""145""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
		strTemp = strTemp & "<tr>"
		strTemp = strTemp & "<td  height=""110""><table width=""120"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
		strTemp = strTemp & "<tr><td height=""90"" class=""logo"">"
		' Each optional column falls back to placeholder text when AppFun.NotNull rejects it.
		If AppFun.NotNull(rs("C_logo").Value) = True Then
			strTemp = strTemp & "<div align=center><img src=""../company/logo/" & HtmlText(rs("C_logo").Value) & """ width=150></div>"
		Else
			strTemp = strTemp & "<div align=center>该商友尚上传企业LOGO</div>"
		End If
		strTemp = strTemp & "</td></tr>"
		strTemp = strTemp & "</table></td>"
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"
		If AppFun.NotNull(rs("M_name").Value) = True Then
			strTemp = strTemp & "<td height=""21""><b><font color=""#d14800"">" & HtmlText(rs("M_name").Value) & "</font></b>" & HtmlText(rs("M_sex").Value) & "</td>"
		Else
			strTemp = strTemp & "<div align=center>该商友资料不全</div>"
		End If
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"
		If AppFun.NotNull(rs("C_name").Value) = True Then
			strTemp = strTemp & "<td height=""21""><a href=""" & cwurl & """ target=_blank><b>" & HtmlText(rs("C_name").Value) & "</b></a></td>"
		Else
			strTemp = strTemp & "<div align=center>该商友资料不全</div>"
		End If
		strTemp = strTemp & " </tr>"
		strTemp = strTemp & "<tr>"
		If AppFun.NotNull(rs("C_mode").Value) = True Then
			strTemp = strTemp & "<td height=""21""><b>类型</b>：" & HtmlText(rs("C_mode").Value) & "</td>"
		Else
			strTemp = strTemp & "<td height=""21""><b>类型</b>：资料不全</td>"
		End If
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"

		If AppFun.NotNull(rs("C_BuyProducts").Value) = True Then
			' The &nbsp; entity is stripped before taking 8 characters so it does not use up
			' the limit; the title attribute keeps the full text.
			strTemp = strTemp & "<td height=""21""><b>采购</b>：<span title=""" & HtmlText(rs("C_BuyProducts").Value) & """>" & HtmlText(Left(Replace(rs("C_BuyProducts").Value, "&nbsp;", ""), 8)) & "</span></td>"
		Else
			strTemp = strTemp & "<td height=""21""><b>采购</b>：资料不全</td>"
		End If
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"

		If AppFun.NotNull(rs("C_PurveyProducts").Value) = True Then
			' Unlike purchases, the sales text is cut to 8 characters without stripping &nbsp;, so
			' an entity near the start counts against the limit.
			strTemp = strTemp & "<td height=""21""><b>销售</b>：<span title=""" & HtmlText(rs("C_PurveyProducts").Value) & """>" & HtmlText(Left(rs("C_PurveyProducts").Value, 8)) & "</span></td>"
		Else
			strTemp = strTemp & "<td height=""21""><b>销售</b>：资料不全</td>"
		End If
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"
		' c_info and c_products each run a separate count query for the same session id.
		strTemp = strTemp & " <td height=""21"">已发布供应信息：<font color=d14800>" & c_info() & "</font> 条</td>"
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"
		strTemp = strTemp & "<td height=""21"">已发布产品信息：<font color=d14800>" & c_products() & "</font> 条</td>"
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "<tr>"
		' This row prints C_name without the NotNull check used in the rows above.
		strTemp = strTemp & "<td height=""21"">查看<a href=""" & cwurl & """ target=_blank><b><font color=""#d14800"">" & HtmlText(rs("C_name").Value) & "</font></b></a>的企业网站</td>"
		strTemp = strTemp & "</tr>"
		strTemp = strTemp & "</table>"
		rs.close()
		rs = Nothing
		Return strTemp
	End Function
	''' <summary>
	''' Renders the recipient's latest published supply entries as picture-and-title cells.
	''' </summary>
	Function info()
		Dim m_userid = Session("recvid")
		' Fetches up to 4 entries with I_Unit=1, newest id first.
		Dim rs = DBMS.Execute("select top 4 Asean_info.I_pic,Asean_info.I_title,Asean_Company.C_name,Asean_info.I_paixu,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_info.I_fbtime,Asean_info.ID as ID FROM Asean_info INNER JOIN Asean_Company ON (Asean_Company.c_Userid = Asean_info.I_Userid ) where Asean_info.I_userid='" & SqlText(m_userid) & "' and Asean_info.I_Unit=1 order by Asean_info.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Dim strTemp = "<table width=""50"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td height=""15"">&nbsp;</td></tr></table>"
		strTemp = strTemp & "<table width=""98%"" align=""center"" border=""0"" cellpadding=""3"" cellspacing=""1"" bgcolor=""#FFFFFF"">"
		' With pagesize 2 the loop below stops after two rows, so at most two of the fetched
		' entries are rendered.
		rs.pagesize = 2
		' The empty notice goes straight to Response, not into the returned markup.
		If rs.eof Then Response.Write("<span><br><br>&nbsp;&nbsp;该商友还未发布供求信息!</span>")
		Dim i As Integer, cpurl
		For i = 1 To rs.pagesize
			If rs.eof Then Exit For
			cpurl = AppFun.GetDetailUrl(rs("id").Value, "info", Nothing, True)
			strTemp = strTemp & "<tr>"
			strTemp = strTemp & "<td height=""85"" align=""center""><TABLE border=0 align=""center"" cellPadding=0 cellSpacing=1 bgColor=#999999>"
			strTemp = strTemp & "<TR>"
			strTemp = strTemp & "<TD noWrap align=middle width=80 bgColor=#ffffff height=80>"
			If Convert.ToString(rs("I_pic").Value) <> "" Then
				strTemp = strTemp & "<a href=""" & cpurl & """ target=""_blank""><img src=""" & AppConst.SiteUrl & "/upload/info/" & HtmlText(rs("I_pic").Value) & """ width=""70"" height=""70"" border=""0""></a>"
			Else
				strTemp = strTemp & "<FONT color=#666666>无图</FONT>"
			End If
			strTemp = strTemp & "</TD>"
			strTemp = strTemp & "</TR>"
			strTemp = strTemp & "</TABLE></td>"
			strTemp = strTemp & "</tr>"
			strTemp = strTemp & "<tr>"
			' The title has "(图)" and &nbsp; removed before it is cut to 10 characters, and "(图)"
			' is added back only when a picture exists; for example "New pump(图)" with a picture
			' becomes "New pump" (8 characters, untouched by Left) and then "New pump(图)".
			strTemp = strTemp & "<td height=""49"" align=""center"" style=""line-height:170%""><a href=""" & cpurl & """ target=""_blank"" style=""font:14px;font-weight: bold;"" title=""" & HtmlText(rs("I_title").Value) & """>" & "" & HtmlText(Left(Replace(Replace(rs("I_title").Value, "(图)", ""), "&nbsp;", ""), 10)) & ""
			If Convert.ToString(rs("I_pic").Value) <> "" Then
				strTemp = strTemp & "(图)"
			End If
			strTemp = strTemp & "</a><br>"
			strTemp = strTemp & "<a href=""" & cpurl & """ target=""_blank"" title=""" & HtmlText(rs("C_name").Value) & """>" & "" & HtmlText(Left(rs("C_name").Value, 10)) & "</a><br><font color=""#999999"">" & HtmlText(rs("I_FBtime").Value) & "</font></td>"
			strTemp = strTemp & "</tr>"
			rs.movenext
		Next
		rs.close()
		rs = Nothing
		strTemp = strTemp & "</table>"
		Return strTemp
	End Function

	Function c_info()
		Dim m_userid = Session("recvid")
		' Counts every info row for the user, without the I_Unit=1 filter that info applies.
		Return DBMS.ExecScalar("select count(id) as iid from Asean_info where I_userid='" & SqlText(m_userid) & "'")
	End Function

	Function c_products()
		Dim m_userid = Session("recvid")
		' Counts the user's rows in Asean_Productscn.
		Return DBMS.ExecScalar("select count(id) as iid from Asean_Productscn where p_userid='" & SqlText(m_userid) & "'")
	End Function

	''' <summary>
	''' Lists the message history from the logged-in user to the recipient.
	''' </summary>
	Function jilu()
		Dim strTemp = ""
		' Only messages from the cookie user to the recipient are taken, the newest 20 by msg_id.
		Dim sql = "select top 20 * from msg where sendnmb='" & SqlText(AppConst.CookieUserID) & "' and recvnmb='" & SqlText(Session("recvid")) & "' order by msg_id desc"
		Dim rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		If Not rs.eof Then
			Do While Not rs.eof
				strTemp = strTemp & "<font color=0000FF>" & HtmlText(rs("sendnmb").Value) & ""
				strTemp = strTemp & "&nbsp;&nbsp;(" & rs("wdate").Value & ")</font><br>"
				' Message text goes through SMSFunction.FCreplace rather than HtmlText.
				strTemp = strTemp & "" & SMSFunction.FCreplace(rs("message").Value) & "<br>"
				rs.movenext
			Loop
		Else
			' With no messages a single space goes to the response and the returned string stays
			' empty.
			Response.Write(" ")
		End If
		Return strTemp
	End Function
	Protected Sub Page_Loaded()
		' Closes the DBMS connection that every query method here uses, so this belongs after the
		' last of them.
		DBMS.Close()
	End Sub
End Class
