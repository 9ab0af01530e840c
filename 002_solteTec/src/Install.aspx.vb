Imports ADODB

Public Class Install
Inherits SafePage

''' <summary>
''' These fields are shared across the handlers. ChkLogin and Stepdel add messages to ErrMsg, and
''' ChkLogin sets FoundErr.
''' </summary>
Dim Site_Sn, InstallDir, FoundErr, ErrMsg, ComeUrl
Dim action

Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' InstallDir keeps the script path up to and including its last slash. For example,
    ' "/shop/Install.aspx" becomes "/shop/".
    InstallDir = Trim(Request.ServerVariables("SCRIPT_NAME"))
    InstallDir = Left(InstallDir, InStrRev(LCase(InstallDir), "/"))
    ' Site_Sn is the lowercased server name plus the install directory, with every "/" and "."
    ' removed. For example, "Demo.Site" plus "/shop/" gives "demositeshop". Stepdel uses it as a
    ' cookie name.
    Site_Sn = Replace(Replace(LCase(Request.ServerVariables("SERVER_NAME") & InstallDir), "/", ""), ".", "")
	
	action = Request("Action")
    
	' The login post is handled before any HTML is written. When the login succeeds, ChkLogin
	' redirects; otherwise the gathered ErrMsg is shown as an alert and the response stops.
	If action = "ChkLogin" Then
		ChkLogin()
		AppFun.ShowAlertMessage(ErrMsg, ComeUrl, True)
		Response.End()
	End If
	
	Response.Write("<html>" & vbNewLine)
    Response.Write("<head>" & vbNewLine)
    Response.Write("<title>" & AppConst.SiteName & " ASP.NET 版安装向导" & "</title>" & vbNewLine)
    Response.Write("<meta http-equiv='Content-Type' content='text/html; charset=gb2312'>" & vbNewLine)
    Response.Write("<link href='" & AppConst.ManagePath & "/inc/Admin_Style.css' rel='stylesheet' type='text/css'>" & vbNewLine)
    Response.Write("</head>" & vbNewLine)
    Response.Write("<body leftmargin='2' topmargin='0' marginwidth='0' marginheight='0'>" & vbNewLine)
    
    Dim tmpstr
    ' The licence answer is read from the request only while the session holds none, and it is
    ' then stored in the session. Until it equals "Yes", every request shows only the licence
    ' page.
    tmpstr = Session("AgreeLicense")
    If tmpstr = "" Then
        tmpstr = Trim(Request("AgreeLicense"))
        Session("AgreeLicense") = tmpstr
    End If
    If tmpstr <> "Yes" Then
        ShowLicense()
        Response.End()
    End If

    ' Only a logged-in admin reaches the install steps; everyone else gets the login form.
    If Not AppFun.CheckAdminLogin("System", False) Then
        Check()
    Else
		' With no Action the wizard starts at Step1. Any other unmatched Action writes nothing
		' between the body tags.
		If action = "" Then action = "Step1"
		Select Case action
			Case "Step1"
				Step1()
			Case "Step2"
				Step2()
			Case "Stepdel"
                Stepdel()
		End Select
	End If
	Response.Write("</body></html>")
