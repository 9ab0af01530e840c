' Sends e-mail using SMTP settings read from the Asean_config table, and expands template tags
' inside page content to produce static output. SendMail loads the server, user and password in
' one query and builds a MailMessage whose Sender is always the configured account. On missing
' settings or a send error it reports through ShowErrorMessage and returns False. MakeCore holds
' the content and an optional page object, and Process runs a fixed sequence of regex passes:
' includes, properties, functions, SQL tags, then optional catalogue tags. Callbacks resolve each
' tag by reflection against the page, AppConst or AppFun, or by database lookups.
Imports System.IO
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Partial Public Class AppFun
    ''' <summary>
    ''' Returns Object: True after a successful send, False when settings are missing or sending
    ''' throws.
    ''' </summary>
    Public Shared Function SendMail(ByVal mailto As MailAddress, ByVal title As String, ByVal mailBody As String, Optional ByVal sender As MailAddress = Nothing, Optional ByVal cc As String = Nothing) As Object
        Dim rs = DBMS.Execute("SELECT C_emailserver, C_emailuser, C_emailpass FROM Asean_config", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' All three columns must be present. This early return sits outside the Try, so the
        ' recordset is closed here by hand.
        If rs.EOF OrElse IsNull(rs("C_emailserver").Value) OrElse IsNull(rs("C_emailuser").Value) OrElse IsNull(rs("C_emailpass").Value) Then
            rs.Close()
            rs = Nothing
            ShowErrorMessage("请先在 <a href=""" & AppConst.SiteUrl & "/" & AppConst.ManagePath & "/Admin_site_config.aspx"">网站系统配置</a> 中设置邮件服务器及帐号密码！|")
            Return False
        End If
        Try
            Dim sendername As Object = AppConst.SiteName
            If NotNull(sender) Then
                sendername = sender.DisplayName
            End If
            Dim mailMsg As New MailMessage
            mailMsg.[To].Add(mailto)
            mailMsg.Sender = New MailAddress(rs("C_emailuser").Value, sendername)
            ' ReplyTo is the caller's sender when given, otherwise the configured account. From
            ' copies it, so From can be the caller's address while Sender stays the account that
            ' authenticates.
            mailMsg.ReplyTo = IIf(IsNull(sender), mailMsg.Sender, sender)
            mailMsg.Body = mailBody
            mailMsg.From = mailMsg.ReplyTo
            mailMsg.Subject = title
            mailMsg.Priority = MailPriority.High
            ' Any tag-like text switches the body to HTML. "<b>hi</b>" matches, while "a < b"
            ' without a closing ">" does not.
            mailMsg.IsBodyHtml = Regex.IsMatch(mailBody, "<\w+.*?>")
            If NotNull(cc) Then
                Dim ccs = cc.Split(New Char() {";", ",", "|"})
                For Each ccitem As String In ccs
                    If IsNull(ccitem) Then
                        Continue For
                    End If
                    mailMsg.CC.Add(ccitem)
                Next
            End If
            Dim mailClient As New SmtpClient(rs("C_emailserver").Value)
            mailClient.Credentials = New System.Net.NetworkCredential(CStr(rs("C_emailuser").Value), CStr(rs("C_emailpass").Value))
            mailClient.Send(mailMsg)
            Return True
        Catch ex As Exception
            ' The recordset is still open here because Finally runs after this line, so its fields
            ' can be quoted in the message.
            ShowErrorMessage("发送邮件错误：" & ex.Message & "|from:" & rs("C_emailuser").Value & "|server:" & rs("C_emailserver").Value & "|emailto:" & mailto.Address)
            Return False
        Finally
            rs.Close()
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' 页面静态化核心类
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class MakeCore
        ''' <summary>
        ''' Group template used when a callback returns a tag unchanged. LoopReplaceTag resets it to
        ''' "$1" before every pass, and ReplaceFunctionTag widens it to "$1$2".
        ''' </summary>
        Private _replacement As String 'invalidFilterCallback使用了它
        Private _replaceCallback As MatchEvaluator
        ''' <summary>
        ''' One delegate serves every pass and forwards each match to whichever callback
        ''' _replaceCallback currently holds.
        ''' </summary>
        Private invalidFilterCallback As New MatchEvaluator(AddressOf InvalidFilter)
        '---------------------属性-----------------------------
        Private _page As Object = Nothing
        Private _pageContent As String
        Private _isHtml As Boolean
        Private processOther As Boolean
        ''' <summary>
        ''' When set, these handle [P-prefixed tags in place of reflection on the page object.
        ''' </summary>
        Public ReplacePropertyCallback, ReplaceFunctionCallback As MatchEvaluator
        '---------------------构造函数-----------------------------
        Public Sub New(ByVal page As Object, ByVal sfso As String, ByVal isHtml As Boolean, ByVal procOther As Boolean)
            _pageContent = sfso
            _page = page
            _isHtml = isHtml
            processOther = procOther
        End Sub
        ''' <summary>
        ''' Includes run first so that tags inside included text are expanded by the later passes.
        ''' Properties run before functions, and functions before SQL tags.
        ''' </summary>
        Public Sub Process()
            '---------------------核心处理-----------------------------
            If _isHtml Then
                ' HTML mode accepts both <!-- #include file="x" --> and [!-- #include file="x"
                ' --]. Other content accepts only the bracket form.
                LoopReplaceTag("[<\[]!--\s*#include\s+file\s*=\s*""(.+?)""\s*--[\]>]", AddressOf ReplaceFileTag)
            Else
                LoopReplaceTag("\[!--\s*#include\s+file\s*=\s*""(.+?)""\s*--\]", AddressOf ReplaceFileTag)
            End If
            ' The first letter picks the source and a single non-word, non-space character
            ' follows. "[SP:SiteName]" reads AppConst.SiteName and "[PP:Title]" reads a page
            ' property.
            LoopReplaceTag("\[[SP]P[^\w\s]\s*(\w+)\s*\]", AddressOf ReplacePropertyTag)
            If _isHtml Then
                LoopReplaceTag("<%=\s*AppConst\.(\w+)\s*%>", AddressOf ReplacePropertyTag)
            End If
            ' "[SF|Foo(a|b)]" calls Foo with arguments split on "|". Arguments cannot contain
            ' brackets or ")".
            LoopReplaceTag("\[[SP]F[^\w\s]\s*(\w+)\s*(\([^\[\]\)]*\))?\s*\]", AddressOf ReplaceFunctionTag)
            If _isHtml Then
                ' Here the arguments are split on a comma, since the tag does not start with "[".
                LoopReplaceTag("<%=\s*(\w+)\s*(\([^\[\]\)]*\))\s*%>", AddressOf ReplaceFunctionTag)
            End If
            ' "[ST:name(args)]" passes name, the args without parentheses, and ":" to SQLTAG.
            LoopReplaceTag("\[ST[^\w\s]\s*(\w+)\s*(\(([^\[\]\)]*?)\))?\s*\]", AddressOf ReplaceSqlTag)
            If processOther Then
                ' Each catalogue pattern runs only once, so tags produced by these replacements
                ' are not expanded again.
                _pageContent = Regex.Replace(_pageContent, "\[Shopping_(\d+)\]", AddressOf ReplaceShoppingTag, RegexOptions.IgnoreCase)
                _pageContent = Regex.Replace(_pageContent, "\[Products_(\d+)\]", AddressOf ReplaceProductsTag, RegexOptions.IgnoreCase)
                _pageContent = Regex.Replace(_pageContent, "\[Company_(\d+)\]", AddressOf ReplaceCompanyTag, RegexOptions.IgnoreCase)
                _pageContent = Regex.Replace(_pageContent, "\[Info_(\d+)\]", AddressOf ReplaceInfoTag, RegexOptions.IgnoreCase)
                _pageContent = Regex.Replace(_pageContent, "\[Classad_(\d+)\]", AddressOf ReplaceClassAdTag, RegexOptions.IgnoreCase)
            End If
        End Sub
        '---------------------核心处理-----------------------------
        Private Sub LoopReplaceTag(ByVal pattern As String, ByVal replaceCallback As MatchEvaluator)
            _replacement = "$1"
            _replaceCallback = replaceCallback
            ' Repeats because replacement text may bring in new tags, such as an included file
            ' that itself includes others. InvalidFilter reduces an unresolved "[SP:Foo]" to
            ' "Foo", so that match disappears.
            While Regex.IsMatch(_pageContent, pattern, RegexOptions.IgnoreCase)
                _pageContent = Regex.Replace(_pageContent, pattern, invalidFilterCallback, RegexOptions.IgnoreCase)
            End While
        End Sub
        Private Function InvalidFilter(ByVal match As Match) As String
            Dim exp As Object = _replaceCallback(match)
            ' An unchanged result counts as unresolved, and the tag is rewritten with the group
            ' template.
            If exp = match.Value Then
                Return match.Result(_replacement)
            End If
            Return exp
        End Function
        '--------------------文件引用处理----------------------
        Private Function ReplaceFileTag(ByVal match As Match) As String
            ' "~/inc/top.htm" is trimmed to "inc/top.htm" and combined with SiteRootPath. A
            ' missing file returns the tag unchanged, which leaves just the path text.
            Dim virtualpath = match.Groups(1).Value
            Dim physicalPath As Object
            Dim trimedPath = virtualpath.TrimStart(New Char() {"~", "/"})
            physicalPath = Path.Combine(AppConst.SiteRootPath, trimedPath)
            If Not File.Exists(physicalPath) Then
                Return match.Value
            End If
            ' .aspx includes are fetched over HTTP rather than read from disk. When a Page is
            ' available the channel is appended as mkchnl, joined with "&" if the URL already has
            ' a query string.
            If physicalPath.ToLower.EndsWith(".aspx") Then
                virtualpath = AppConst.SiteUrl & "/" & trimedPath
                If Not _page Is Nothing AndAlso TypeOf _page Is Page Then
                    If virtualpath.IndexOf("?") > 0 Then
                        virtualpath &= "&mkchnl="
                    Else
                        virtualpath &= "?mkchnl="
                    End If
                    virtualpath &= GetChannel(CType(_page, Page).Request)
                End If
                Return GetRequestContent(virtualpath)
            Else
                ' Other files are inserted raw, read with the system default encoding.
                Return File.ReadAllText(physicalPath, System.Text.Encoding.Default)
            End If

        End Function
        '--------------------属性处理----------------------
        Private Function ReplacePropertyTag(ByVal match As Match) As String
            Dim target, propName, val As Object
            Dim targetType As Type
            ' "[P" selects the page object. The "[S" form and <%= AppConst.X %> read static
            ' AppConst members, with no target instance.
            If match.Value.StartsWith("[P") Then
                If Not ReplacePropertyCallback Is Nothing Then
                    Return ReplacePropertyCallback(match)
                ElseIf _page Is Nothing Then
                    Return match.Value
                Else
                    targetType = _page.GetType
                    target = _page
                End If
            Else
                targetType = GetType(AppConst)
                target = Nothing
            End If
            propName = match.Groups(1).Value
            Try
                val = DynamicGetPropertyValue(targetType, target, propName)
                ' A Nothing result keeps the tag, which InvalidFilter then reduces to the property
                ' name.
                If val Is Nothing Then
                    Return match.Value
                End If
                Return val
            Catch ex As Exception
                WriteException("ReplaceFunctionTag:" & propName)
                WriteException(ex)
                Throw ex
            End Try
        End Function
        '--------------------方法调用----------------------
        Private Function ReplaceFunctionTag(ByVal match As Match) As String
            ' Set inside the callback so that an unresolved "[SF:Foo(x)]" becomes "Foo(x)" rather
            ' than just "Foo".
            _replacement = "$1$2"
            Dim target, methodName, val As Object
            Dim targetType As Type
            If match.Value.StartsWith("[P") Then
                If Not ReplaceFunctionCallback Is Nothing Then
                    Return ReplaceFunctionCallback(match)
                ElseIf _page Is Nothing Then
                    Return match.Value
                Else
                    targetType = _page.GetType
                    target = _page
                End If
            Else
                targetType = GetType(AppFun)
                target = Nothing
            End If
            ' The name and its parenthesised argument text go as one string, for example
            ' "Foo(a|b)", split by DynamicExecuteMethod using delimiter.
            methodName = match.Groups(1).Value & match.Groups(2).Value
            ' Index 3 is the separator character, for example "|" in "[SF|Foo(a|b)]".
            Dim delimiter As Char = IIf(match.Value.StartsWith("["), match.Value.Substring(3, 1), ",")
            Try
                val = DynamicExecuteMethod(targetType, target, methodName, delimiter, True)
                If val Is Nothing Then
                    Return match.Value
                End If
                Return val
            Catch ex As Exception
                WriteException("ReplaceFunctionTag:" & methodName)
                WriteException(ex)
                Throw ex
            End Try
        End Function
        '--------------------数据库操作----------------------
        Private Function ReplaceSqlTag(ByVal match As Match) As String
            ' Group 3 is the argument text without parentheses, and index 3 again supplies the
            ' separator.
            Return SQLTAG(match.Groups(1).Value, match.Groups(3).Value, match.Value.Substring(3, 1))
        End Function
        '--------------------Javascript代码----------------------
        Private Function ReplaceJavaScriptTag(ByVal match As Match) As String
            ' The captured script is URL-decoded before execution. A Nothing result keeps the tag.
            Dim script As String = HttpUtility.UrlDecode(match.Groups(1).Value)
            Dim val As Object = DynamicExecute(script)
            If val Is Nothing Then
                Return match.Value
            End If
            Return val
        End Function
        '--------------------其他----------------------
        Private Function ReplaceShoppingTag(ByVal match As Match) As String
            ' "[Shopping_12]" looks up id 12. If no row matches, the tag text is kept.
            Dim rs = DBMS.Execute("SELECT * from Asean_tagshopping WHERE id=" & match.Groups(1).Value, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Dim val As Object
            If rs.EOF Then
                val = match.Value
            Else
                ' The first argument is True only when tagtype is 2, and a null tagtype counts as
                ' 1.
                val = CreateShopping(IsNull(rs("tagtype").Value, 1) = 2, Nothing, rs("Num").Value, 1, rs("Text").Value, rs("NavPic").Value, IsTrue(rs("tjinfo").Value), IsTrue(rs("hotinfo").Value), rs("TDate").Value, rs("DateColor").Value, rs("NewsBg").Value, rs("Picwidth").Value, rs("Picheight").Value, "", "", -1)
            End If
            rs.Close()
            rs = Nothing
            Return val
        End Function
    End Class
End Class
