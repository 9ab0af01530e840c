Imports System.Configuration
Imports System.Xml

''' <summary>
''' 网站配置常量。取值来自 web.config 的 appSettings（其 file 属性指向 App_Data/AppSettings.config，
''' 保存的设置写在那里，因为“网站配置”页会用 App_Data 里的配置文件覆盖 Web.config）。
''' </summary>
Public Module AppConst
    ''' <summary>
    ''' Values stored by SetValue, persisted or not, live here and take precedence over appSettings
    ''' in GetValue for the life of the process. Keys ignore case. The dictionary also serves as the
    ''' lock that serialises settings-file writes.
    ''' </summary>
    Private ReadOnly memory As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>持久保存的设置文件（appSettings 的 file 属性）。</summary>
    Private ReadOnly Property SettingsFile() As String
        Get
            ' Resolved under the application base directory on every call. SetValue reads and
            ' rewrites this file.
            Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data/AppSettings.config")
        End Get
    End Property

    ''' <summary>读取配置值，没有时返回默认值。</summary>
    Public Function GetValue(ByVal key As String, ByVal defaultValue As Object) As Object
        ' The in-memory value is checked first. A key saved earlier in this process is therefore
        ' returned as saved, without consulting ConfigurationManager.
        SyncLock memory
            If memory.ContainsKey(key) Then Return memory(key)
        End SyncLock
        ' The lock covers only the dictionary lookup. ConfigurationManager.AppSettings returns
        ' Nothing only for an absent key, so a key present with an empty value yields "" rather
        ' than the default.
        Dim value As String = ConfigurationManager.AppSettings(key)
        If value Is Nothing Then Return defaultValue
        Return value
    End Function

    ''' <summary>设置配置值；persist 为 True 时写入设置文件，否则只保存在内存中。</summary>
    Public Sub SetValue(ByVal key As String, ByVal value As Object, ByVal persist As Boolean)
        ' Nothing is stored as "". A cleared key then reads back as "", not as the caller's
        ' default, and the later ToString call always has a value.
        If value Is Nothing Then value = ""
        SyncLock memory
            memory(key) = value
            ' When persist is False, the value is kept only in memory. Returning here still
            ' releases the SyncLock.
            If Not persist Then Return
            Dim doc As New XmlDocument()
            ' When the file does not exist yet, writing starts from an empty appSettings root. The
            ' first persisted key therefore creates the file.
            If IO.File.Exists(SettingsFile) Then doc.Load(SettingsFile) Else doc.LoadXml("<appSettings />")
            ' Looks for an existing add element with this key. The XPath attribute match is
            ' case-sensitive, unlike the in-memory dictionary, so keys differing only in case
            ' create separate elements in the file.
            Dim node As XmlElement = doc.DocumentElement.SelectSingleNode("add[@key='" & key & "']")
            If node Is Nothing Then
                node = doc.CreateElement("add")
                node.SetAttribute("key", key)
                doc.DocumentElement.AppendChild(node)
            End If
            node.SetAttribute("value", value.ToString())
            ' The whole document is saved while the lock is still held, so two SetValue calls in
            ' this process cannot interleave their load and save.
            doc.Save(SettingsFile)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A missing key gives "". CStr also converts non-string objects stored through SetValue.
    ''' </summary>
    Private Function GetString(ByVal key As String) As String
        Return CStr(GetValue(key, ""))
    End Function

    ''' <summary>
    ''' A missing key reads as "0". Unparsable text leaves value at 0, so "12a" or "" both give 0.
    ''' </summary>
    Private Function GetInteger(ByVal key As String) As Integer
        Dim value As Integer
        Integer.TryParse(CStr(GetValue(key, "0")), value)
        Return value
    End Function

    ''' <summary>
    ''' The raw value, or False when the key is missing, is passed to AppFun.IsTrue.
    ''' </summary>
    Private Function GetBoolean(ByVal key As String) As Boolean
        Return AppFun.IsTrue(GetValue(key, False))
    End Function

    ''' <summary>已登录会员的用户名（Cookie MemberLogin 的 Dallerio_userid）。</summary>
    Public ReadOnly Property CookieUserID() As String
        Get
            ' Reads the Dallerio_userid subkey of the MemberLogin cookie. The result is Nothing
            ' when the cookie is absent.
            Return AppFun.GetCookie("MemberLogin", "Dallerio_userid")
        End Get
    End Property

    ''' <summary>网站地址，不带结尾的 /。</summary>
    <PageTag("网站地址")> Public ReadOnly Property SiteUrl() As String
        Get
            Return GetString("SiteUrl").TrimEnd("/"c)
        End Get
    End Property

    ''' <summary>网站根目录的物理路径，带结尾的分隔符。</summary>
    Public ReadOnly Property SiteRootPath() As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>模板目录的物理路径。</summary>
    Public ReadOnly Property TempletDir() As String
        Get
            ' Path.Combine returns MBPath unchanged when it is rooted, and returns SiteRootPath
            ' alone when MBPath is empty.
            Return IO.Path.Combine(SiteRootPath, MBPath)
        End Get
    End Property

    ''' <summary>
    ''' This and the following string properties each read the appSettings key of the same name
    ''' through GetString, so an unset key yields "".
    ''' </summary>
    <PageTag("模板目录")> Public ReadOnly Property MBPath() As String
        Get
            Return GetString("MBPath")
        End Get
    End Property
    <PageTag("皮肤目录")> Public ReadOnly Property SkinPath() As String
        Get
            Return GetString("SkinPath")
        End Get
    End Property
    <PageTag("会员目录")> Public ReadOnly Property UserPath() As String
        Get
            Return GetString("UserPath")
        End Get
    End Property
    <PageTag("会员网站目录")> Public ReadOnly Property MemberPath() As String
        Get
            Return GetString("MemberPath")
        End Get
    End Property
    ''' <summary>
    ''' Admin pages use this to build redirects of the form ~/ManagePath/index.aspx in
    ''' CheckAdminLogin.
    ''' </summary>
    Public ReadOnly Property ManagePath() As String
        Get
            Return GetString("ManagePath")
        End Get
    End Property
    <PageTag("网站名称")> Public ReadOnly Property SiteName() As String
        Get
            Return GetString("SiteName")
        End Get
    End Property
    <PageTag("网站简称")> Public ReadOnly Property SiteNameFW() As String
        Get
            Return GetString("SiteNameFW")
        End Get
    End Property
    <PageTag("网站标题")> Public ReadOnly Property SiteTitle() As String
        Get
            Return GetString("SiteTitle")
        End Get
    End Property
    <PageTag("联系电话")> Public ReadOnly Property SiteTel() As String
        Get
            Return GetString("SiteTel")
        End Get
    End Property
    <PageTag("传真")> Public ReadOnly Property SiteFax() As String
        Get
            Return GetString("SiteFax")
        End Get
    End Property
    <PageTag("联系人")> Public ReadOnly Property SitePerson() As String
        Get
            Return GetString("SitePerson")
        End Get
    End Property
    <PageTag("网站Logo")> Public ReadOnly Property SiteLogo() As String
        Get
            Return GetString("SiteLogo")
        End Get
    End Property
    <PageTag("客服QQ")> Public ReadOnly Property SiteWebQQ() As String
        Get
            Return GetString("SiteWebQQ")
        End Get
    End Property
    <PageTag("论坛地址")> Public ReadOnly Property SiteBBS() As String
        Get
            Return GetString("SiteBBS")
        End Get
    End Property
    ''' <summary>二级域名后缀，如 .example.com。</summary>
    Public ReadOnly Property SiteDns() As String
        Get
            Return GetString("SiteDns")
        End Get
    End Property
    <PageTag("版本")> Public ReadOnly Property SiteVer() As String
        Get
            Return GetString("SiteVer")
        End Get
    End Property
    <PageTag("皮肤颜色")> Public ReadOnly Property SkinColor() As String
        Get
            Return GetString("SkinColor")
        End Get
    End Property
    Public ReadOnly Property WaterMarkColor() As String
        Get
            Return GetString("WaterMarkColor")
        End Get
    End Property
    ''' <summary>生成静态页面。</summary>
    Public ReadOnly Property JtHtml() As Boolean
        Get
            ' Like the other Boolean settings below, this is False when the key is absent.
            Return GetBoolean("JtHtml")
        End Get
    End Property
    ''' <summary>显示过期信息。</summary>
    Public ReadOnly Property InfoDQTime() As Boolean
        Get
            Return GetBoolean("InfoDQTime")
        End Get
    End Property
    ''' <summary>开通二级域名。</summary>
    Public ReadOnly Property SiteDnsTwo() As Boolean
        Get
            Return GetBoolean("SiteDnsTwo")
        End Get
    End Property
    ''' <summary>注册需要邮件确认。</summary>
    Public ReadOnly Property TrueMail() As Boolean
        Get
            Return GetBoolean("TrueMail")
        End Get
    End Property
    ''' <summary>每页显示条数。</summary>
    Public ReadOnly Property SiteListnum() As Integer
        Get
            ' Yields 0 when unset or not an integer, as do all the Integer settings below.
            Return GetInteger("SiteListnum")
        End Get
    End Property
    ''' <summary>
    ''' GetMemberInfonum returns Infonum01, 02 or 03 for member status 3, 6 or 11 respectively.
    ''' </summary>
    Public ReadOnly Property Infonum01() As Integer
        Get
            Return GetInteger("Infonum01")
        End Get
    End Property
    Public ReadOnly Property Infonum02() As Integer
        Get
            Return GetInteger("Infonum02")
        End Get
    End Property
    Public ReadOnly Property Infonum03() As Integer
        Get
            Return GetInteger("Infonum03")
        End Get
    End Property
    ''' <summary>
    ''' GetMemberProductsnum chooses among the three Productsnum settings by the same status values
    ''' 3, 6 and 11.
    ''' </summary>
    Public ReadOnly Property Productsnum01() As Integer
        Get
            Return GetInteger("Productsnum01")
        End Get
    End Property
    Public ReadOnly Property Productsnum02() As Integer
        Get
            Return GetInteger("Productsnum02")
        End Get
    End Property
    Public ReadOnly Property Productsnum03() As Integer
        Get
            Return GetInteger("Productsnum03")
        End Get
    End Property
    ''' <summary>
    ''' GetMemberClassadnum chooses among the three Classadnum settings by member status 3, 6 or 11.
    ''' </summary>
    Public ReadOnly Property Classadnum01() As Integer
        Get
            Return GetInteger("Classadnum01")
        End Get
    End Property
    Public ReadOnly Property Classadnum02() As Integer
        Get
            Return GetInteger("Classadnum02")
        End Get
    End Property
    Public ReadOnly Property Classadnum03() As Integer
        Get
            Return GetInteger("Classadnum03")
        End Get
    End Property
    ''' <summary>发布信息所得积分。</summary>
    Public ReadOnly Property C_Publish_Info() As Integer
        Get
            ' An unset or non-numeric value gives 0 points.
            Return GetInteger("C_Publish_Info")
        End Get
    End Property
    ''' <summary>发布产品所得积分。</summary>
    Public ReadOnly Property C_Publish_Products() As Integer
        Get
            Return GetInteger("C_Publish_Products")
        End Get
    End Property
End Module
