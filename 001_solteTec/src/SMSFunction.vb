''' <summary>
''' Shared string helpers for storing text, showing it as HTML and deriving a host-bound hash. The
''' base64 pair only swaps single quotes with the token "*quot?" and back, so decode undoes encode.
''' LTreplace and RNreplace turn raw text into HTML entities and line breaks. FCreplace turns
''' emoticon codes and [mu] tags into image and embed markup. crate_str builds a hash through
''' AppFun.MD5Encrypt from two inputs and this server's variables, and check_str rebuilds that same
''' hash to compare against a stored one.
''' </summary>
Public Class SMSFunction
    Public Shared Function base64_encode(ByVal str)
        str = Replace(str, "'", "*quot?")
        Return str
    End Function
    Public Shared Function base64_decode(ByVal str)
        ' 编码无法解析问题的函数
        str = Replace(str, "*quot?", "'")
        Return str
    End Function
    ''' <summary>
    ''' "&amp;" is escaped before "&lt;", "&gt;" and the quote, so entities already produced are not
    ''' escaped twice: "&lt;" ends as "&amp;lt;", not "&amp;amp;lt;".
    ''' </summary>
    Public Shared Function LTreplace(ByVal str)
        '部分资料查询时显示
        str = Replace(str, "&", "&amp;")
        str = Replace(str, "<", "&lt;")
        str = Replace(str, ">", "&gt;")
        str = Replace(str, " ", "&nbsp;")
        str = Replace(str, """", "&quot;")
        Return str
    End Function
    Public Shared Function RNreplace(ByVal str)
        '文章输出专用函数
        str = Replace(str, vbLf, "")
        ' LF is removed before CR becomes "<br>", so a CRLF pair yields exactly one break.
        str = Replace(str, vbCr, "<br>")
        ' This restores "<br>" tags that were escaped earlier, for example by LTreplace.
        str = Replace(str, "&lt;br&gt;", "<br>")
        str = Replace(str, "*amp;", "&amp;")
        '字符处理
        str = Replace(str, "*plus;", "+")
        ' This token maps to "#", unlike the "*quot?" token used by the base64 pair.
        str = Replace(str, "*quot;", "#")
        str = Replace(str, "*nbsp;", vbTab)
        Return str
    End Function
    Public Shared Function freplace(ByVal str)
        ' A value that AppFun.IsNull accepts is returned untouched.
        If AppFun.IsNull(str) Then Return str
        str = Replace(str, "'", "")
        str = Replace(str, """", "")
        Return str
    End Function
    Public Shared Function FCreplace(ByVal str)
        '文章输出表情函数
        '前后跟随情况不同，避免被二次转换
        str = Replace(Replace(Replace(str, ":_", "<img src='image/img/14.gif' border=0>"), "[mu]", "<br><center><embed src='"), "[/mu]", "' height=45 width=250 loop=true autostart=false></embed></center>")
        ' ":()" is replaced here, before ":(" and ":)" further down, so it becomes image 26
        ' instead of image 9 followed by ")".
        str = Replace(Replace(str, ":()", "<img src='image/img/26.gif' border=0>"), "@_#", "<img src='image/img/27.gif' border=0>").Replace("&)", "<img src='image/img/25.gif' border=0>")
        str = Replace(Replace(Replace(Replace(str, ":D", "<img src='image/img/1.gif' border=0>"), "8)", "<img src='image/img/11.gif' border=0>"), ":~", "<img src='image/img/15.gif' border=0>"), "=^_^=", "<img src='image/img/16.gif' border=0>")
        str = Replace(Replace(Replace(Replace(str, "b)", "<img src='image/img/17.gif' border=0>"), ":o", "<img src='image/img/18.gif' border=0>"), "?_?", "<img src='image/img/19.gif' border=0>"), ":0", "<img src='image/img/20.gif' border=0>")
        str = Replace(Replace(Replace(Replace(str, ";)", "<img src='image/img/21.gif' border=0>"), "K)", "<img src='image/img/2.gif' border=0>"), "B)", "<img src='image/img/3.gif' border=0>"), "^o^", "<img src='image/img/4.gif' border=0>")
        str = Replace(Replace(Replace(Replace(str, "*^_^*", "<img src='image/img/5.gif' border=0>"), ":*", "<img src='image/img/6.gif' border=0>"), ":{", "<img src='image/img/7.gif' border=0>"), ":)~", "<img src='image/img/8.gif' border=0>")
        str = Replace(Replace(Replace(Replace(str, ":(", "<img src='image/img/9.gif' border=0>"), "@_@", "<img src='image/img/10.gif' border=0>"), ":)", "<img src='image/img/12.gif' border=0>"), ":p", "<img src='image/img/13.gif' border=0>")
        str = Replace(Replace(Replace(Replace(str, "%(", "<img src='image/img/22.gif' border=0>"), "*_*", "<img src='image/img/23.gif' border=0>"), ":8", "<img src='image/img/24.gif' border=0>"), "&)", "<img src='image/img/25.gif' border=0>")
        str = Replace(Replace(str, ":()", "<img src='image/img/26.gif' border=0>"), "@_#", "<img src='image/img/27.gif' border=0>")
        Return str
    End Function
    Public Shared Function crate_str(ByVal str1, ByVal str2)
        '生成加密准密钥
        str1 = Mid(str1, 1, 10)
        str2 = Mid(str2, 1, 10)
        '用当前服务器的其他信息生成额外密码，增加安全性
        Dim tmp As Object = System.Web.HttpContext.Current.Request.ServerVariables("SERVER_NAME") & System.Web.HttpContext.Current.Request.ServerVariables("LOCAL_ADDR") & System.Web.HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE")
        Return AppFun.MD5Encrypt(str1 & tmp & str2, "")
    End Function
    Public Shared Function check_str(ByVal str1, ByVal str2, ByVal md5str) As Boolean
        '生成准密钥，并验证
        str1 = Mid(str1, 1, 10)
        str2 = Mid(str2, 1, 10)
        ' Only the first 32 characters of the stored value are compared. check_str repeats
        ' crate_str's derivation, so check_str(a, b, crate_str(a, b)) is True on the same server.
        md5str = Mid(md5str, 1, 32)
        Dim tmp As Object = System.Web.HttpContext.Current.Request.ServerVariables("SERVER_NAME") & System.Web.HttpContext.Current.Request.ServerVariables("LOCAL_ADDR") & System.Web.HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE")
        Dim newmd5 As Object = AppFun.MD5Encrypt(str1 & tmp & str2, "")
        If newmd5 = md5str Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
