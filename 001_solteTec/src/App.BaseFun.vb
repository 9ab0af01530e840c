' Builds HTML paging bars for list pages, plus a few small display helpers for orders, payments
' and company profiles. ClientPagination and the main Pagination both read the current request's
' path and query string from HttpContext. They drop any existing page parameter and emit links
' that reuse the remaining parameters, so they only work during a web request. The recordset
' overloads of Pagination take the page count, current page, record count and page size from the
' recordset and forward them to the integer version. The other helpers map numeric codes to labels
' or wrap values in image and span markup.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Security.Cryptography

Partial Public Class AppFun

	'******** 分页 *********************
	' intPageCount 总页数
	' intCurrentPage 当前第几页
	' intRecordCount 总记录数
	' intPageSize 每页几条
	' StrValue ?后面带出来的参数
	' showInfoFormat Show `当前第{1}页，{3}条/页，共{0}页/{2}条记录
	'Pagination
	Public Shared Function ClientPagination(intPageCount As Integer, intRecordCount As Integer, intPageSize As Integer, Optional ByVal showInfoFormat As String = "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页",
								   Optional ByVal intCurrentPage As Integer = -1, Optional showJumpPage As Boolean = True) As String

		Dim strDot, t, n

		Dim StrTemp As String = ""

		Dim Request As System.Web.HttpRequest = System.Web.HttpContext.Current.Request

		Dim rValue As String
		rValue = Request.Url.AbsolutePath
		Dim rQuery As String = Request.Url.Query


		Dim rlist As String()
		' Splitting on both '?' and '&' leaves an empty first item for the leading '?', which the
		' loop skips.
		rlist = rQuery.Split("?"c, "&"c)

		Dim Surl As String
		Dim filelastname As String
		filelastname = rValue.Substring(rValue.LastIndexOf("/") + 1)

		' A caller-supplied page is kept only when it lies in 1..intPageCount. Otherwise the page
		' query parameter is read, defaulting to 1, and Val turns non-numeric text into 0.
		If Not (intCurrentPage > 0 AndAlso intCurrentPage <= intPageCount) Then
			intCurrentPage = Val(IsNull(Request("page"), "1"))
		End If

		Dim strTempUrl2 As String = ""
		Dim strTempUrl As String = ""
		Dim Surl_e As String = ""
		Dim Surl_t As Object = ""
		Dim Surl_n As String = ""
		' bSurl_f decides whether page 1 links to the static file without a page suffix. bIsHtm
		' decides whether all other links use the static .html pattern or the .aspx query string.
		Dim bSurl_f As Boolean = MakeHtml.IsUsable
		Dim bIsHtm As Boolean = AppConst.JtHtml
		Dim sDirect As String = System.Web.HttpContext.Current.Request.Url.LocalPath.ToLower()
		'search.aspx不用html
		If sDirect.EndsWith("search.aspx") Then
			bSurl_f = False
			bIsHtm = False
		End If

		' Each remaining parameter adds its value to the static name and its name=value pair to
		' the query form; parameters without a value, and the page parameter, are dropped. For
		' list.aspx?cat=3&page=2 this gives Surl list_3_p{0}.html, Surl_n list.aspx?cat=3&page={0}
		' and Surl_t list_3.html.
		For Each tempUrl As String In rlist
			If String.IsNullOrEmpty(tempUrl) Then
				Continue For
			End If
			Dim str As String = tempUrl
			Dim name_value As String() = str.Split("="c)
			If name_value.Length < 2 OrElse String.IsNullOrEmpty(name_value(1)) Then
				Continue For
			End If
			If name_value(0).ToLower() = "page" Then
				Continue For
			End If
			strTempUrl2 &= "_" & name_value(1)
			strTempUrl &= "&" & name_value(0) & "=" & name_value(1)
		Next

		Surl_t = strTempUrl2
		strTempUrl2 &= "_p{0}"
		Surl_n = strTempUrl & "&page={0}"

		' The extension is cut at the last dot, so filelastname must contain one; otherwise
		' LastIndexOf returns -1 and Substring throws.
		Surl = filelastname.Substring(0, filelastname.LastIndexOf("."c)) & strTempUrl2 & ".html"


		Surl_n = filelastname & "?" & Surl_n.TrimStart("?"c, "&"c)

		Surl_t = filelastname.Substring(0, filelastname.LastIndexOf("."c)) & Surl_t & ".html"

		StrTemp = "<table class=""font14b"" width=""98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
		' The jump box submits nothing itself; its script swaps {0} in the chosen URL pattern for
		' the typed page number and navigates there. The pattern is JavaScript-escaped for the
		' string literal, then HTML-escaped for the attribute.
		StrTemp &= vbCrLf & "<form method=get onsubmit=""document.location ='" & HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(CStr(IIf(bIsHtm, Surl, Surl_n)))) & "'.replace('{0}',this.jumptopage.value);return false;"">"

		StrTemp &= vbCrLf & "<tr><td height=""34"" align=""center"" style=""line-height:180%"">"
		StrTemp &= vbCrLf & "<div>"

		' In static mode page 1 is the un-suffixed Surl_t file, so the previous link from page 2
		' points there instead of to the _p1 pattern.
		If intCurrentPage = 2 AndAlso bSurl_f Then
			StrTemp &= vbCrLf & "<a href='" & HttpUtility.HtmlEncode([String].Format(Surl_t, intCurrentPage - 1)) & "' title='上一页'>上一页</a>"
		ElseIf intCurrentPage > 1 Then
			StrTemp &= vbCrLf & "<a href='" & HttpUtility.HtmlEncode([String].Format(IIf(bIsHtm, Surl, Surl_n), intCurrentPage - 1)) & "' title='上一页'>上一页</a>"
		Else
			StrTemp &= "上一页&nbsp;"
		End If
		' The window shows up to ten numbers, from four before the current page to five after,
		' clamped at 1 and at intPageCount: page 7 gives 3..12, and page 2 gives 1..7.
		t = intCurrentPage + 5
		If t - 9 < 1 Then
			n = 1
		Else
			n = t - 9
		End If
		For i = n To t
			If i <= intPageCount Then
				If i = intCurrentPage Then
					StrTemp &= vbCrLf & strDot & " <font color='#FF0000'><b>" & i & "</b></font>" & vbCrLf
				ElseIf i = 1 AndAlso bSurl_f Then
					StrTemp &= vbCrLf & strDot & " <a href='" & HttpUtility.HtmlEncode([String].Format(Surl_t, i)) & "' Class=""00009"">" & i & "</a>" & vbCrLf
				Else
					StrTemp &= vbCrLf & strDot & " <a href='" & HttpUtility.HtmlEncode([String].Format(IIf(bIsHtm, Surl, Surl_n), i)) & "' Class=""00009"">" & i & "</a>" & vbCrLf
				End If
			End If
			' strDot starts as Nothing, so the first number gets no separator; it is set after
			' each pass so every later number is preceded by a grey bar.
			strDot = " <font color='#BBBBBB'>|</font> " & vbCrLf
		Next

		If intCurrentPage < intPageCount Then
			StrTemp &= vbCrLf & "<a href='" & HttpUtility.HtmlEncode([String].Format(IIf(bIsHtm, Surl, Surl_n), intCurrentPage + 1)) & "' title='下一页'>下一页</a>"
		Else
			StrTemp &= vbCrLf & "下一页&nbsp;"
		End If
		If showJumpPage Then
			StrTemp &= vbCrLf & "&nbsp;&nbsp;直接转到"
			StrTemp &= vbCrLf & "<input type='text' name='jumptopage' value='" & intCurrentPage & "' size='4' />页" & vbCrLf
			StrTemp &= vbCrLf & "<input type='submit' name='jumptopageAction' value='确定' />" & vbCrLf
		End If
		StrTemp &= vbCrLf & "</td></tr>"

		If Not IsNull(showInfoFormat) Then
			' Placeholders are replaced with String.Replace rather than String.Format, so any
			' other braces in the format text pass through unchanged.
			showInfoFormat = showInfoFormat.Replace("{0}", intPageCount.ToString()).Replace("{1}", intCurrentPage.ToString()).Replace("{2}", intRecordCount.ToString()).Replace("{3}", intPageSize.ToString())
			' {4} and {5} are the first and last record offsets of the page, capped at the record
			' count: size 20, page 3 and 45 records give 40 and 45.
			showInfoFormat = showInfoFormat.Replace("{4}", Math.Min(intPageSize * Math.Max(intCurrentPage - 1, 0), intRecordCount).ToString()).Replace("{5}", Math.Min(intPageSize * intCurrentPage, intRecordCount).ToString())
			StrTemp &= vbCrLf & "<tr><td align='center'>" & showInfoFormat & "</td></tr>" & vbCrLf
		End If

		StrTemp &= vbCrLf & "</form></table>" & vbCrLf
		Return StrTemp
	End Function

	''' <summary>
	''' The recordset overloads pass Nothing for StrValue, so their links reuse the current
	''' request's query string.
	''' </summary>
	Public Shared Function Pagination(rs As SqlRecordset, Optional showInfoFormat As String = "当前第{1}页，{3}条/页，共{0}页/{2}条记录")
		Return Pagination(rs.PageCount, rs.CurrentPage, rs.RecordCount, rs.PageSize, Nothing, showInfoFormat)
	End Function
	Public Shared Function Pagination(rs As Adodb.Recordset, Optional showInfoFormat As String = "当前第{1}页，{3}条/页，共{0}页/{2}条记录")
		' ADODB exposes the current page as AbsolutePage.
		Return Pagination(rs.PageCount, rs.AbsolutePage, rs.RecordCount, rs.PageSize, Nothing, showInfoFormat)
	End Function

	Public Shared Function Pagination(rs As Adodb.Recordset, intCurrentPage As Integer, Optional showInfoFormat As String = "当前第{1}页，{3}条/页，共{0}页/{2}条记录")
		Return Pagination(rs.PageCount, intCurrentPage, rs.RecordCount, rs.PageSize, Nothing, showInfoFormat)
	End Function


	Public Shared Function Pagination(intPageCount As Integer, intCurrentPage As Integer, intRecordCount As Integer, intPageSize As Integer,
									  Optional StrValue As String = Nothing, Optional ByVal showInfoFormat As String = "当前第{1}页，{3}条/页，共{0}页/{2}条记录")

		Dim strDot, t, n

		Dim StrTemp As Object = ""

		If intPageCount <= 0 Then
			' With no page count given, it is derived by rounding up: 45 records at 20 per page
			' gives Ceiling(2.25) = 3.
			intPageCount = CType(System.Math.Ceiling((CType(intRecordCount, Double) / CType(intPageSize, Double))), Integer)
		End If
		' A negative current page means the last page, but only when there is at least one page
		' and one record.
		If intCurrentPage < 0 AndAlso intPageCount > 0 AndAlso intRecordCount > 0 Then
			intCurrentPage = intPageCount
		End If

		If IsNull(StrValue) Then    '如果没有指定网址

			StrValue = System.Web.HttpContext.Current.Request.Url.Query
			' The query is made to start with '&' and every page=N pair is removed, so it can be
			' appended after ?page=N: ?page=2&cat=3 becomes &cat=3.
			StrValue = Regex.Replace(StrValue, "^\?", "&")
			StrValue = Regex.Replace(StrValue, "&page=\d+", "")
		End If

		Dim filelastname As String = System.IO.Path.GetFileName(System.Web.HttpContext.Current.Request.Path)
		filelastname = HttpUtility.HtmlEncode(filelastname)
		' Both parts are HTML-encoded because they are written straight into single-quoted href
		' attributes.
		StrValue = HttpUtility.HtmlEncode(StrValue)

		' The first and previous links are Webdings glyphs whose title attributes name them. A
		' current page of 1 or less, including a negative one left unresolved, is forced to 1 and
		' shows them as plain text.
		If intCurrentPage > 1 Then
			'1. 最前页 2. 上一页
			StrTemp = "<a href='" & filelastname & "?page=1" & StrValue & "' title='最前页' Class=""00009""><font face='Webdings'>9</font></a>" & vbCrLf
			StrTemp &= "<a href='" & filelastname & "?page=" & (intCurrentPage - 1) & StrValue & "' title='上一页' Class=""00009""><font face='Webdings'>7</font></a>" & vbCrLf
		Else
			intCurrentPage = 1
			StrTemp = "<font face='Webdings'>9</font>" & vbCrLf
			StrTemp &= "<font face='Webdings'>7</font>" & vbCrLf
		End If

		' Same ten-number window as in ClientPagination.
		t = intCurrentPage + 5
		If t - 9 < 1 Then
			n = 1
		Else
			n = t - 9
		End If
		For i = n To t
			If i <= intPageCount Then
				If i = intCurrentPage Then
					StrTemp &= strDot & " <font color='#FF0000'><b>" & i & "</b></font>" & vbCrLf
				Else
					StrTemp &= strDot & " <a href='" & filelastname & "?page=" & i & StrValue & "' Class=""00009"">" & i & "</a>" & vbCrLf
				End If
			End If
			strDot = " <font color='#BBBBBB'>|</font> " & vbCrLf
		Next

		'4.下一页 5. 最后页
		If intCurrentPage < intPageCount Then
			StrTemp &= " <a href='" & filelastname & "?page=" & (intCurrentPage + 1) & StrValue & "' title='后一页' Class=""00009""><font face='Webdings'>8</font></a>" & vbCrLf
			StrTemp &= "<a href='" & filelastname & "?page=" & intPageCount & StrValue & "' title='最后页' Class=""00009""><font face='Webdings'>:</font></a>" & vbCrLf
		Else
			StrTemp &= " <font face='Webdings'>8</font>" & vbCrLf
			StrTemp &= "<font face='Webdings'>:</font></a>" & vbCrLf
		End If

		Dim aaa As Object

		' The info text goes in the left cell when a format is given, and the links go in the
		' right cell.
		aaa = "<table width='100%' border='0' cellspacing='0' cellpadding='0'><tr>" & vbCrLf

		If Not IsNull(showInfoFormat) Then
			showInfoFormat = showInfoFormat.Replace("{0}", intPageCount.ToString()).Replace("{1}", intCurrentPage.ToString()).Replace("{2}", intRecordCount.ToString()).Replace("{3}", intPageSize.ToString())
			showInfoFormat = showInfoFormat.Replace("{4}", Math.Min(intPageSize * Math.Max(intCurrentPage - 1, 0), intRecordCount).ToString()).Replace("{5}", Math.Min(intPageSize * intCurrentPage, intRecordCount).ToString())
			aaa &= "<td align='left'>" & showInfoFormat & "</td>" & vbCrLf
		End If

		aaa &= "<td align='right'>" & StrTemp & "</td>" & vbCrLf
		aaa &= "</tr></table>" & vbCrLf

		Return aaa
	End Function
	'获取支付类型
	Public Shared Function GetPaymentTypeName(paymentType)
		' Code 2 and any unlisted value fall through to the postal remittance label.
		Select Case paymentType
			Case 1
				Return "支付宝"
			Case 3
				Return "工商银行"
			Case 4
				Return "招商银行"
			Case 5
				Return "农业银行"
			Case 6
				Return "建设银行"
			Case 7
				Return "中国银行"
			Case 8
				Return "交通银行"
			Case 9
				Return "兴业银行"
			Case 10
				Return "民生银行"
			Case 11
				Return "浦东发展"
			Case 12
				Return "广东发展"
			Case 13
				Return "深圳发展"
			Case 14
				Return "中信银行"
			Case 15
				Return "光大银行"
			Case 16
				Return "华夏银行"
			Case Else
				Return "邮政汇款"
		End Select
	End Function
	'获取订单状态
	Public Shared Function GetOrderType(ordertype)
		' 0 and any value other than 1, 2 or 3 read as unprocessed.
		Select Case ordertype
			Case 1
				Return "已收款"
			Case 2
				Return "已发货"
			Case 3
				Return "已完成"
			Case Else
				Return "未处理"
		End Select
	End Function

	Private Shared Function C_logo(pic) As String
		' A null picture falls back to the skin's NoLogo.gif; otherwise the encoded file name is
		' loaded from company/Logo at a fixed 180 by 60.
		If IsNull(pic) Then
			Return "<img src=""" & AppConst.SiteUrl & "/" + AppConst.SkinPath & "/NoLogo.gif"">"
		End If
		Return "<img src=""" + AppConst.SiteUrl & "/company/Logo/" & System.Web.HttpUtility.HtmlEncode(CStr(pic)) & """ border=0 width=180 height=60>"
	End Function

	Private Shared Function profile_pic(pic) As String
		If IsNull(pic) Then
			Return ""
		Else
			' The onload script limits whichever side is larger: portrait images get height 260,
			' and all others get width 300.
			Return "<img src=" + AppConst.SiteUrl & "/company/workshop/" & pic & "  align=""right"" hspace=""5"" vspace=""5"" border=""0"" onload='javascript:if(this.height>this.width){this.height=260}else{this.width=300}'>"
		End If
	End Function

	Private Shared Function detail(userid)
		' Single quotes are doubled because the id is concatenated into the quoted SQL literals
		' below.
		Dim safeUserid As String = Replace(userid & "", "'", "''")
		' Four counts for the user: info rows of type 1 and type 2, and product rows with P_safe 0
		' and 1. The returned text shows them as supply, purchase, product and encrypted-product
		' totals.
		Dim cid = DBMS.ExecScalar("select count(id) as cid from Asean_info where I_type=1 and I_userid='" & safeUserid & "'")
		Dim bid = DBMS.ExecScalar("select count(id) as cid from Asean_info where I_type=2 and I_userid='" & safeUserid & "'")
		Dim prid = DBMS.ExecScalar("select count(id) as cid from Asean_Productscn where P_safe=0 and P_userid='" & safeUserid & "'")
		Dim prid2 = DBMS.ExecScalar("select count(id) as cid from Asean_Productscn where P_safe=1 and P_userid='" & safeUserid & "'")
		Return "<span class=""wedding-font"">4</span>供应信息共 <span class=""A_font"" style=""color:ff6600;font-weight:bold;"">" & cid & " </span>条 求购信息共 <span class=""A_font"" style=""color:ff6600;font-weight:bold;"">" & bid & " </span>条 产品共 <span class=""A_font"" style=""color:ff6600;font-weight:bold;"">" & prid & " </span>条 加密产品共 <span class=""A_font"" style=""color:ff6600;font-weight:bold;"">" & prid2 & "</span> 条  "
	End Function

	Private Shared Function language(unit, cid, cuserid)
		' Always returns an empty string; the arguments are ignored.
		Return ""
	End Function

End Class
