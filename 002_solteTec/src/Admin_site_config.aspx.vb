' Saves the site-wide settings form posted with Action=SaveConfig, then restarts the application
' so the new values take effect. SaveConfig writes the fields to the first Asean_config row and to
' AppConst, and restarts generation timing through MakeHtml. It then swaps in the Web.config
' variant that matches the JtHtml setting and finally unloads the AppDomain. These steps run in
' that order within one request, so the database and AppConst hold the new values before the
' configuration file is replaced.
Option Strict Off
Option Explicit On
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration

Imports System.Web

Imports System.IO

Partial Class Admin_Admin_site_config
    Inherits AdminPurviewPage

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any other request, including a plain first visit, does nothing here.
        If Trim(Request("Action")) = "SaveConfig" Then
            Call SaveConfig()
        End If
    End Sub

    Public Sub SaveConfig()

        Dim myrs As ADODB.Recordset
        ' Only the first row of Asean_config is opened and edited, with a pessimistic lock so that
        ' the Update below writes back to it.
        myrs = DBMS.Execute("SELECT TOP 1 * FROM Asean_config", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        myrs.Fields("C_keyword").Value = Request.Form("C_keyword")
        myrs.Fields("C_citylogo").Value = Request.Form("C_citylogo")
        myrs.Fields("C_cityurl").Value = Request.Form("C_cityurl")
        myrs.Fields("C_cityname").Value = Request.Form("C_cityname")
        myrs.Fields("C_citytitle").Value = Request.Form("C_citytitle")
        myrs.Fields("C_cityver").Value = Request.Form("C_cityver")
        myrs.Fields("C_citydns").Value = Request.Form("C_citydns")
        myrs.Fields("C_cityaddress").Value = Request.Form("C_cityaddress")
        myrs.Fields("C_cityWebqq").Value = Request.Form("C_cityWebqq")
        myrs.Fields("C_cityTel").Value = Request.Form("C_cityTel")
        myrs.Fields("C_citypreson").Value = Request.Form("C_citypreson")
        myrs.Fields("C_citybottom").Value = Request.Form("C_citybottom")
        myrs.Fields("C_emailserver").Value = Request.Form("C_emailserver")
        myrs.Fields("C_emailuser").Value = Request.Form("C_emailuser")
        myrs.Fields("C_emailpass").Value = Request.Form("C_emailpass")
        myrs.Fields("C_citynamefw").Value = Request.Form("C_citynamefw")
        myrs.Fields("C_publish_info").Value = Request.Form("C_publish_info")
        myrs.Fields("C_Publish_Products").Value = Request.Form("C_Publish_Products")
        myrs.Fields("C_cityFax").Value = Request.Form("C_cityFax")
        myrs.Fields("c_citymii").Value = Request.Form("c_citymii")
        myrs.Fields("C_citybbs").Value = Request.Form("C_citybbs")
        myrs.Update()
        myrs.Close()
        myrs = Nothing

        ' The same values also go to AppConst, sometimes under a different key name, for example
        ' C_citypreson stored as SitePerson.
        AppConst.SetValue("SiteUrl", Request.Form("C_cityurl"), True)
        AppConst.SetValue("SiteKeyword", Request.Form("C_keyword"), True)
        AppConst.SetValue("SiteLogo", Request.Form("C_citylogo"), True)
        AppConst.SetValue("SiteName", Request.Form("C_cityname"), True)
        AppConst.SetValue("SiteTitle", Request.Form("C_citytitle"), True)
        AppConst.SetValue("SiteVer", Request.Form("C_cityver"), True)
        AppConst.SetValue("SiteDns", Request.Form("C_citydns"), True)
        AppConst.SetValue("SiteAddress", Request.Form("C_cityaddress"), True)
        AppConst.SetValue("SiteWebQQ", Request.Form("C_cityWebqq"), True)
        AppConst.SetValue("SiteTel", Request.Form("C_cityTel"), True)
        AppConst.SetValue("SitePerson", Request.Form("C_citypreson"), True)
        AppConst.SetValue("SiteBottom", Request.Form("C_citybottom"), True)
        AppConst.SetValue("SiteEmailServer", Request.Form("C_emailserver"), True)
        AppConst.SetValue("SiteEmailUser", Request.Form("C_emailuser"), True)
        AppConst.SetValue("SiteEmailPass", Request.Form("C_emailpass"), True)
        AppConst.SetValue("SiteNameFW", Request.Form("C_citynamefw"), True)
        AppConst.SetValue("SiteFax", Request.Form("C_cityFax"), True)
        AppConst.SetValue("SiteMII", Request.Form("c_citymii"), True)
        AppConst.SetValue("SiteBBS", Request.Form("C_citybbs"), True)
        ' These path settings go only to AppConst; SaveConfig writes no table column for them.
        AppConst.SetValue("MBPath", Request.Form("MBPath"), True)
        AppConst.SetValue("UserPath", Request.Form("UserPath"), True)
        AppConst.SetValue("MemberPath", Request.Form("MemberPath"), True)
        AppConst.SetValue("ManagePath", Request.Form("ManagePath"), True)
        AppConst.SetValue("SkinPath", Request.Form("SkinPath"), True)

        ' Checkbox-style settings pass through AppFun.IsTrue instead of being stored as raw form
        ' text.
        AppConst.SetValue("SiteDnsTwo", AppFun.IsTrue(Request.Form("SiteDnsTwo")), True)
        AppConst.SetValue("TrueMail", AppFun.IsTrue(Request.Form("TrueMail")), True)
        AppConst.SetValue("InfoDQTime", AppFun.IsTrue(Request.Form("InfoDQTime")), True)
        AppConst.SetValue("TruebgColor", AppFun.IsTrue(Request.Form("TruebgColor")), True)
        AppConst.SetValue("SkinColor", Request.Form("SkinColor"), True)
        AppConst.SetValue("JtHtml", AppFun.IsTrue(Request.Form("JtHtml")), True)
        AppConst.SetValue("Safekeybord", AppFun.IsTrue(Request.Form("Safekeybord")), True)
        AppConst.SetValue("ProtectSqlRegex", Request.Form("ProtectSqlRegex"), True)

        AppConst.SetValue("C_Publish_Info", Request.Form("C_publish_info"), True)
        AppConst.SetValue("C_Publish_Products", Request.Form("C_Publish_Products"), True)

        AppConst.SetValue("Infonum01", Request.Form("Infonum01"), True)
        AppConst.SetValue("Infonum02", Request.Form("Infonum02"), True)
        AppConst.SetValue("Infonum03", Request.Form("Infonum03"), True)
        AppConst.SetValue("Productsnum01", Request.Form("Productsnum01"), True)
        AppConst.SetValue("Productsnum02", Request.Form("Productsnum02"), True)
        AppConst.SetValue("Productsnum03", Request.Form("Productsnum03"), True)
        AppConst.SetValue("Classadnum01", Request.Form("Classadnum01"), True)
        AppConst.SetValue("Classadnum02", Request.Form("Classadnum02"), True)
        AppConst.SetValue("Classadnum03", Request.Form("Classadnum03"), True)

        ' MakeHtml.StartupMakeTime is called only after MakeHtmlTime has been stored.
        AppConst.SetValue("MakeHtmlTime", Request.Form("MakeHtmlTime"), True)
        MakeHtml.StartupMakeTime()

        ' Forces the next appSettings read to come from the configuration file instead of the
        ' cached copy.
        System.Configuration.ConfigurationManager.RefreshSection("appSettings")
        Dim destFileName, sourFileName
        destFileName = Path.Combine(AppConst.SiteRootPath, "Web.config")
        ' AppConst.JtHtml is read after JtHtml was set above; true picks the rewrite variant and
        ' false the normal one.
        If AppConst.JtHtml = True Then
            sourFileName = Path.Combine(AppConst.SiteRootPath, "App_Data/WebRewrite.config")
        Else
            sourFileName = Path.Combine(AppConst.SiteRootPath, "App_Data/WebNormal.config")
        End If
        ' Clearing the attributes first lets File.Copy overwrite Web.config even if it was marked
        ' read-only, which would otherwise make the copy throw.
        File.SetAttributes(destFileName, IO.FileAttributes.Normal)
        File.Copy(sourFileName, destFileName, True)

        AppFun.ShowAlertMessage("网站配置保存成功")
        ' The alert and redirect script are written before the AppDomain is unloaded, so the
        ' browser returns to the admin index while the application restarts and reloads its
        ' settings.
        Response.Write("<script type='text/javascript'>top.location = 'Admin_index.aspx';</script>")
        HttpRuntime.UnloadAppDomain()
    End Sub
    ''' <summary>
    ''' Closes the shared DBMS connection; no Handles clause binds it in this class.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

    ''' <summary>
    ''' Overrides the base page's ValidateRequest property, answering False for this page.
    ''' </summary>
    Protected Overrides ReadOnly Property ValidateRequest() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Gives the base page the purview level string "System".
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property
End Class
