Imports System
Imports System.Collections.specialized
Imports System.Web.UI.WebControls
Imports System.Web.Security
Public Class Sitemb_New_Products
	Inherits SafePage
	''' <summary>
	''' Holds the product recordset opened in GetProductHtml so that Page_Loaded can close it after
	''' rendering.
	''' </summary>
	Protected rsp As ADODB.Recordset
	''' <summary>
	''' Gates the whole page: a visitor without a valid password ticket for the requested userid is
	''' sent to the password page instead.
	''' </summary>
	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim userid = Request("userid")
		Dim cookpwd = AppFun.GetCookie("Strsafe_pwd", Nothing)
		' The cookie holds the encrypted ticket written by New_ProductsPwd; a missing cookie, one
		' that fails to decrypt, or one issued for another userid all lead to the redirect.
		If AppFun.IsNull(cookpwd) OrElse Not IsPwdTicketFor(cookpwd, userid) Then
			' Passing True ends the response, so nothing below runs for an unauthorised request.
			Response.Redirect("New_ProductsPwd.aspx?userid=" & UrlPart(userid) & "", True)
		End If
	End Sub
	Private Function IsPwdTicketFor(ByVal cookpwd, ByVal userid) As Boolean
		Try
			' Decrypt throws on malformed text, which the Catch turns into False rather than an
			' error page.
			Dim ticket As FormsAuthenticationTicket = FormsAuthentication.Decrypt(CStr(cookpwd))
			' Names compare case-insensitively, so a ticket for "ABC" also opens userid "abc".
			Return ticket IsNot Nothing AndAlso LCase(ticket.Name) = LCase(CStr(userid) & "")
		Catch ex As Exception
			Return False
		End Try
	End Function
	Private Function UrlPart(ByVal s) As String
		' UrlEncode leaves apostrophes unchanged, so they become %27 to keep the value from ending
		' the single-quoted href attributes it is placed in.
		Return Replace(Server.UrlEncode(CStr(s) & ""), "'", "%27")
	End Function
	''' <summary>
	''' Builds the page markup as one string: first a row of links to the member's own product
	''' categories, then a paged grid of that member's products, three per row.
	''' </summary>
	Protected Function GetProductHtml()
		Dim userid = Request.QueryString("userid")
		Dim rs = DBMS.Execute("select * from Asean_MemberClass where MC_Userid='" & Replace(userid, "'", "''") & "' order by MC_OrderBy desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Dim html
		html = "	<table style='width:555' border='0' align='center' cellpadding='0' cellspacing='0'>"
		html = html & vbCrLf & "      <tr>"
		html = html & vbCrLf & "        <td style='height:10'></td>"
		html = html & vbCrLf & "      </tr>"
		html = html & vbCrLf & "    </table>"
		html = html & vbCrLf & "	<table style='width:96%' border='0' align='center' cellpadding='2' cellspacing='1' class='lrtt'>"
		html = html & vbCrLf & "      <tr>"
		html = html & vbCrLf & "        <td class='T_bg' style='padding-left:5px'>" & "产品分类："
		If rs.EOF Then
			html = html & vbCrLf & "没有添加分类..."
		Else
			While Not rs.EOF
				' JtHtml picks .html-style links; otherwise the same target is reached through
				' query-string parameters.
				If AppConst.JtHtml Then
					html = html & "·<a href='New_Products." & UrlPart(userid) & "." & rs("id").Value & ".html'>" & Server.HtmlEncode(rs("MC_Name").Value & "") & "</a>"
				Else
					html = html & "·<a href='New_Products.aspx?userid=" & UrlPart(userid) & "&P_MyClassID=" & rs("id").Value & "'>" & Server.HtmlEncode(rs("MC_Name").Value & "") & "</a>"
				End If
				rs.MoveNext()
			End While
		End If
		html = html & vbCrLf & "      </td></tr>"
		html = html & vbCrLf & "    </table>"
		rs.Close()
		rs = Nothing
		' Only products with P_safe=1 are listed, newest first; the category filter is added only
		' when P_MyClassID is present.
		Dim sqlstr = "select P_name,id,P_smallPic,Isprice,P_pattern from Asean_Productscn where P_Userid='" & Replace(userid, "'", "''") & "' and P_safe=1"
		Dim MyClassID = Request("P_MyClassID")
		If Not AppFun.IsNull(MyClassID) Then
			sqlstr = sqlstr & " and P_MyClassID='" & Replace(MyClassID, "'", "''") & "'"
		End If
		sqlstr = sqlstr & " order by id desc"
		rsp = DBMS.Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		html = html & vbCrLf & "			<table style=""width:96%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
		html = html & vbCrLf & "      <tr>"
		html = html & vbCrLf & "        <td style=""height:10"" colspan=""3""></td>"
		html = html & vbCrLf & "      </tr>"
		html = html & vbCrLf & "      <tr>"
		html = html & vbCrLf & "        <td style=""width:32%"" valign=""center"" align=""center"">"
		If rsp.EOF Then
			html = html & vbCrLf & "<li>暂无相关信息!</li>"
		Else
			rsp.PageSize = 18
			' A page number past the end is clamped to the last page: 40 products at 18 per page
			' give PageCount 3, so page=5 shows page 3 with records 37 to 40.
			Dim pageNo = AppFun.IsNull(Request("page"), 1)
			If Val(pageNo) > rsp.PageCount Then pageNo = rsp.PageCount
			rsp.AbsolutePage = pageNo
			Dim j
			For j = 1 To rsp.PageSize
				If rsp.EOF Then Exit For
				html = html & vbCrLf & "		<table style='background-color:#D9D9D9; height:100; width:100' border='0' align='center' cellpadding='2' cellspacing='1'>"
				html = html & vbCrLf & "          <tr>"
				html = html & vbCrLf & "            <td style='background-color:#FFFFFF'><div align='center'>"
				' A product without a small picture shows a text placeholder in place of the
				' linked image.
				If AppFun.IsNull(rsp.Fields("P_smallpic").Value) Then
					html = html & vbCrLf & "                <font color='#666666'>" & "无图" & "</font>"
				Else
					If AppConst.JtHtml Then
						html = html & vbCrLf & "                <a href='Products_detail." & rsp.Fields("id").Value & ".html'><img src='" & AppConst.SiteUrl & "/upload/info/" & rsp.Fields("P_smallPic").Value & "' width='80' height='80' border='0' /></a>"
					Else
						html = html & vbCrLf & "                <a href='Products_detail.aspx?id=" & rsp.Fields("id").Value & "'><img src='" & AppConst.SiteUrl & "/upload/info/" & rsp.Fields("P_smallPic").Value & "' width='80' height='80' border='0' /></a>"
					End If
				End If
				html = html & vbCrLf & "            </div></td>"
				html = html & vbCrLf & "          </tr>"
				html = html & vbCrLf & "        </table>"
				html = html & vbCrLf & "		<table style='width:166' border='0' align='center' cellpadding='0' cellspacing='0'>"
				html = html & vbCrLf & "            <tr>"
				If AppConst.JtHtml Then
					html = html & vbCrLf & "              <td style='height:22'><div align='center'><a href='Products_detail." & rsp.Fields("id").Value & ".html'><font color='#666666'>" & Server.HtmlEncode(rsp.Fields("P_name").Value & "") & "</font></a></div></td>"
				Else
					html = html & vbCrLf & "              <td style='height:22'><div align='center'><a href='Products_detail.aspx?id=" & rsp.Fields("id").Value & "'><font color='#666666'>" & Server.HtmlEncode(rsp.Fields("P_name").Value & "") & "</font></a></div></td>"
				End If
				html = html & vbCrLf & "            </tr>"
				html = html & vbCrLf & "          </table>"
				rsp.MoveNext()
				' Stopping after the last record avoids opening an empty trailing cell.
				If rsp.EOF Then Exit For
				' After every third item the row is closed and a new one started; otherwise the
				' next item opens a cell in the same row.
				If (j Mod 3) = 0 Then
					html = html & vbCrLf & "    </td></tr>"
					html = html & vbCrLf & "    <tr><td style=""width:32%"" valign=""top"">"
				Else
					html = html & vbCrLf & "    </td>"
					html = html & vbCrLf & "    <td style=""width:32%"" valign=""top"">"
				End If
			Next
			' Pads the first row to three columns when the whole result has fewer than three
			' records, so one product adds two empty cells; with three or more records the loop
			' does not run.
			For j = rsp.RecordCount + 1 To 3
				html = html & vbCrLf & "    </td><td style=""width:32%"" valign=""top"">"
			Next
		End If
		html = html & vbCrLf & "</td></tr></table>"
		GetProductHtml = html
	End Function
	''' <summary>
	''' Releases the product recordset and the connection; rsp is set only in GetProductHtml, so
	''' this relies on that having run first.
	''' </summary>
	Protected Sub Page_Loaded()
		rsp.Close()
		rsp = Nothing
		DBMS.Close()
	End Sub
End Class
