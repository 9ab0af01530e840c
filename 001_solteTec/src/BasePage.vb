''' <summary>基本的 <see cref="System.Web.UI.Page">ASP.NET页面</see>实现。</summary>
Public Class BasePage
    Inherits System.Web.UI.Page

End Class
''' <summary>实现了默认的安全功能的 <see cref="BasePage" />页面，对请求参数进行sql及html代码检查。</summary>
Public Class SafePage
    Inherits BasePage

    ''' <summary>触发 Page 对象的 PreInit 事件。</summary>
    ''' <param name="e">包含事件数据的 EventArgs 对象。</param>
    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        MyBase.OnPreInit(e)
        If AppConst.CookieUserID <> AppFun.FormatSQLValue(AppConst.CookieUserID, False) Then AppFun.ShowErrorPageQuery("Userid")
        If Me.ValidateRequest Then AppFun.DefendSQLAndHtml(Request.QueryString) : AppFun.DefendSQLAndHtml(Request.Form)
    End Sub

    ''' <summary>获取一个值，指示请求是否需要验证是否包含sql及html代码。此为受保护属性。</summary>
    ''' <returns>存在sql或html代码则为 True(默认),否则为 false。</returns>
    Protected Overridable ReadOnly Property ValidateRequest() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
''' <summary>客户端页面,实现了 <see cref="SafePage">页面</see>的默认安全功能，实现对客户端的默认权限验证。</summary>
Public Class ClientPage
    Inherits SafePage

    ''' <summary>触发 Page 对象的 PreInit 事件。</summary>
    ''' <param name="e">包含事件数据的 EventArgs 对象。</param>
    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        MyBase.OnPreInit(e)
        If Me.CheckAccredit Then Response.Write(Accredit.CheckAccredit())
    End Sub

    ''' <summary>对于客户端页面是否验证权限。此为受保护属性。</summary>
    ''' <returns>验证客户端权限则为 true(默认),否则为 false。</returns>
    Protected Overridable ReadOnly Property CheckAccredit() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>获取请求的页面地址。此为受保护属性，不能在网站的前台使用。</summary>
    ''' <returns>请求的页面地址，包含域名部分。</returns>
    <PageTag("请求页面地址")> Protected ReadOnly Property RequestUrl() As String
        Get
            Return Request.Url.ToString
        End Get
    End Property
    ''' <summary>获取地址栏参数值。此方法可在网站的前台使用。</summary>
    ''' <param name="name">要查找的值的键。</param>
    ''' <returns>指定 name 的值（如果未找到，则返回 null）。</returns>
    <PageTag("获取页面参数值")> Public Function QueryString(ByVal name As String) As String
        Return Request.QueryString(name)
    End Function
End Class

''' <summary>实现了默认权限验证的系统后台管理页面，只允许系统管理员级别用户登录。</summary>
Public MustInherit Class AdminPurviewPage
    Inherits SafePage

    ''' <summary>获取系统后台管理界面的权限级别，此为抽象属性。</summary>
    ''' <returns>权限级别代码，多个权限以“,”号分隔。</returns>
    Public MustOverride ReadOnly Property PurviewLevel() As String

    ''' <summary>触发 Page 对象的 PreInit 事件。</summary>
    ''' <param name="e">包含事件数据的 EventArgs 对象。</param>
    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        MyBase.OnPreInit(e)
        '检查静态页
        Dim msg As String
        If MakeHtml.IsBusy Then
            msg = "<font color='red' style='font-weight:bolder'>网站后台程序正在生成全站静态页面，请减少后台操作！</font><a href='{0}/{1}/Admin_MakeHtml.aspx?action=0'>点击查看生成进度。</a>"
            Response.Write(String.Format(msg, AppConst.SiteUrl, AppConst.ManagePath))
            If MakeHtml.VeryBusy Then Response.End()
        End If

        '验证平台登录
        AppFun.CheckAdminLogin(Me.PurviewLevel, True)
    End Sub


End Class
''' <summary>实现了登录到用户中心的权限的 <see cref="SafePage">页面类</see>。</summary>
Public Class MemberLoginPage
    Inherits SafePage

    ''' <summary>触发 Page 对象的 PreInit 事件。</summary>
    ''' <param name="e">包含事件数据的 EventArgs 对象。</param>
    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        MyBase.OnPreInit(e)
        AppFun.CheckMemberLogin(0, True, Me.CheckConfirm)
    End Sub

    ''' <summary>是否对需要登录并且通过认证的用户才能进入。此为受保护属性。</summary>
    ''' <returns>验证是否通过认证的用户进入则为 true(默认),否则为 false。</returns>
    Protected Overridable ReadOnly Property CheckConfirm() As Boolean
        Get
            Return True
        End Get
    End Property
End Class
''' <summary>会员中心短信功能页面。 <see cref="MemberLoginPage" /></summary>
Public Class MemberSmsPage
    Inherits MemberLoginPage

    ''' <summary>对于短信功能是可以未经过认证的用户进行短信发布。此为受保护属性。</summary>
    ''' <returns>验证是否通过认证的用户进入则为 true(默认),否则为 false。</returns>
    Protected Overrides ReadOnly Property CheckConfirm() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
''' <summary>实现了检查求职用户是否已登录的 <see cref="SafePage">页面类</see>。</summary>
''' <remarks>主要用于行业版的求职栏目。</remarks>
Public Class JobLoginPage
    Inherits SafePage

    ''' <summary>获取当前登录的求职用户的编号。</summary>
    Protected ReadOnly Property PersonId() As String
        Get
            Dim cid As String = AppFun.GetCookie("JobPerson", "puid")
            If AppFun.IsNull(cid) Then AppFun.ShowAlertMessage("请登录到个人求职专栏！", "/jobs/index.aspx", True)
            Return cid
        End Get
    End Property

    ''' <summary>触发 Page 对象的 PreInit 事件。</summary>
    ''' <param name="e">包含事件数据的 EventArgs 对象。</param>
    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        MyBase.OnPreInit(e)
        Dim _exist As Integer = CInt(DBMS.ExecScalar("select count(1) from person where uname='" & Replace(Me.PersonId, "'", "''") & "'"))
        If _exist <= 0 Then AppFun.ShowAlertMessage("请登录到个人求职专栏！", "/jobs/index.aspx", True)
    End Sub
End Class
