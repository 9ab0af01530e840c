''' <summary>
''' 静态化频道首页
''' </summary>
''' <remarks></remarks>
Public Class Article_make_index : Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
    ''' <summary>
    ''' Requests the channel's dynamic index.aspx over HTTP from AppConst.SiteUrl and saves the
    ''' response as a static index.html in the channel's folder. It then redirects to a success page
    ''' that links to the new file.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim channelid, channelPath, Content, Msg
        channelid = AppFun.IsNull(Request("channelid"), 0)
        channelPath = AppFun.GetChannelProperty(channelid, "c_dir", "ID")
        If AppFun.IsNull(channelPath) Then
            AppFun.ShowErrorMessage("无效的频道参数！")
        End If

        Dim url, DestPath As String
        url = AppConst.SiteUrl & "/" & channelPath & "/index.aspx"
        ' For channelPath "news", this maps to the site root folder plus "news/index.html".
        DestPath = Request.MapPath("~/") & channelPath & "/index.html"
        Content = AppFun.GetRequestContent(url)
        AppFun.WriteTextFile(DestPath, Content)
        Msg = AppFun.GetChannelName(channelPath) & "首页生成成功！"

        Response.Redirect("Admin_Success.aspx?name=" & Msg & "&Url=../" & channelPath & "/index.html")
    End Sub

End Class
