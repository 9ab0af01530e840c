Option Strict Off
Option Explicit On
Public Class AD_addlinks
	Inherits ChannelPage
	
	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim url_action As Object
		url_action = Request.QueryString("action")
		' Only action=add does anything. Any other value just renders the page.
		Select Case url_action
			Case "add"
                Call add()
		End Select
	End Sub
	Sub add()
		dim rs
		rs = DBMS.Execute("select * from Asean_friendlink", 2, 2)
		rs.addnew()
		' Request reads these from the query string or the posted form, whichever holds the name.
		rs("L_tw").Value = Request("L_tw")
		rs("L_type").Value = Request("L_type")
		rs("L_url").Value = Request("L_url")
		rs("L_name").Value = Request("L_name")
		rs("L_pic").Value = Request("L_pic")
		' New links start with L_unit 0, which matches the alert's promise of an administrator
		' review.
		rs("L_unit").Value = 0
		rs.update()
		rs.close()
		rs = Nothing
        Call AppFun.ShowAlertMessage("申请成功，本站管理员会及时为您审核！","links.aspx", True)
	End Sub
	Protected Sub Page_Loaded()
		' Closes the database connection once the page has loaded.
		DBMS.Close()
	End Sub

End Class
