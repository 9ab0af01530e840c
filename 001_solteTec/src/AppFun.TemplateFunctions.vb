' Builds HTML fragments for view pages and provides two public helpers: a dynamic tag runner and a
' mail sender. member_logo turns a membership level number into a linked logo image. channeldh
' builds a navigation bar from fixed links plus channel rows read from the database. product lays
' out one user's recommended products in rows of four cells. SQLTAG looks up a tag's type name in
' a table, creates it by reflection as a DynamicTag, feeds it the split arguments and returns its
' content. SendMail wraps string addresses into MailAddress objects and hands off to an overload
' that takes MailAddress values.
Imports b2b.DBMS
Imports b2b.Config
Imports System.Security.Cryptography
Imports System.Web
Imports System.Configuration.ConfigurationSettings
imports b2b.Mail

partial public Class AppFun


    ''' <summary>
    ''' 生成View页面logo
    ''' </summary>
    Private Shared Function member_logo(ByVal unit As Object) As Object
        ' Only levels 0, 3, 6 and 11 produce markup. Level 0 links to the member update page, and
        ' the other three link to help pages with different logo images.
        Select Case unit
            Case 0
                Return "<a target=_blank href=" & AppConst.SiteUrl & "/" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=User_system_updata.aspx><img src=" & AppConst.SiteUrl & "/images/no_logo_30x150.gif border=0></a>"
            Case 3
                Return "<a target=_blank href=" & AppConst.SiteUrl & "/help/detail.aspx?id=10009><img src=" & AppConst.SiteUrl & "/images/free_logo_30x150.gif border=0></a>"
            Case 6
                Return "<a target=_blank href=" & AppConst.SiteUrl & "/help/detail.aspx?id=10009><img src=" & AppConst.SiteUrl & "/images/logo_30x150.gif border=0></a>"
            Case 11
                Return "<a target=_blank href=" & AppConst.SiteUrl & "/help/detail.aspx?id=10014><img src=" & AppConst.SiteUrl & "/images/gold_30x150.gif border=0></a>"
        End Select
        ' Any other level, including Nothing, falls through here, so callers must handle a Nothing
        ' result.
        Return Nothing
    End Function

    ''' <summary>
    ''' 生成View页面channel导航部分
    ''' </summary>
    Private Shared Function channeldh() As String
        Dim str As String
        str = "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        str = str & "            <tr>"
        str = str & "              <td width=""10""></td>"
        str = str & "              <td width=""4%""><a href=" & AppConst.SiteUrl & "/index.html target=_blank><img src=" & AppConst.SiteUrl & "/images/homepage.gif width=21 height=22 border=0></a></td>"
        str = str & "            <td>"
        str = str & "<A href=" & AppConst.SiteUrl & "/index.html target=_blank>首 页</A> | <A href=" & AppConst.SiteUrl & "/" & AppConst.UserPath & "/User_system_index.aspx target=_blank>会员中心</A> | <A  href=" & AppConst.SiteUrl & "/Info/index.html target=_blank> 商业机会</A> | <A href=" & AppConst.SiteUrl & "/Products/index.html target=_blank> 产品展厅</A> | <A  href=" & AppConst.SiteUrl & "/company/index.html target=_blank> 企业大全</A> | <A href=" & AppConst.SiteUrl & "/classad/ target=_blank>分类信息</A> | "

        ' The query takes the first three channels by id, and each becomes a link between the
        ' fixed links and the forum link.
        Dim rs As Object = DBMS.Execute("select top 3 C_dir,C_name from Aldano_channel order by id", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        While Not rs.eof
            ' Each channel row adds a link to SiteUrl/C_dir/ labelled with C_name, followed by a
            ' separator bar, so the forum link appended after the loop closes the list.
            str = str & "<A href=" & AppConst.SiteUrl & "/" & rs("C_dir").Value & "/ target=""_blank"">" & rs("C_name").Value & "</A> | "
            rs.movenext()
        End While
        rs.close()
        rs = Nothing
        str = str & "<A href=""" & AppConst.SiteBBS & """ target=""_blank"">商务社区</A></td>"
        str = str & "              </tr>"
        str = str & "          </table>"
        ' Assigning to the function name sets the return value.
        channeldh = str
    End Function


    ''' <summary>
    ''' 生成View页面产品展示部分
    ''' </summary>
    ''' <param name="userid">用户ID</param>
    Private Shared Function product(ByVal userid As Object) As String
        Dim str As String
        str = "<table width=""540"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        ' The query returns up to ten products of this user flagged p_mb_tj=1. userid passes
        ' through FormatSQLValue before it is quoted into the query.
        Dim rs As Object = DBMS.Execute("Select top 10 id,P_smallpic,p_name from Aldano_Productscn where P_userid='" & FormatSQLValue(userid, False) & "' and p_mb_tj=1", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Each pass emits one table row of four 125-pixel cells and moves the recordset forward
        ' once per filled cell. With ten products the rows hold 4, 4 and 2 items, and the last two
        ' cells of the third row stay empty.
        While Not rs.eof
            str = str & "<tr>"
            str = str & "<td width=""125"" align=""center"">"
            If Not rs.eof Then
                str = str & "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
                str = str & "<tr>"
                ' The same GetDetailUrl link wraps both the 90x90 thumbnail and the product name
                ' below it.
                str = str & "<td align=""center""><a href=""" & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True)
                str = str & """ target=""_blank""><img src=""" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(rs("p_smallpic").Value) & """  border=""0"" style=""border:1px #999999 solid"" height=""90"" width=""90""></a></td>"
                str = str & "</tr>"
                str = str & "<tr>"
                str = str & "<td height=""22"" align=""center""><a href="""
                ' The name is cut by FixedLenText to 10 characters with an ellipsis and then
                ' HTML-encoded.
                str = str & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True) & """ target=""_blank"">" & HttpUtility.HtmlEncode(FixedLenText(rs("p_name").Value, 10, "…")) & "</a></td>"
                str = str & "</tr></table>"
                rs.movenext()
            End If
            str = str & "</td>"
            str = str & "<td width=""125"" align=""center"">"
            ' Cells after the first recheck eof because an earlier cell may have taken the last
            ' record. An empty td still keeps the row at four columns.
            If Not rs.eof Then
                str = str & "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
                str = str & "<tr>"
                str = str & "<td align=""center""><a href=""" & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True)
                str = str & """ target=""_blank""><img src=""" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(rs("p_smallpic").Value) & """  border=""0"" style=""border:1px #999999 solid"" height=""90"" width=""90""></a></td>"
                str = str & "</tr>"
                str = str & "<tr>"
                str = str & "<td height=""22"" align=""center""><a href="""
                str = str & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True) & """ target=""_blank"">" & HttpUtility.HtmlEncode(FixedLenText(rs("p_name").Value, 10, "…")) & "</a></td>"
                str = str & "</tr></table>"
                rs.movenext()
            End If
            str = str & "</td>"
            str = str & "<td width=""125"" align=""center"">"
            If Not rs.eof Then
                str = str & "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
                str = str & "<tr>"
                str = str & "<td align=""center""><a href=""" & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True)
                str = str & """ target=""_blank""><img src=""" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(rs("p_smallpic").Value) & """  border=""0"" style=""border:1px #999999 solid"" height=""90"" width=""90""></a></td>"
                str = str & "</tr>"
                str = str & "<tr>"
                str = str & "<td height=""22"" align=""center""><a href="""
                str = str & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True) & """ target=""_blank"">" & HttpUtility.HtmlEncode(FixedLenText(rs("p_name").Value, 10, "…")) & "</a></td>"
                str = str & "</tr></table>"
                rs.movenext()
            End If
            str = str & "</td>"

            str = str & "<td width=""125"" align=""center"">"
            If Not rs.eof Then
                str = str & "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
                str = str & "<tr>"
                str = str & "<td align=""center""><a href=""" & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True)
                str = str & """ target=""_blank""><img src=""" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(rs("p_smallpic").Value) & """ border=""0"" style=""border:1px #999999 solid"" height=""90"" width=""90""></a></td>"
                str = str & "</tr>"
                str = str & "<tr>"
                str = str & "<td height=""22"" align=""center""><a href="""
                str = str & GetDetailUrl(rs("id").Value, Nothing, "products_detail", True) & """ target=""_blank"">" & HttpUtility.HtmlEncode(FixedLenText(rs("p_name").Value, 10, "…")) & "</a></td>"
                str = str & "</tr></table>"
                rs.movenext()
            End If
            str = str & "</td>"

            str = str & "</tr>"
        End While
        rs.close()
        rs = Nothing
        ' When no products match, the result is a table with no rows.
        str = str & "</table>"
        product = str
    End Function

    ''' <summary>
    ''' [标签] 执行动态SQL标签
    ''' </summary>
    <PageTag("执行动态SQL标签", Nothing)> _
    Public Shared Function SQLTAG(ByVal tagName As String, Optional ByVal args As String = Nothing, Optional ByVal splitChar As Char = ","c) As Object
        ' A null args becomes an empty string, so Split yields a one-element array holding an
        ' empty string. For example, "a,b" with the default comma gives {"a","b"}.
        Dim str As String = IsNull(args, "")
        Dim arrArgs() As Object = str.Split(splitChar)
        ' T_Type holds a type name in a form Type.GetType can resolve.
        Dim tag As Object = DBMS.ExecScalar("SELECT T_Type FROM Aldano_SQLTag WHERE T_Name='" & FormatSQLValue(tagName, False) & "'")
        ' When the tag is not in the table, the call text is echoed back, so "news(5)" stays on
        ' the page as written.
        If IsNull(tag) Then Return tagName & "(" & args & ")"
        Dim ts As Type = Type.GetType(CStr(tag))
        ' Mono cannot parse a non-ASCII assembly name followed by ", Version=…" (b2b.ST_版权信息): retry without them
        If ts Is Nothing Then ts = Type.GetType(Split(CStr(tag), ", Version=")(0))
        ' When the type cannot be loaded by either name form, the same call text is echoed back.
        If ts Is Nothing Then Return tagName & "(" & args & ")"
        Dim dynTag As DynamicTag
        Try
            ' CreateInstance uses the parameterless constructor. If the created object is not a
            ' DynamicTag, DirectCast throws and the Catch below handles it.
            dynTag = DirectCast(ts.Assembly.CreateInstance(ts.FullName), DynamicTag)
            ' The arguments are handed over before GetContext is read.
            dynTag.SetParams(arrArgs)
            Return dynTag.GetContext
        Catch ex As Exception
            ' On any failure the tag name and the exception are logged, and the exception message
            ' becomes the tag's output instead of being raised to the page.
            WriteException("执行SQLTag:" & tagName & "异常")
            WriteException(ex)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' 发送邮件
    ''' </summary>
    ''' <param name="emailto">接收方邮件地址</param>
    ''' <param name="Title">标题</param>
    ''' <param name="Mailbody">内容</param>
    ''' <param name="sendermail">发送方邮件地址</param>
    ''' <param name="senderName">发送方姓名</param>
    Public Shared Function SendMail(ByVal emailto As String, ByVal Title As String, ByVal Mailbody As String, Optional ByVal sendermail As String = Nothing, Optional ByVal senderName As String = Nothing, Optional ByVal cc As String = Nothing) As Boolean
        Dim fromAddress As System.Net.Mail.MailAddress = Nothing
        ' A sender address is built only when sendermail is given, and senderName on its own is
        ' ignored. Without a sender, fromAddress stays Nothing and the choice is left to the
        ' overload.
        If NotNull(sendermail) Then
            If NotNull(senderName) Then
                fromAddress = New System.Net.Mail.MailAddress(sendermail, senderName)
            Else
                fromAddress = New System.Net.Mail.MailAddress(sendermail)
            End If
        End If
        ' The recipient is wrapped in a MailAddress here, so a malformed emailto throws
        ' FormatException before any send is attempted. cc is passed on as a plain string.
        Return SendMail(New System.Net.Mail.MailAddress(emailto), Title, Mailbody, fromAddress, cc)
    End Function

End Class
