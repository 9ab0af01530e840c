' Edits one top-level class, chosen by the ID query value, within the channel given by channelid.
' The channel lookup works as on the add page and gives the Asean_<type>bigclass table. A post
' with Send=ok writes ClassName, nav and Content back to that row, then alerts and redirects to
' the class list. After that, the same row is reopened read-only into the protected eRs field, and
' Page_Loaded closes it there.
Imports Microsoft.VisualBasic
Public Class Admin_Article_BigClassEdit
	Inherits AdminPurviewPage
	Protected eRs
	Protected channelid
	Protected channel_dir
	Protected Channeltype
	Protected C_sortname
	Protected tableName
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			Return channel_dir
		End Get
	End Property
	Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		channelid = Val(AppFun.IsNull(Request("channelid"), 0))
		Dim eC As Object = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & channelid, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		If eC.EOF Then
			eC.Close() : eC = Nothing
			AppFun.ShowErrorMessage("无效的频道参数！")
		End If
		channel_dir = eC("c_dir").Value
		Channeltype = LCase(eC("Channeltype").Value)
		C_sortname = eC("C_sortname").Value

		tableName = "Asean_" & Channeltype & "bigclass"
		eC.Close()
		eC = Nothing

		' ID comes from the query string, not the form, so the form must post back to a URL that
		' keeps ?ID=.
		Dim id = Val(AppFun.IsNull(Request.QueryString("ID"), 0))
		If Request.Form("Send") = "ok" Then
			If id = 0 Then AppFun.ShowErrorMessage("ＩＤ不合法！|")
			Dim ClassName = Request.Form("ClassName")
			Dim nav = Request.Form("nav")
			Dim Content = Request.Form("Content")
			' This local eRs hides the protected field, so the save path leaves that field
			' untouched.
			Dim eRs As Object = DBMS.Execute("select * from " & tableName & " where id=" & id, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
			eRs("ClassName").Value = ClassName
			eRs("nav").Value = nav
			eRs("Content").Value = Content
			' Article rows get their channelid set again from the current URL value.
			If Channeltype = "article" Then eRs("Channelid").Value = channelid
			eRs.update()
			eRs.close()
			eRs = Nothing

			AppFun.ShowAlertMessage("记录修改成功！", "Article_classmanage.aspx?channelid=" & channelid, True)

		End If
		If id = 0 Then AppFun.ShowErrorMessage("ID号不正确！")
		' For example, id=5 on an article channel reads "Select * from Asean_articlebigclass where
		' id=5".
		eRs = DBMS.Execute("Select * from " & tableName & " where id=" & id, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		If eRs.eof Then AppFun.ShowErrorMessage("没有找到相应的记录！|")
	End Sub
	Protected Sub Page_Loaded()
		' This closes the recordset opened at the end of Page_Load, so it expects that field to
		' have been set.
		eRs.Close()
		eRs = Nothing
		DBMS.Close()
	End Sub
End Class
