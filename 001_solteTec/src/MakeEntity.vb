''' <summary>
''' Fetches a site page over HTTP and, when a file name is given, saves the response under the site
''' root. The constructor only stores its arguments, and Make does the work: it joins the relative
''' Url to AppConst.SiteUrl and, with no file name, just requests the page and discards the result.
''' Otherwise it skips files that already exist unless overwrite was passed. Errors are logged with
''' the source and target URLs and rethrown only when MakeHtml.ExceptionStop is set.
''' </summary>
Friend Class MakeEntity
    Private _url As String, _file As String, _html As String, _overWrite As Boolean
    Private _guid As Guid
    Sub New(ByVal strUrl As String, ByVal strFile As String, Optional ByVal strHtml As String = Nothing, Optional ByVal overwrite As Boolean = False)
        _url = strUrl
        _file = strFile
        _html = strHtml
        _overWrite = overwrite
        _guid = Guid.NewGuid()
    End Sub
    Sub Make()
        Dim strContent As [Object], strPathFile, strUrl
        Try
            ' Leading dots, slashes and tildes are stripped before joining, so "~/news/list.aspx"
            ' becomes SiteUrl & "/" & "news/list.aspx" whether or not SiteUrl ends with a slash.
            strUrl = Url.TrimStart("."c, "/"c, "~"c)
            strUrl = (AppConst.SiteUrl.TrimEnd("/"c) & "/") & strUrl
            If String.IsNullOrEmpty(FileName) Then
                AppFun.GetRequestContent(CStr(strUrl))
                Exit Sub
            End If
            ' FileName is relative to AppConst.SiteRootPath; this existence check is the only
            ' thing that stops a rebuild when overwrite is False.
            strPathFile = IO.Path.Combine(AppConst.SiteRootPath, FileName)
            If IO.File.Exists(strPathFile) AndAlso Not _overWrite Then Exit Sub
            '取得 HTML
            strContent = AppFun.GetRequestContent(CStr(strUrl))
            AppFun.WriteTextFile(strPathFile, strContent)
            strContent = Nothing
        Catch ex As Exception
            AppFun.WriteException("生成：" + Url + " TO：" + HtmlUrl)
            AppFun.WriteException(ex)
            If MakeHtml.ExceptionStop Then Throw ex
        End Try
    End Sub
    Public ReadOnly Property Url() As String
        Get
            Return _url
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return _file
        End Get
    End Property

    Public ReadOnly Property Overwrite() As Boolean
        Get
            Return _overWrite
        End Get
    End Property

    Public ReadOnly Property HtmlUrl() As String
        Get
            Dim objHtml = AppFun.IsNull(_html, FileName)
            If AppFun.IsNull(objHtml) Then Return Nothing
            ' Built with the same trimming and joining as the request URL in Make, so the logged
            ' target reads as a site URL rather than a disk path.
            objHtml = objHtml.TrimStart("."c, "/"c, "~"c)
            objHtml = (AppConst.SiteUrl.TrimEnd("/"c) & "/") & objHtml
            Return CStr(objHtml)
        End Get
    End Property
End Class