End Sub

	''' <summary>
	''' Writes License.txt straight into a read-only textarea. The submit button starts disabled and
	''' is enabled only while the checkbox is ticked, so the form posts AgreeLicense=Yes only after
	''' the user agrees.
	''' </summary>
	Sub ShowLicense()
        Response.Write("<form name='myform' id='myform' method='POST' action='Install.aspx'>" & vbNewLine)
        Response.Write("  <table width='60%' border='0' align='center' cellpadding='2' cellspacing='1' Class='border'>" & vbNewLine)
        Response.Write("    <tr class='topbg'>" & vbNewLine)
        Response.Write("      <td height='22' align='center'><strong>阅读许可协议</strong></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr class='tdbg'>" & vbNewLine)
        Response.Write("      <td align='center'><textarea name='License' cols='120' rows='30' id='License' readonly>")
        Response.WriteFile(Server.MapPath("License.txt"), True)
        Response.Write("</textarea></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr class='tdbg'>" & vbNewLine)
        Response.Write("      <td align='left'><input name='AgreeLicense' type='checkbox' id='AgreeLicense' value='Yes' onclick='document.myform.submit.disabled=!this.checked;'><label for='AgreeLicense'>我已经阅读并同意此协议</label></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr>" & vbNewLine)
        Response.Write("      <td height='40' colspan='2' align='center' class='tdbg'>" & vbNewLine)
        Response.Write("        <input name='submit' type='submit' id='submit' value=' 下一步 ' disabled>" & vbNewLine)
        Response.Write("      </td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("  </table>" & vbNewLine)
        Response.Write("</form>" & vbNewLine)
    End Sub
 	
	''' <summary>
	''' The login form posts Action=ChkLogin back to this page. ChkLogin checks the typed code
	''' against Session("GetCode").
	''' </summary>
	Sub Check()
            Response.Write("<br><br>" & vbNewLine)
            Response.Write("<form name='myform' id='myform' method='POST' action='Install.aspx'>" & vbNewLine)
            Response.Write("  <table width='50%' border='0' align='center' cellpadding='2' cellspacing='1' Class='border'>" & vbNewLine)
            Response.Write("    <tr class='topbg'>" & vbNewLine)
            Response.Write("      <td height='22' colspan='2' align='center'><strong>管理员登录</strong></td>" & vbNewLine)
            Response.Write("    </tr>" & vbNewLine)
            Response.Write("    <tr class='tdbg'>" & vbNewLine)
            Response.Write("      <td width='30%' class='tdbg5'><strong>用户名称：</strong></td>" & vbNewLine)
            Response.Write("      <td><input name='UserName' type='text' id='UserName' value='' size='30' maxlength='20' style='width:150px;'> 默认用户名为：admin</td>" & vbNewLine)
            Response.Write("    </tr>" & vbNewLine)
            Response.Write("    <tr class='tdbg'>" & vbNewLine)
            Response.Write("      <td width='30%' class='tdbg5'><strong>用户密码：</strong></td>" & vbNewLine)
            Response.Write("      <td><input name='password' type='password' id='password' value='' size='30' maxlength='20' style='width:150px;'> 默认用户密码为：admin888</td>" & vbNewLine)
            Response.Write("    </tr>" & vbNewLine)
            Response.Write("    <tr class='tdbg'>" & vbNewLine)
            Response.Write("      <td width='30%' class='tdbg5'><strong>验 证 码：</strong></td>" & vbNewLine)
            Response.Write("      <td valign='top'><input name='CheckCode' type='text' id='CheckCode' value='' size='6' maxlength='6'> <img id='checkcode' src='Include/GetCode.aspx' style='border: 1px solid #ffffff'></td>" & vbNewLine)
            Response.Write("    </tr>" & vbNewLine)
            Response.Write("    <tr>" & vbNewLine)
            Response.Write("      <td height='40' colspan='2' align='center' class='tdbg'>" & vbNewLine)
            Response.Write("        <input name='Action' type='hidden' id='Action' value='ChkLogin'>" & vbNewLine)
            Response.Write("        <input name='submit' type='submit' id='submit' value=' 登 录 '>" & vbNewLine)
            Response.Write("      </td>" & vbNewLine)
            Response.Write("    </tr>" & vbNewLine)
            Response.Write("  </table>" & vbNewLine)
            Response.Write("</form>" & vbNewLine)
    End Sub
	''' <summary>
	''' All checks run before the result is judged, so one failed attempt can list several messages
	''' in ErrMsg.
	''' </summary>
	Sub ChkLogin()
        Dim UserName, Password, CheckCode, sqlstr, rs
        UserName = AppFun.FormatSQLValue(Trim(Request("UserName")), False)
        Password = AppFun.FormatSQLValue(Trim(Request("Password")), False)
        CheckCode = LCase(AppFun.FormatSQLValue(Trim(Request("CheckCode")), False))
        If UserName = "" Then
            FoundErr = True
            ErrMsg = ErrMsg & "<br><li>用户名不能为空！</li>"
        End If
        If Password = "" Then
            FoundErr = True
            ErrMsg = ErrMsg & "<br><li>密码不能为空！</li>"
        End If
        If CheckCode = "" Then
            FoundErr = True
            ErrMsg = ErrMsg & "<br><li>验证码不能为空！</li>"
        End If
		
		' An empty session code means the session has lost it. Both this message and the mismatch
		' message below are then added.
		If Trim(Session("GetCode")) = "" Then FoundErr = True : ErrMsg = ErrMsg & "<br><li>你登录时间过长，请重新返回登录页面进行登录。</li>"
		If CheckCode <> LCase(Session("GetCode")) Then
			FoundErr = True
			ErrMsg = ErrMsg & "<br><li>您输入的确认码和系统产生的不一致，请重新输入。</li>"
		End If
		' The code is cleared whether or not it matched, so each code works for one attempt only.
		Session("GetCode") = ""
		
        If FoundErr = True Then
            Exit Sub
        End If
        ' The password is hashed with the user name as the second argument, so the stored hash
        ' depends on both values.
        Password = AppFun.MD5Encrypt(Password, UserName)
        ' The keyset cursor with optimistic locking keeps the fetched row updatable for the login
        ' counters below.
        sqlstr = "select * from Asean_Admin where M_Password='" & Password & "' and M_userid='" & UserName & "'"
        rs = DBMS.Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.BOF And rs.EOF Then
            FoundErr = True
            ErrMsg = ErrMsg & "<br><li>用户名或密码错误！！！</li>"
        Else
            ' The stored hash is also compared directly, so the row must hold exactly the hash
            ' computed above.
            If Password <> rs("M_Password").Value Then
                FoundErr = True
                ErrMsg = ErrMsg & "<br><li>用户名或密码错误！！！</li>"
            End If
        End If
        If FoundErr = True Then
            rs.Close()
            rs = Nothing
			Exit Sub
        Else
            Response.Cookies("AdminLogin")("A_userid") = UserName
            Response.Cookies("AdminLogin")("A_Login") = UserName & Password
            ' A_menber gets the incremented count, the same value written to the row below.
            Response.Cookies("AdminLogin")("A_menber") = rs("M_LoginCount").Value + 1
            Response.Cookies("AdminLogin")("A_pass") = Password
            Response.Cookies("AdminLogin")("A_Role") = rs("M_Role").Value
            Response.Cookies("AdminLogin")("A_Purview") = rs("Purview").Value
            ' The count, IP and time are written back to the admin row before the recordset is
            ' released.
            rs("M_LoginCount").Value = rs("M_LoginCount").Value + 1
            rs("M_LoginIP").Value = Request.ServerVariables("REMOTE_ADDR")
            rs("M_LoginTime").Value = Now()
            rs.Update()
            rs.Close()
            rs = Nothing
            ' Reloading Install.aspx makes the next request carry the new AdminLogin cookie.
            Response.Redirect("Install.aspx")
        End If
    End Sub

    ''' <summary>
    ''' The form is prefilled from the current AppConst values. It posts Action=Step2 with the
    ''' SiteName, SiteTitle, SiteUrl and AdminDir fields that SaveConfig reads.
    ''' </summary>
    Sub Step1()
        Response.Write("<form name='myform' id='myform' method='POST' action='Install.aspx'>" & vbNewLine)
        Response.Write("  <table width='100%' border='0' align='center' cellpadding='2' cellspacing='1' Class='border'>" & vbNewLine)
        Response.Write("    <tr class='topbg'>" & vbNewLine)
        Response.Write("      <td height='22' colspan='2' align='center'><strong>ASP.NET 版安装向导</strong></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr class='tdbg'>" & vbNewLine)
        Response.Write("      <td width='40%' class='tdbg5'><strong>网站名称：</strong></td>" & vbNewLine)
        Response.Write("      <td><input name='SiteName' type='text' id='SiteName' value='" & AppConst.SiteName & "' size='40' maxlength='50'></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr class='tdbg'>" & vbNewLine)
        Response.Write("      <td width='40%' class='tdbg5'><strong>网站标题：</strong></td>" & vbNewLine)
        Response.Write("      <td><input name='SiteTitle' type='text' id='SiteTitle' value='" & AppConst.SiteTitle & "' size='40' maxlength='50'></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr class='tdbg'>" & vbNewLine)
        Response.Write("      <td width='40%' class='tdbg5'><strong>网站地址：</strong><br>请填写完整URL地址</td>" & vbNewLine)
        Response.Write("      <td><input name='SiteUrl' type='text' id='SiteUrl' value='" & AppConst.SiteUrl & "' size='40' maxlength='255'></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr class='tdbg'>" & vbNewLine)
        Response.Write("      <td width='40%' class='tdbg5'><strong>后台管理目录：</strong><br>为了安全，您可以修改后台管理目录（默认为Admin），改过以后，需要再设置此处</td>" & vbNewLine)
        Response.Write("      <td><input name='AdminDir' type='text' id='AdminDir' value='" & AppConst.ManagePath & "' size='20' maxlength='20'></td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr>" & vbNewLine)
        Response.Write("      <td height='40' colspan='2' align='center' class='tdbg'>" & vbNewLine)
        Response.Write("        <input name='Action' type='hidden' id='Action' value='Step2'>" & vbNewLine)
        Response.Write("        <input name='submit' type='submit' id='submit' value=' 下一步 '>" & vbNewLine)
        Response.Write("      </td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("    <tr>" & vbNewLine)
        Response.Write("      <td height='40' colspan='2' align='center' class='tdbg'>更多设置请登录到后台执行""网站信息配置""</td>" & vbNewLine)
        Response.Write("    </tr>" & vbNewLine)
        Response.Write("  </table>" & vbNewLine)
        Response.Write("</form>" & vbNewLine)
		End Sub

	''' <summary>
	''' The settings are saved before the finish page is written. The delete button then links to
	''' Action=Stepdel.
	''' </summary>
	Sub Step2()
        SaveConfig()
        Response.Write("系统安装完成！现在你可以<a href='Index.aspx'>使用系统</a>了。<br>")
        Response.Write("更多设置请登录到后台执行 <a href='" & AppConst.ManagePath & "/Admin_index.aspx?url=Admin_site_config.aspx'>网站信息配置</a><br>")
        Response.Write("为了<font color='red'>系统安全</font>，请点击下面的按钮删除此安装文件（Install.aspx）<br><br><div align='center'><input name='delfile' type='button' id='delfile' value=' 删除此安装文件 ' onclick=""location='Install.aspx?Action=Stepdel'""></div><br>")
	End Sub
	
	''' <summary>
	''' Removes the marker file if it is present. On Error Resume Next ignores any failure without a
	''' message.
	''' </summary>
	Sub DelTagFile()
        On Error Resume Next
        If System.IO.File.Exists(Server.MapPath("NotInsalled.txt")) Then
            System.IO.File.Delete(Server.MapPath("NotInsalled.txt"))
        End If
    End Sub
	
	''' <summary>
	''' On Error Resume Next lets the second deletion be tried even if the first fails. Err is
	''' checked only after both, so an error from either one is reported.
	''' </summary>
	Sub Stepdel()
        On Error Resume Next
        If System.IO.File.Exists(Server.MapPath("NotInsalled.txt")) Then
            System.IO.File.Delete(Server.MapPath("NotInsalled.txt"))
        End If
        If System.IO.File.Exists(Server.MapPath("Install.aspx")) Then
            System.IO.File.Delete(Server.MapPath("Install.aspx"))
        End If
        ' On failure the message tells the user to delete the file by hand, and Err is cleared.
        If Err.Number <> 0 Then
            ErrMsg = ErrMsg & "<br><li>删除此安装文件（Install.aspx）失败，错误原因：" & Err.Description & "<br>请手动删除此文件。"
            Response.Write(ErrMsg)
            Err.Clear()
        Else
            Response.Write("删除此安装文件（Install.aspx）成功！<br><br><a href='Index.aspx'>点此开始使用系统</a>")
            ' On success the three values in the Site_Sn cookie are blanked.
            Response.Cookies(Site_Sn).Value("AdminName") = ""
            Response.Cookies(Site_Sn).Value("AdminPassword") = ""
            Response.Cookies(Site_Sn).Value("RndPassword") = ""
        End If
    End Sub
	''' <summary>
	''' Runs only for the Step2 action. It writes the posted values into the single config row and
	''' into the application settings.
	''' </summary>
	Sub SaveConfig()
        Dim rs As ADODB.Recordset
        If action = "Step2" Then
            ' Pessimistic locking holds the row while it is changed.
            rs = DBMS.Execute("SELECT TOP 1 * FROM Asean_config", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            ' With an empty table a new row is added. Otherwise the first row returned is
            ' overwritten.
            If rs.EOF Then rs.AddNew()
            rs.Fields("C_cityurl").Value = Request.Form("SiteUrl")
            rs.Fields("C_cityname").Value = Request.Form("SiteName")
            rs.Fields("C_citytitle").Value = Request.Form("SiteTitle")
			rs.Update()
			rs.Close()
            rs = Nothing
			' Each value is also written through AppConst.SetValue, and AdminDir becomes
			' ManagePath.
			AppConst.SetValue("SiteUrl", Request.Form("SiteUrl"), True)
			AppConst.SetValue("SiteName", Request.Form("SiteName"), True)
			AppConst.SetValue("SiteTitle", Request.Form("SiteTitle"), True)
			
			AppConst.SetValue("ManagePath", Request.Form("AdminDir"), True)

			' Refreshing appSettings makes the next ConfigurationManager read load the section
			' again instead of using the cached copy.
			System.Configuration.ConfigurationManager.RefreshSection("appSettings")
        End If
    End Sub

	''' <summary>
	''' Only the database connection is closed here; ChkLogin and SaveConfig close their own
	''' recordsets.
	''' </summary>
	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub
End Class
