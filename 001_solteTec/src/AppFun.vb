Imports System.Web
Imports System.IO
Imports ADODB
Imports System.Security.Cryptography
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Web.UI
Imports System.Web.Configuration

Partial Public Class AppFun
    ''' <summary>
    ''' Reads the named field of the current row. A closed or missing recordset, no current row,
    ''' DBNull and an unknown field name all give Nothing, so callers cannot tell an absent field
    ''' from a null value.
    ''' </summary>
    Public Function GetValue(ByVal recordset As ADODB.Recordset, ByVal fieldName As String) As Object
        ' State 1 is ADODB's adStateOpen; a recordset in any other state has no readable Fields.
        If recordset Is Nothing OrElse recordset.State <> 1 Then Return Nothing '记录集不合法，如果不是 打开状态，返回空
        ' EOF or BOF means the cursor is not on a row, as with an empty result set, where both are
        ' true.
        If recordset.EOF OrElse recordset.BOF Then Return Nothing '判断记录集中是否存在记录，如果不存在，返回空
        Try
            If recordset.Fields(fieldName).Value Is DBNull.Value Then
                Return Nothing '判断字段值是否为空db null值，是返回空
            Else
                Return recordset.Fields(fieldName).Value '其他情况返回字段值
            End If
        Catch Exception As Exception
            Return Nothing '默认情况下，字段不存在，返回空
        End Try
    End Function

    ''' <summary>
    ''' Works like the name overload but addresses the field by its zero-based ordinal, so an
    ''' out-of-range index also reaches the catch and gives Nothing.
    ''' </summary>
    Public Function GetValue(ByVal recordset As ADODB.Recordset, ByVal fieldIndex As Integer) As Object
        If recordset Is Nothing OrElse recordset.State <> 1 Then Return Nothing '记录集不合法，如果不是 打开状态，返回空
        If recordset.EOF OrElse recordset.BOF Then Return Nothing '判断记录集中是否存在记录，如果不存在，返回空
        Try
            If recordset.Fields(fieldIndex).Value Is DBNull.Value Then
                Return Nothing '判断字段值是否为空db null值，是返回空
            Else
                Return recordset.Fields(fieldIndex).Value '其他情况返回字段值
            End If
        Catch Exception As Exception
            Return Nothing '默认情况下，字段不存在，返回空
        End Try
    End Function

    ''' <summary>
    ''' 获取当前站点频道名称
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetChannel(Optional ByVal request As HttpRequest = Nothing) As String
        ' Falls back to the current request so page code can call it with no arguments; outside an
        ' HTTP request HttpContext.Current is Nothing.
        If request Is Nothing Then request = HttpContext.Current.Request
        ' An explicit mkchnl query value takes priority over the folder of the requested page.
        Dim channel As String = request.QueryString("mkchnl")
        If IsNull(channel) Then
            ' Otherwise the channel is the page's folder: for "/info/list.aspx" GetDirectoryName
            ' gives "\info", and the trim below turns it into "info"; a page at the site root
            ' gives "".
            channel = request.FilePath
            channel = IO.Path.GetDirectoryName(channel)
        End If
        ' Trimming both slash kinds and lowercasing produces the bare key that GetChannelName
        ' matches against.
        Return channel.Trim("\"c, "/"c).ToLower
    End Function


    ''' <summary>
    ''' 将HTML代码转换为JS代码的格式
    ''' </summary>
    ''' <param name="html">html字符串</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertHtmlToJS(ByVal html As String) As String
        If html Is Nothing Then Return Nothing
        ' Splitting on CR and LF separately turns each CRLF into a line plus an empty piece, which
        ' the loop skips; the line breaks themselves are not kept in the output.
        Dim strs() As String = html.Split(ControlChars.Lf, ControlChars.Cr)

        ' Int(90000 * Rnd()) + 10000 lies in 10000..99999, giving a five-digit suffix so several
        ' generated blocks on one page are unlikely to share a variable.
        Dim codeVar As Object = Int(90000 * Rnd()) + 10000
        Dim varName As String = "html2jscript" & codeVar
        Dim code As String = "var " & varName & " = """";"
        For Each s As String In strs
            If s = "" Then Continue For
            ' Backslashes are escaped before quotes so the backslash added for each quote is not
            ' doubled again; the line a"b becomes html2jscriptNNNNN += "a\"b";.
            code &= vbCrLf & varName & " += """ & s.Replace("\", "\\").Replace("""", "\""") & """;"
        Next
        ' The script writes the rebuilt string at the point where it runs, so it must be included
        ' where the HTML should appear.
        code &= vbCrLf & "document.write(" & varName & ");" & vbCrLf

        Return code
    End Function

    ''' <summary>
    ''' 获取频道名称，根据浏览器文件路径中的文件夹获取
    ''' </summary>
    ''' <param name="channel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetChannelName(ByVal channel As String) As String
        If String.IsNullOrEmpty(channel) Then Return ""
        ' Five built-in channels have fixed display names, matched case-insensitively; any other
        ' key is looked up in the channel table.
        Select Case channel.ToLower
            Case "company" : Return "企业大全"
            Case "info" : Return "商业机会"
            Case "products" : Return "产品展厅"
            Case "shopping" : Return "订购中心"
            Case "classad"
                Return "分类信息"
        End Select
        ' An unknown key falls back to itself through GetChannelProperty, so it is shown under its
        ' own name.
        Return GetChannelProperty(channel, "c_name")
    End Function

    ''' <summary>
    ''' 获取频道相关属性
    ''' </summary>
    ''' <param name="channel"></param>
    ''' <param name="column"></param>
    ''' <param name="byColumn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetChannelProperty(ByVal channel As String, ByVal column As String, Optional ByVal byColumn As String = "C_dir") As Object
        ' The column argument becomes part of the SQL text as given; the {0} and {1} placeholders
        ' are passed to DBMS.ExecScalar together with byColumn and the escaped value.
        Dim strSql As String = "SELECT " & column & " FROM Asean_channel where {0}='{1}'"
        ' Doubling single quotes keeps a value such as o'neil inside the quoted literal as
        ' o''neil.
        Dim literal As String = If(channel Is Nothing, Nothing, channel.Replace("'", "''"))
        Dim value As Object = DBMS.ExecScalar(strSql, byColumn, literal)
        ' A null or empty result returns the channel argument itself.
        If IsNull(value) Then value = channel
        Return value
    End Function

    ''' <summary>
    ''' 检查并取得URL地址相应的网页内容
    ''' </summary>
    ''' <param name="url"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetRequestContent(ByVal url As String) As String
        ' Resume-next turns exceptions into Err state instead of throwing; only request creation
        ' is checked, so a malformed URL returns Nothing.
        On Error Resume Next
        Dim req As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
        If Err.Number <> 0 Then Return Nothing
        ' The body is decoded as UTF-8 whatever charset the server declares.
        Dim res As System.Net.HttpWebResponse = CType(req.GetResponse(), System.Net.HttpWebResponse)
        Dim stream As System.IO.Stream = res.GetResponseStream
        Dim reader As System.IO.StreamReader = New System.IO.StreamReader(stream, System.Text.Encoding.UTF8)
        Dim Contents As String = reader.ReadToEnd()
        reader.Close()
        reader.Dispose()
        stream.Close()
        stream.Dispose()
        res.Close()
        Return Contents
    End Function

    ''' <summary>
    ''' 显示无效参数页
    ''' </summary>
    ''' <param name="paramName">参数名称</param>
    ''' <remarks></remarks>
    Public Shared Sub ShowErrorPageQuery(ByVal paramName As String)
        ' The message records the offending parameter name, the client IP from REMOTE_ADDR and the
        ' server time, and links to the about page under the contact name from AppConst.
        Dim msg As String = String.Format("您提交的信息有无效数据[{0}]。|我们已经记录下了相关信息：|　　IP 地 址：{1}|　　操作时间：{2:yyyy-MM-dd HH:mm:ss}|请与 <a href='{3}/Aboutme.aspx'>{4}</a> 联系！" _
                                          , paramName _
                                          , HttpContext.Current.Request.ServerVariables("REMOTE_ADDR") _
                                          , Date.Now _
                                          , AppConst.SiteUrl _
                                          , AppConst.SitePerson _
                                          )
        ' ShowErrorMessage redirects and ends the response, so the caller's following code does
        ' not run.
        ShowErrorMessage(msg)
    End Sub

    ''' <summary>
    ''' 安全获取request ui输入参数 过滤SQL注入
    ''' </summary>
    ''' <param name="key">request key</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SafeRequest(ByVal key As String) As String
        ' Request.Item searches the query string, form, cookies and server variables in turn, so
        ' the key can be satisfied by any of them.
        Dim value As String = HttpContext.Current.Request.Item(key)
        Return FormatSQLValue(value, False)
    End Function

    ''' <summary>
    ''' 安全获取UI参数 非null才返回
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="defval"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SafeRequest(ByVal key As String, ByVal defval As Integer) As Integer
        ' Returns defval when the key is absent or empty, or when CInt rejects the text.
        Dim value As String = HttpContext.Current.Request.Item(key)
        If IsNull(value) Then Return defval
        Try
            ' CInt rounds fractional text using banker's rounding: "3.7" gives 4 and "2.5" gives
            ' 2; out-of-range values throw and fall to defval.
            Return CInt(value)
        Catch ex As Exception
            Return defval
        End Try
    End Function

    ''' <summary>
    ''' 安全写文本文件
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="contents"></param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub WriteTextFile(ByVal fileName As String, ByVal contents As String)
        ' Encoding.Default is the machine's ANSI code page under the .NET Framework, not UTF-8.
        WriteTextFile(fileName, contents, Encoding.Default)
    End Sub

    ''' <summary>
    ''' 安全写文本文件
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="contents"></param>
    Public Overloads Shared Sub WriteTextFile(ByVal fileName As String, ByVal contents As String, ByVal encoding As Encoding)
        If IsNull(fileName) Then Return
        ' A missing folder is created first; the file check runs only when the folder already
        ' existed, since a new folder holds no file.
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(fileName)) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(fileName))
        ElseIf IO.File.Exists(fileName) Then
            Dim finfo As New IO.FileInfo(fileName)
            ' Clearing the read-only flag lets WriteAllText overwrite the file instead of failing
            ' with an access error.
            finfo.IsReadOnly = False
        End If
        IO.File.WriteAllText(fileName, contents, encoding)
    End Sub

    ''' <summary>
    ''' 动态执行表达式，返回结果
    ''' </summary>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DynamicExecute(ByVal expression As String) As String
        ' Resolves the expression against AppFun with no instance, so only Shared methods carrying
        ' PageTagAttribute can be reached.
        Dim type As System.Type = GetType(AppFun)

        Return DynamicExecuteMethod(type, Nothing, expression)

    End Function

    ''' <summary>
    ''' 动态执行属性 返回属性值
    ''' </summary>
    ''' <param name="t"></param>
    ''' <param name="o"></param>
    ''' <param name="expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DynamicGetPropertyValue(ByVal t As System.Type, ByVal o As Object, ByVal expression As String) As String

        If IsNull(t) OrElse IsNull(expression) Then Return Nothing

        '定位属性
        Dim bindingFlags As Reflection.BindingFlags = Reflection.BindingFlags.IgnoreCase Or _
                                                        Reflection.BindingFlags.Instance Or _
                                                        Reflection.BindingFlags.Static Or _
                                                        Reflection.BindingFlags.Public Or _
                                                        Reflection.BindingFlags.NonPublic Or _
                                                        Reflection.BindingFlags.GetProperty
        ' The flags make the lookup case-insensitive and include private, static and instance
        ' properties; o must be an instance for instance properties.
        Dim propertyInfo As System.Reflection.PropertyInfo = t.GetProperty(expression, bindingFlags)
        If propertyInfo Is Nothing Then Return Nothing '属性不存在
        ' Inherit is False, so the attribute must be declared on the property itself.
        Dim attrs As PageTagAttribute() = CType(propertyInfo.GetCustomAttributes(GetType(PageTagAttribute), False), PageTagAttribute())
        If attrs Is Nothing OrElse attrs.Length = 0 Then
            '未标记的属性禁止调用
            Return Nothing
        End If
        ' Concatenating with "" turns a Nothing value into "".
        Return "" & propertyInfo.GetValue(o, Nothing)

    End Function


    ''' <summary>
    ''' 动态执行表达式，返回结果
    ''' </summary>
    ''' <param name="t">类型</param>
    ''' <param name="o">类型实例</param>
    ''' <param name="expression">表达式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DynamicExecuteMethod(ByVal t As System.Type, ByVal o As Object, _
                                                ByVal expression As String, Optional ByVal parmSplit As Char = ","c, _
                                                Optional ByVal emptyIsNull As Boolean = True _
                                                ) As String

        '去除定位符<>%=
        expression = expression.Trim("<>%=".ToCharArray)

        '解析expression，获取方法名称和参数
        Dim items() As String = expression.Split("()".ToCharArray)

        '定位方法
        Dim bindingFlags As Reflection.BindingFlags = Reflection.BindingFlags.IgnoreCase Or _
                                                        Reflection.BindingFlags.Instance Or _
                                                        Reflection.BindingFlags.Static Or _
                                                        Reflection.BindingFlags.Public Or _
                                                        Reflection.BindingFlags.NonPublic
        ' Example: "<%=GetMemberTypeName(6)%>" is trimmed to "GetMemberTypeName(6)" and split on
        ' both parentheses into "GetMemberTypeName", "6" and "", so items(0) is the method name
        ' and items(1) is the argument list. GetMethod by name throws AmbiguousMatchException when
        ' overloads share the name.
        Dim methodInfo As System.Reflection.MethodInfo = t.GetMethod(items(0), bindingFlags)


        If methodInfo Is Nothing Then
            '方法不存在
            Return Nothing
        End If
        ' Methods without PageTagAttribute are refused, which limits page expressions to the
        ' tagged set.
        Dim attrs As PageTagAttribute() = CType(methodInfo.GetCustomAttributes(GetType(PageTagAttribute), False), PageTagAttribute())
        If attrs Is Nothing OrElse attrs.Length = 0 Then
            '未标记的方法禁止调用
            Return Nothing
        End If
        '定位方法参数信息
        Dim parameterInfos As System.Reflection.ParameterInfo() = methodInfo.GetParameters

        ' A parameterless method ignores any argument text, and its result is converted to String
        ' on return.
        If parameterInfos.Length = 0 Then
            '无参数执行
            Return methodInfo.Invoke(o, Nothing)
        End If
        '获取表达式参数
        Dim params() As String
        ' An expression with no opening parenthesis, such as "Foo", supplies no arguments.
        If items.Length < 2 Then
            params = New String() {}
        Else
            ' Arguments are split on parmSplit without regard to quotes, so an argument containing
            ' the separator becomes two.
            params = items(1).Split(parmSplit)
        End If

        '解析传参，生成参数数组
        Dim args As New ArrayList
        ' Only positions present on both sides are parsed; three argument texts for a
        ' two-parameter method give maxIndex 1, and the third text is dropped.
        Dim maxIndex As Integer = Math.Min(params.Length, parameterInfos.Length) - 1
        For i As Integer = 0 To maxIndex
            '仅解析页面上传入的参数
            Try
                ' Surrounding double quotes, single quotes and spaces are stripped, so 'abc' and
                ' "abc" both become abc.
                Dim param As String = params(i).Trim(""""c, "'"c, " "c)
                If emptyIsNull AndAlso String.IsNullOrEmpty(param) Then
                    param = Nothing
                    ' For a parameter without a default, ParameterInfo.DefaultValue is
                    ' DBNull.Value.
                    args.Add(parameterInfos(i).DefaultValue)
                    Continue For
                End If
                ' Argument text passes through FormatSQLValue before conversion, so the method
                ' receives the filtered text.
                param = FormatSQLValue(param, False)
                If parameterInfos(i).ParameterType.IsEnum Then
                    ' Enum.Parse accepts a member name, case-sensitively, or numeric text.
                    args.Add([Enum].Parse(parameterInfos(i).ParameterType, param))
                Else
                    ' "6" becomes Integer 6, while "abc" for an Integer throws FormatException
                    ' into the catch.
                    args.Add(Convert.ChangeType(param, parameterInfos(i).ParameterType))
                End If
            Catch exc As Exception
                '默认情况下，参数可选
                If parameterInfos(i).IsOptional Then
                    ' On an optional parameter, a conversion failure falls back to its default
                    ' value.
                    args.Add(parameterInfos(i).DefaultValue)
                Else
                    '异常抛出，导致失败
                    If exc.InnerException Is Nothing Then
                        Throw exc
                    Else
                        Throw exc.InnerException
                    End If
                End If
            End Try
        Next
        '设置其他可选参数
        For i As Integer = maxIndex + 1 To parameterInfos.Length - 1
            ' Parameters beyond the supplied arguments get their default if optional and Nothing
            ' otherwise, so Invoke receives one value per parameter.
            If parameterInfos(i).IsOptional Then
                args.Add(parameterInfos(i).DefaultValue)
            Else
                args.Add(Nothing)
            End If
        Next
        '返回方法执行结果
        Try
            ' Concatenating with "" turns a Nothing result into "".
            Return "" & methodInfo.Invoke(o, args.ToArray)
        Catch exc As Exception
            ' Invoke wraps exceptions from the target in TargetInvocationException; rethrowing the
            ' inner one gives callers the method's own exception type.
            If exc.InnerException Is Nothing Then
                Throw exc
            Else
                Throw exc.InnerException
            End If
        End Try

    End Function

    ''' <summary>
    ''' 获取指定文件夹下面所有文件大小的总和
    ''' </summary>
    ''' <param name="folder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFolderSize(ByVal folder As String) As Long
        ' Sums file lengths in bytes over all nesting levels: files of 100 and 200 bytes plus a
        ' subfolder totalling 50 give 350.
        Dim size As Long = 0
        If Not IO.Directory.Exists(folder) Then Return 0
        ' A path with a colon shorter than four characters, such as "C:" or "C:\", is treated as a
        ' drive root and reported as 0 without scanning.
        If InStr(folder, ":") > 0 AndAlso Len(folder) < 4 Then
            Return 0
        End If
        Dim files() As String = IO.Directory.GetFiles(folder)
        Dim dirs() As String = IO.Directory.GetDirectories(folder)
        If files IsNot Nothing AndAlso files.Length > 0 Then
            For i As Integer = 0 To files.Length - 1
                Dim file As New IO.FileInfo(files(i))
                size += file.Length
            Next
        End If
        If dirs IsNot Nothing AndAlso dirs.Length > 0 Then
            For i As Integer = 0 To dirs.Length - 1
                size += GetFolderSize(IO.Path.Combine(folder, dirs(i)))
            Next
        End If
        Return size
    End Function

    ''' <summary>
    ''' 复制文件夹
    ''' </summary>
    ''' <param name="oldp">源文件夹</param>
    ''' <param name="newp">目标文件夹</param>
    ''' <param name="searchPattern">查询模式，如*.txt或*.*，默认为"*.*"  </param>
    ''' <remarks></remarks>
    Public Shared Sub CopyFolder(ByVal oldp As String, ByVal newp As String, ByVal ParamArray searchPattern As String())
        ' A missing source does nothing; the target is created if needed, and the copy stops if it
        ' still does not exist.
        If Not IO.Directory.Exists(oldp) Then Return
        If Not IO.Directory.Exists(newp) Then IO.Directory.CreateDirectory(newp)
        If Not IO.Directory.Exists(newp) Then Return
        ' Comparing full paths skips copying a folder onto itself.
        If IO.Path.GetFullPath(oldp) = IO.Path.GetFullPath(newp) Then Return
        If searchPattern Is Nothing OrElse searchPattern.Length = 0 Then
            searchPattern = New String() {"*.*"}
        End If
        Dim files() As String
        ' Each pattern is applied separately, so a file matching two patterns is copied twice, the
        ' second copy overwriting the first.
        For Each pattern As String In searchPattern
            files = IO.Directory.GetFiles(oldp, pattern)
            If Not files Is Nothing AndAlso files.Length > 0 Then
                For i As Integer = 0 To files.Length - 1
                    Dim filePath As String = newp & "/" & IO.Path.GetFileName(files(i))
                    If IO.File.Exists(filePath) Then
                        Dim finfo As New IO.FileInfo(filePath)
                        ' The read-only flag on an existing target is cleared so the overwriting
                        ' Copy does not fail.
                        finfo.IsReadOnly = False
                    End If
                    IO.File.Copy(files(i), filePath, True)
                Next
            End If
        Next
        '递归循环复制子文件夹
        Dim dirs() As String = IO.Directory.GetDirectories(oldp)
        If Not dirs Is Nothing AndAlso dirs.Length > 0 Then
            For i As Integer = 0 To dirs.Length - 1
                ' Each subfolder is recreated under the target by name and copied with the same
                ' patterns, so the tree is mirrored, including folders that end up empty.
                Dim newc As String = newp & "/" & IO.Path.GetFileName(dirs(i))
                If Not IO.Directory.Exists(newc) Then
                    IO.Directory.CreateDirectory(newc)
                End If
                CopyFolder(dirs(i), newc, searchPattern)
            Next i
        End If
    End Sub


    ''' <summary>
    ''' Reads loosely typed flags: Booleans as they are, numbers as nonzero, known words, and ADODB
    ''' fields or cookies by their value; null or empty is False.
    ''' </summary>
    Public Shared Function IsTrue(ByVal value As Object) As Boolean
        If IsNull(value) Then Return False
        If TypeOf value Is Boolean Then
            Return CBool(value)
        ElseIf IsNumeric(value) Then
            Return CLng(value) <> 0
        ElseIf TypeOf value Is String Then
            ' LCase makes the word match case-insensitive, so "YES" and "Ok" are True.
            Select Case LCase(CStr(value))
                Case "true", "yes", "t", "y", "ok", "1", ".t.", "right"
                    Return True
                Case Else
                    ' Other strings go to CBool, which accepts "false"; text that CBool rejects
                    ' raises an error that resume-next skips, reaching Err.Clear and returning
                    ' False.
                    On Error Resume Next
                    Return CBool(value)
                    Err.Clear()
                    Return False
            End Select
        ElseIf TypeOf value Is ADODB.Field Then
            Return IsTrue(value.Value)
        ElseIf TypeOf value Is HttpCookie Then
            Return IsTrue(value.Value)
        End If
        ' Any other type, such as a Date, counts as False.
        Return False
    End Function


    ' Methods
    ''' <summary>
    ''' 验证是否为空
    ''' </summary>
    ''' <returns>返回为空，则返回flase；返回不为空，则返回True</returns>
    ''' <remarks></remarks>
    Public Shared Function NotNull(ByVal value As Object) As Boolean
        Return (Not IsNull(value))
    End Function

    ''' <summary>
    ''' 判定对象是否为空
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNull(ByVal value As Object) As Boolean
        ' Nothing and DBNull are null, while strings count only when empty, so "  " is not null.
        If (value Is Nothing) OrElse (value Is System.DBNull.Value) Then Return True
        If TypeOf value Is String Then Return String.IsNullOrEmpty(CStr(value))
        ' ADODB fields and cookies are judged by their Value, recursively.
        If TypeOf value Is ADODB.Field Then Return IsNull(value.Value)
        If TypeOf value Is HttpCookie Then Return IsNull(value.Value)
        Return False
    End Function

    ''' <summary>
    ''' 验证是否为空，不为空转化为整数
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="defvalue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNull(ByVal value As Object, ByVal defvalue As Integer) As Integer
        ' Each typed overload returns defvalue for whatever the single-argument IsNull calls null,
        ' otherwise converts; text that fails conversion, such as "abc" to Integer, throws instead
        ' of returning defvalue.
        If IsNull(value) = True Then Return defvalue
        If TypeOf value Is ADODB.Field Then Return CInt(value.Value)
        If TypeOf value Is HttpCookie Then Return CInt(value.Value)
        Return CInt(value)
    End Function


    ''' <summary>
    ''' 验证是否为空，不为空转化为布尔型
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="defvalue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNull(ByVal value As Object, ByVal defvalue As Boolean) As Boolean
        If IsNull(value) = True Then Return defvalue
        If TypeOf value Is ADODB.Field Then Return CBool(value.Value)
        If TypeOf value Is HttpCookie Then Return CBool(value.Value)
        Return CBool(value)
    End Function
    ''' <summary>
    ''' 验证是否为空，不为空转化为字符串
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="defvalue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNull(ByVal value As Object, ByVal defvalue As String) As String
        If IsNull(value) = True Then Return defvalue
        If TypeOf value Is ADODB.Field Then Return CStr(value.Value)
        If TypeOf value Is HttpCookie Then Return CStr(value.Value)
        Return CStr(value)
    End Function
    ''' <summary>
    ''' 验证是否为空，不为空转化为日期 
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="defvalue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNull(ByVal value As Object, ByVal defvalue As System.DateTime) As System.DateTime
        If IsNull(value) = True Then Return defvalue
        If TypeOf value Is ADODB.Field Then Return CDate(value.Value)
        If TypeOf value Is HttpCookie Then Return CDate(value.Value)
        Return CDate(value)
    End Function


    Public Shared Function ContainStr(ByVal str1 As String, ByVal str2 As String, Optional ByVal splitChar As Char = ","c) As Boolean
        If IsNull(str1) Then Return False
        If IsNull(str2) Then Return False
        ' Wrapping both sides in the separator forces item boundaries: ContainStr("a,bc","bc")
        ' looks for ",bc," in ",a,bc," and is True, while "b" is False; a multi-item str2 matches
        ' only as a consecutive run.
        str1 = CStr(splitChar) & str1.Trim(splitChar).ToLower & CStr(splitChar)
        str2 = CStr(splitChar) & str2.Trim(splitChar).ToLower & CStr(splitChar)
        Return str1.IndexOf(str2) >= 0
    End Function

    Public Shared Sub ShowErrorMessage(ByVal Strmessige As String)
        ' The message reaches error.aspx in a URL-encoded cookie rather than in the query string.
        HttpContext.Current.Response.Cookies("errormsg").Value = HttpContext.Current.Server.UrlEncode(Strmessige)
        ' Passing True ends the response, which in ASP.NET aborts the current thread.
        HttpContext.Current.Response.Redirect("~/error.aspx", True)
    End Sub


    ''' <summary>
    ''' 获取会员查看会员信息权限
    ''' </summary>
    ''' <param name="purview"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSeeNewsPurview(ByVal purview As Integer) As String
        ' Values other than 0, 3, 6 and 11 give a single space rather than an empty string.
        Select Case purview
            Case 0
                Return "网站游客"
            Case 3
                Return "免费会员"
            Case 6
                Return AppConst.SiteNameFW & "会员"
            Case 11
                Return "金牌供应商"
            Case Else
                Return " "
        End Select
    End Function

    ''' <summary>
    ''' 获取会员类型名称
    ''' </summary>
    ''' <param name="habitus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PageTag()>
    Public Shared Function GetMemberTypeName(ByVal habitus As Integer) As String
        ' Unlisted codes, including negatives, are shown as visitors; the PageTag attribute makes
        ' this method callable from page expressions through DynamicExecuteMethod.
        Select Case habitus
            Case 0
                Return "未验证会员"
            Case 3
                Return "免费会员"
            Case 6
                Return AppConst.SiteNameFW & "会员"
            Case 9
                Return "银牌会员"
            Case 11
                Return "金牌供应商"
            Case Else
                Return "游客"
        End Select
    End Function

    <PageTag("HTML格式输出参数", Nothing)> _
    Public Shared Function OutputHtml(ByVal StrInput As String) As String
        If IsNull(StrInput) Then Return StrInput
        ' Ampersands are escaped first so the entities added by later replacements are not escaped
        ' again.
        StrInput = Replace(StrInput, "&", "&amp;")
        ' Turning every space into &nbsp; keeps runs of spaces visible in the rendered page.
        StrInput = Replace(StrInput, " ", "&nbsp;")
        StrInput = Replace(StrInput, "<", "&lt;")
        StrInput = Replace(StrInput, ">", "&gt;")
        StrInput = Replace(StrInput, """", "&quot;")
        StrInput = Replace(StrInput, "'", "&#39;")
        ' Only CRLF pairs become <br>; a lone LF or CR is left as it is.
        StrInput = Replace(StrInput, vbCrLf, "<br>")
        Return StrInput
    End Function

End Class
