Imports System.Text.RegularExpressions
Imports ADODB
Imports System.Configuration
Imports System.Web

Partial Public Class AppFun

#Region "安全相关"

    ''' <summary>
    ''' 防止SQL及攻击脚本
    ''' </summary>
    Public Shared Sub DefendSQLAndHtml(ByVal nameValue As System.Collections.Specialized.NameValueCollection)
        ' A Nothing or empty collection is left untouched.
        If nameValue Is Nothing OrElse nameValue.Count = 0 Then Exit Sub

        Dim tp As Type = nameValue.GetType()
        ' The non-public IsReadOnly property is looked up by reflection. If the collection's type
        ' lacks it, the values are not changed.
        Dim prop As Reflection.PropertyInfo = tp.GetProperty("IsReadOnly", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetProperty)
        If prop Is Nothing Then Exit Sub

        ' The original state is remembered so that it can be restored after the rewrite.
        Dim IsReadOnly As Boolean = prop.GetValue(nameValue, Nothing)
        If IsReadOnly Then
            ' A read-only collection is made writable through its non-public MakeReadWrite method.
            ' If that method is not found, the sub exits before changing anything.
            Dim method As Reflection.MethodInfo = tp.GetMethod("MakeReadWrite", Reflection.BindingFlags.Instance _
                                            Or Reflection.BindingFlags.NonPublic)

            If method Is Nothing Then Exit Sub
            method.Invoke(nameValue, Nothing)
        End If

        For i As Integer = 0 To nameValue.Count - 1
            Dim key As String = nameValue.GetKey(i)
            Dim Value As String = nameValue.Item(key)
            ' Each value is rewritten as text by FormatSQLValue. A key with several values is read
            ' as one comma-joined string and stored back as a single value.
            Value = FormatSQLValue(nameValue.Item(key), False)
            nameValue.Item(key) = Value
        Next

        If IsReadOnly Then
            ' The read-only state is restored, so later readers see the collection as it was
            ' before, apart from the rewritten values.
            Dim method As Reflection.MethodInfo = tp.GetMethod("MakeReadOnly", Reflection.BindingFlags.Instance _
                                            Or Reflection.BindingFlags.NonPublic)
            method.Invoke(nameValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' 防止SQL攻击，把字符串格式化为SQL中允许的字符串.
    ''' </summary>
    Public Shared Function FormatSQLValue(ByVal StrValue As String, ByVal isNumber As Boolean) As Object
        If isNumber Then
            If IsNumeric(StrValue) Then
                ' A numeric string becomes a Long. CLng rounds halves to even, so "2.5" gives 2
                ' and "3.5" gives 4.
                Return CLng(StrValue)
            Else
                ' Non-numeric input becomes the string "0", not a Long. For example, "abc" returns
                ' "0".
                StrValue = 0
            End If
        Else
            If Not String.IsNullOrEmpty(StrValue) Then
                ' The ProtectSqlRegex setting is trimmed of outer grouping characters and wrapped
                ' as whole-word alternatives. A setting of "(select|drop)" becomes
                ' "\b(select|drop)\b", so "Drop table" turns into " table", ignoring case.
                Dim defendOption As String = ConfigurationManager.AppSettings("ProtectSqlRegex")
                If Not String.IsNullOrEmpty(defendOption) Then
                    defendOption = defendOption.Trim("("c, ")"c, "|"c, "["c, "]"c, "{"c, "}"c)
                    defendOption = "\b(" & defendOption & ")\b"
                    StrValue = Regex.Replace(StrValue, defendOption, "", RegexOptions.IgnoreCase)
                End If
                ' Quotes are doubled after the word removal, so "O'Neil" becomes "O''Neil".
                ' Nothing and "" are returned unchanged.
                StrValue = Replace(StrValue, "'", "''")
            End If
        End If
        Return StrValue
    End Function

    Public Shared Function GetDbPath() As String
        ' Returns the physical file name of the current database from master..sysdatabases.
        Return DBMS.ExecScalar("select fileName from master..sysdatabases where dbid=db_id()")
    End Function

    Public Shared Function GetCookie(ByVal cookieName As String, Optional ByVal valueName As String = Nothing) As String
        ' Returns Nothing when the cookie is absent. A valueName selects a subkey of a multi-value
        ' cookie.
        Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies(cookieName)
        If cookie Is Nothing Then Return Nothing
        If valueName Is Nothing Then
            Return cookie.Value
        Else
            Return cookie(valueName)
        End If
    End Function

    ''' <summary>
    ''' 检查管理员是否已经登录
    ''' </summary>
    Public Shared Function CheckAdminLogin(Optional ByVal PurviewLevel As String = "", Optional ByVal redirect As Boolean = True) As Boolean
        ' The four AdminLogin subkeys are read.
        Dim SessionAdmin = GetCookie("AdminLogin", "A_userid")
        Dim SessionName = GetCookie("AdminLogin", "A_Login")
        Dim menber = GetCookie("AdminLogin", "A_menber")
        Dim pass = GetCookie("AdminLogin", "A_pass")
        ' A login is accepted only when A_userid is set, A_menber passes IsTrue and A_Login equals
        ' A_userid followed by A_pass.
        If Not IsNull(SessionAdmin) AndAlso IsTrue(menber) AndAlso SessionName = SessionAdmin & pass Then
            ' The account is looked up by the user id and password from the cookie, with quotes
            ' doubled.
            Dim rs As Recordset = DBMS.Execute("SELECT * FROM Asean_admin WHERE M_Userid='" & Replace(SessionAdmin, "'", "''") & "' AND M_Password='" & Replace(pass, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Dim sPurview As String
            Try
                ' If no row matches, the user is sent to the manage index. Response.Redirect(url)
                ' ends the response, and the Finally block still closes the recordset.
                If rs.EOF And rs.EOF Then System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.ManagePath & "/index.aspx")
                ' Administrators whose Purview flag is true pass any PurviewLevel.
                If IsTrue(rs.Fields.Item("Purview").Value) Then Return True
                ' Roles are wrapped in commas and searched by substring. For example, M_Role
                ' "news,ad" becomes ",news,ad," and PurviewLevel "news" is found. An empty
                ' PurviewLevel denies every administrator without the Purview flag.
                sPurview = "," + rs.Fields("M_Role").Value + ","
                If (String.IsNullOrEmpty(PurviewLevel) Or sPurview.IndexOf(PurviewLevel) < 0) Then
                    If (redirect) Then
                        System.Web.HttpContext.Current.Response.Write("<br><p align=center><font color='red'>对不起，你没有此项操作的权限。</font></p>")
                        ' Ending the response stops the page after the message, so the Return
                        ' below runs only when redirect is False.
                        System.Web.HttpContext.Current.Response.End()
                    End If
                    Return False
                Else
                    Return True
                End If
            Finally
                ' Runs on every exit path, including the Returns and the end of the response
                ' caused by Redirect or End.
                rs.Close()
                rs = Nothing
            End Try
        Else
            If redirect Then
                System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.ManagePath & "/index.aspx")
                System.Web.HttpContext.Current.Response.End()
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' 检查会员是否已经登录。
    ''' </summary>
    Public Shared Function CheckMemberLogin(Optional ByVal habitus As Integer = 0, Optional ByVal Redirect As Boolean = True, Optional ByVal checkConfirm As Boolean = True) As Boolean
        Dim Dallerio_login As String = GetCookie("MemberLogin", "Dallerio_login")
        Dim channel As String = GetChannel(Nothing)
        ' The login page is taken from the sms channel only when the current channel is "sms".
        ' Otherwise it is under UserPath.
        If channel <> "sms" Then channel = AppConst.UserPath
        If Not IsNull(AppConst.CookieUserID) = True AndAlso IsTrue(Dallerio_login) Then
            ' A parameterised query checks the cookie's user id and Dallerio_pass against the
            ' member table.
            Dim rs As Recordset = DBMS.ExecCommand("select M_Habitus from Asean_Member where M_userid=? and M_Password=?", AppConst.CookieUserID, GetCookie("MemberLogin", "Dallerio_pass"))
            If rs.EOF Then
                rs.Close()
                rs = Nothing
                If Redirect Then
                    System.Web.HttpContext.Current.Response.Redirect("~/" & channel & "/login.aspx?url=" & System.Web.HttpContext.Current.Request.FilePath)
                    System.Web.HttpContext.Current.Response.End()
                End If
                Return False
            Else
                ' Status is compared numerically with the minimum required. With the AppEnum
                ' values, habitus=3 rejects stopped (1) and unconfirmed (0) members.
                If (rs.Fields("M_Habitus").Value < habitus) Then
                    rs.Close()
                    rs = Nothing
                    If Redirect Then
                        System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.UserPath & "/User_system_error.aspx?action=system")
                        System.Web.HttpContext.Current.Response.End()
                    End If
                    Return False
                Else
                    ' Unconfirmed members (0) are sent to confirm.aspx only when both checkConfirm
                    ' and Redirect are set. Otherwise, when habitus is 0, they pass as logged in.
                    If checkConfirm AndAlso (rs.Fields("M_Habitus").Value = 0) AndAlso (Redirect) Then
                        rs.Close()
                        rs = Nothing
                        System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.UserPath & "/confirm.aspx")
                        Return False
                    End If
                    rs.Close()
                    rs = Nothing
                    Return True
                End If
            End If
        Else
            If Redirect Then
                System.Web.HttpContext.Current.Response.Redirect("~/" & channel & "/login.aspx?url=" & System.Web.HttpContext.Current.Request.FilePath)
                System.Web.HttpContext.Current.Response.End()
            End If
            Return False
        End If

    End Function

    Public Shared Function SupportObject(ByVal strobj As Object, ByVal alt As Object)
        ' Errors are caught, so failure of CreateObject leaves the failure value set below. That
        ' value is an HTML mark when alt is true and False otherwise.
        On Error Resume Next
        Dim str As Object
        If CBool(alt) Then
            SupportObject = "<font color='red'><b>×</b></font>"
        Else
            SupportObject = False
        End If
        str = System.Web.HttpContext.Current.Server.CreateObject(strobj)
        ' When creation succeeds, the result is replaced by the success mark or True.
        If Err.Number = 0 Then
            If CBool(alt) Then
                SupportObject = "<b>" & ChrW(&H221A) & "</b>"
            Else
                SupportObject = True
            End If
            str = Nothing
        End If
        ' The error state is cleared so that it does not carry over to the caller's later Err
        ' checks.
        Err.Number = 0
    End Function

    ''' <summary>
    ''' 防止外部提交，检查是否来自于本站点的提交。
    ''' </summary>
    Public Shared Function CheckFromOuter()
        Dim strRef As String
        strRef = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_REFERER")
        ' A request without a referer counts as coming from outside, and the result is True.
        If strRef Is Nothing Then strRef = ""
        strRef = strRef.ToLower()
        CheckFromOuter = Not strRef.StartsWith(AppConst.SiteUrl.ToLower)
    End Function

    Public Shared Sub CheckMemberPurview()
        Dim a_login = GetCookie("MemberLogin", "Dallerio_login")
        ' A missing cookie returns Nothing, which VB compares equal to "", so it also redirects.
        If a_login = "" Or a_login = "false" Then
            System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.UserPath & "/login.aspx")
            System.Web.HttpContext.Current.Response.End()
        End If

        Dim Dallerio_userid = GetCookie("MemberLogin", "Dallerio_userid")
        ' Credentials are checked without redirecting or testing confirmation. Those cases are
        ' handled by the status branches below.
        If Dallerio_userid = "" OrElse Not CheckMemberLogin(0, False, False) Then
            System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.UserPath & "/login.aspx")
        Else
            ' Status 0 (unconfirmed) goes to confirm.aspx through the system index. Status -1
            ' means no member row, so the user returns to login.
            Dim rank = GetMemberHabitus(Dallerio_userid)
            If rank = 0 Then
                System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=confirm.aspx")
            ElseIf rank < 0 Then
                System.Web.HttpContext.Current.Response.Redirect("~/" & AppConst.UserPath & "/login.aspx")
            End If
        End If
    End Sub

#End Region

#Region "数据显示相关"

    <PageTag("固定文本长度", "system")> _
    Public Shared Function FixedLenText(ByVal strText As Object, ByVal strLen As Integer, Optional ByVal omitSign As String = "…") As String
        Dim CByt() As Byte
        Dim intI, intLen As Integer
        ' Whatever IsNull accepts is returned as it was given.
        If IsNull(strText) Then Return strText
        strText = CStr(strText)
        ' At least 4 bytes are always allowed.
        If strLen < 4 Then strLen = 4
        ' Common entities are decoded first so that each one counts as a single character. The
        ' result is re-encoded by OutputHtml at the end.
        strText = strText.Replace("&nbsp;", " ").Replace("&quot;", """").Replace("&gt;", ">").Replace("&lt;", "<")
        ' Length is measured in code page 936 bytes, where Chinese characters take 2 bytes and
        ' ASCII takes 1.
        CByt = (System.Text.Encoding.GetEncoding(936).GetBytes(strText))
        If CByt.Length > strLen Then
            ' The omit sign's own byte count is reserved. For example, with strLen=24 and a 2-byte
            ' "…", 22 bytes of text are kept.
            strLen = strLen - System.Text.Encoding.GetEncoding(936).GetByteCount(omitSign)
            intLen = 0
            ' High bytes before the cut are counted. An odd count, such as 5, means the cut splits
            ' a double-byte character, so one byte is dropped and 21 bytes are kept.
            For intI = 0 To strLen - 1
                If CByt(intI) > 127 Then intLen = intLen + 1
            Next
            If intLen Mod 2 <> 0 Then strLen = strLen - 1
            strText = System.Text.Encoding.GetEncoding(936).GetString(CByt, 0, strLen) & omitSign
        End If
        strText = OutputHtml(strText)
        Return strText
    End Function

    ''' <summary>
    ''' MD5加密
    ''' </summary>
    ''' <param name="key">密钥，密码类型是username做为key，其它为空</param>
    Public Shared Function MD5Encrypt(ByVal str As String, Optional ByVal key As String = "") As String
        Dim hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        ' The key is lowercased and prepended before hashing, and the text is encoded as UTF-16LE.
        Dim bytValue() As Byte = System.Text.Encoding.Unicode.GetBytes(LCase(key) & str)

        bytValue = hasher.ComputeHash(bytValue)
        Dim ret As String = ""
        For Each bt As Byte In bytValue
            ' Format "X" does not pad, so byte 0x0A gives "A" rather than "0A". The hash is 16 to
            ' 32 characters long, and stored hashes depend on this exact form.
            ret &= bt.ToString("X")
        Next
        Return ret
    End Function

    <PageTag> _
    Public Shared Function GetMemberHabitus(Optional ByVal userid As String = Nothing) As Integer
        ' Defaults to the member in the login cookie.
        If IsNull(userid) Then userid = AppConst.CookieUserID
        Dim rank = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='{0}'", userid)
        ' A missing member row gives -1, which callers treat as not registered.
        If rank Is Nothing Then Return -1
        Return CInt(rank)
    End Function

    Public Shared Function GetMemberClassadnum(Optional ByVal userid As String = Nothing) As Integer
        Dim rank = GetMemberHabitus(userid)
        ' Only statuses 3, 6 and 11 map to quota settings. Any other status gets 0.
        Select Case rank
            Case 3
                Return AppConst.Classadnum01
            Case 6
                Return AppConst.Classadnum02
            Case 11
                Return AppConst.Classadnum03
        End Select
        Return 0
    End Function

    Public Shared Function GetMemberInfonum(Optional ByVal userid As String = Nothing) As Integer
        Dim rank = GetMemberHabitus(userid)
        Select Case rank
            Case 3
                Return AppConst.Infonum01
            Case 6
                Return AppConst.Infonum02
            Case 11
                Return AppConst.Infonum03
        End Select
        Return 0
    End Function

    Public Shared Function GetMemberProductsnum(Optional ByVal userid As String = Nothing) As Integer
        Dim rank = GetMemberHabitus(userid)
        Select Case rank
            Case 3
                Return AppConst.Productsnum01
            Case 6
                Return AppConst.Productsnum02
            Case 11
                Return AppConst.Productsnum03
        End Select
        Return 0
    End Function

    Public Shared Function YearDiff(ByVal dt As DateTime) As Integer
        ' Whole days are divided by 365 and rounded up. For example, 400 days gives 1.096, which
        ' becomes 2. A future date gives 0 or a negative value.
        Return Math.Ceiling((DateTime.Today - dt).Days / 365)
    End Function

    Public Shared Function GetAlertMessageScript(ByVal StrMSG As String, Optional ByVal StrURL As String = Nothing)
        Dim t = "<script type='text/javascript'>" & vbCrLf
        ' Backslashes are escaped before quotes so that the added escapes are not doubled. For
        ' example, He said "hi" becomes He said \"hi\".
        t = t & "alert(""" & StrMSG.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\r\n") & """);" & vbCrLf
        If Not IsNull(StrURL) Then
            ' A history.go script is appended as-is, with trailing semicolons reduced to one. Any
            ' other URL is assigned to window.location.
            If StrURL.ToLower().StartsWith("history.go") Then
                '如果有多个语句,防止最后的分号遗漏,特处理
                t = t & StrURL.TrimEnd(";") & ";"
            Else
                t = t & "window.location=""" & StrURL & """;" & vbCrLf
            End If
        End If
        t = t & "</script>"
        Return t
    End Function

    Public Overloads Shared Sub ShowAlertMessage(ByVal StrMSG As String)
        ShowAlertMessage(StrMSG, Nothing, False)
    End Sub

    Public Overloads Shared Sub ShowAlertMessage(ByVal StrMSG As String, ByVal StrURL As String, Optional ByVal endResponse As Boolean = True)
        System.Web.HttpContext.Current.Response.Write(GetAlertMessageScript(StrMSG, StrURL))
        ' The response ends only when a URL is given and endResponse is True. The one-argument
        ' overload never ends it.
        If Not IsNull(StrURL) AndAlso endResponse Then
            System.Web.HttpContext.Current.Response.End()
        End If
    End Sub

    Friend Shared Function GetCompanyClassWhere(ByVal classesIds As String, ByVal bigClassColumn As String, ByVal smallClassColumn As String)
        If IsNull(classesIds) Then Return ""
        Dim where = ""
        Dim info As Match

        ' Each "B<digits>!" token adds a LIKE test on the big-class column, whose values are
        ' comma-wrapped id lists. For example, "B12!S5!" yields " AND ( big LIKE '%,12,%' OR
        ' small LIKE '%,5,%')".
        info = Regex.Match(classesIds, "B(\d+)!")
        While info.Success
            If NotNull(where) Then where = where & " OR "
            where = where & " " & bigClassColumn & " LIKE '%," & info.Groups(1).Value & ",%'"
            info = info.NextMatch()
        End While


        info = Regex.Match(classesIds, "S(\d+)!")
        While info.Success
            If NotNull(where) Then where = where & " OR "
            where = where & " " & smallClassColumn & " LIKE '%," & info.Groups(1).Value & ",%'"
            info = info.NextMatch()
        End While
        Return " AND (" & where & ")"
    End Function

    ''' <summary>
    ''' 返回sql语句的where条件
    ''' </summary>
    ''' <param name="classesIds">各可选标记:S--代表的小类编号，B2344A-代表的大类编号，B为大类前缀，S为小类前缀，!为分隔符</param>
    ''' <param name="bigClassColumn">数据库中存放商情大类的数据库列名称</param>
    ''' <param name="smallClassColumn">数据库中存放商情小类的数据库列名称</param>
    Friend Shared Function GetInClassWhere(ByVal classesIds As String, ByVal bigClassColumn As String, ByVal smallClassColumn As String)
        If IsNull(classesIds) Then Return ""
        Dim where = " AND ("
        ' This works in the opposite direction to GetCompanyClassWhere: the id string is tested
        ' against each row's column value. A row with big class 12 matches classesIds "B12!S5!".
        ' The small-class test is added only when a column is named.
        where = where & "'{0}' LIKE '%B'+CAST({1} as varchar)+'!%'"
        If Not IsNull(smallClassColumn) Then where = where & " OR '{0}' LIKE '%S'+CAST({2} as varchar)+'!%'"
        where = where & ")"
        Return String.Format(where, classesIds, bigClassColumn, smallClassColumn)
    End Function

    Public Shared Sub WriteException(ByVal ex As Exception)
        ' Only one level of inner exception is included.
        Dim strErrMsg = vbCrLf & ex.Message & vbCrLf & ex.Source & ex.StackTrace & vbCrLf
        If ex.InnerException IsNot Nothing Then
            strErrMsg = strErrMsg & ex.InnerException.Message & vbCrLf & ex.InnerException.Source & ex.InnerException.StackTrace & vbCrLf
        End If
        WriteException(strErrMsg)
    End Sub

    Public Shared Sub WriteException(ByVal strErrMsg As String)
        Dim filePath = System.IO.Path.Combine(AppConst.SiteRootPath, "App_Data/error.txt")
        strErrMsg = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf & strErrMsg & vbCrLf
        ' A new log file is created through WriteTextFile. An existing file is appended in the
        ' system default encoding.
        If Not IO.File.Exists(filePath) Then
            WriteTextFile(filePath, strErrMsg)
        Else
            IO.File.AppendAllText(filePath, strErrMsg, System.Text.Encoding.Default)
        End If
    End Sub

    ''' <param name="linkType">函数包括2种类型的友情连接，校内网友情链接和全网友情链接，0为校内网，1为全网</param>
    ''' <param name="linkCount">为要调用几个链接</param>
    <PageTag("网站友情链接通用函数")> _
    Public Shared Function CreateLinks(ByVal linkType As Integer, ByVal linkCount As Integer) As String
        Dim links As String = ""
        '首先要判断调用的类型是校内网还是全网
        Dim rs As Recordset

        ' At most linkCount active links of the given L_tw type with L_order=1 are selected.
        rs = DBMS.Execute("select top " & linkCount & " * from Asean_friendlink where L_unit=1 and L_tw=" & linkType & " and L_order=1", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Do While Not rs.EOF
            ' Type 1 renders 88x31 image links and other types render text links. Both go through
            ' Include/url.aspx.
            If linkType = 1 Then
                links = links & "<a href='" & AppConst.SiteUrl & "/Include/url.aspx?url=" & rs.Fields.Item("L_Url").Value & "' target='_blank' title='" & rs.Fields.Item("L_Name").Value & "'><img src='" & AppConst.SiteUrl & "/ad/userlink/" & rs.Fields.Item("L_pic").Value & "' width='88' height='31' border='0'></a>&nbsp;"
            Else
                links = links & "<a href='" & AppConst.SiteUrl & "/Include/url.aspx?url=" & rs.Fields.Item("L_Url").Value & "' target='_blank'>" & rs.Fields.Item("L_Name").Value & "</a>&nbsp;"
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
        Return links
    End Function

#End Region

End Class
