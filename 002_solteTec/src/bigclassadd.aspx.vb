' Adds a top-level class to the channel named by the channelid query value. Page_Load first reads
' that channel's row from Asean_channel and sets channel_dir, Channeltype and the target table
' name. When the form posts send=ok, it appends one row and writes a script that asks whether to
' add another class or go to the class list. PurviewLevel returns channel_dir, so it only has a
' value once Page_Load has read the channel row.
Imports Microsoft.VisualBasic
Public Class Admin_Article_bigclassadd
	Inherits AdminPurviewPage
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
		' Val turns text that is not a number into 0, and a missing parameter also falls back to
		' 0.
		channelid = Val(AppFun.IsNull(Request("channelid"), 0))
		Dim eC As Object = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & channelid, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		If eC.EOF Then
			eC.Close() : eC = Nothing
			AppFun.ShowErrorMessage("无效的频道参数！")
		End If
		channel_dir = eC("c_dir").Value
		Channeltype = LCase(eC("Channeltype").Value)
		C_sortname = eC("C_sortname").Value

		' For example, a Channeltype of "Article" is lowercased, giving the table
		' Asean_articlebigclass.
		tableName = "Asean_" & Channeltype & "bigclass"
		eC.Close()
		eC = Nothing
		If Request.Form("send") = "ok" Then
			Dim ClassName = Request.Form("ClassName")
			Dim nav = Request.Form("nav")
			Dim Content = Request.Form("Content")
			' The whole table is opened with a dynamic, pessimistic cursor so that AddNew can
			' append to it.
			Dim eRs As Object = DBMS.Execute(tableName, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
			eRs.addnew()
			eRs("ClassName").Value = ClassName
			eRs("nav").Value = nav
			eRs("Content").Value = Content
			' New classes start at ordernum 0, and the list page sorts by that column.
			eRs("ordernum").Value = 0
			' Only article channels store their channel id, because the list page filters by
			' channelid only for that type.
			If Channeltype = "article" Then eRs("Channelid").Value = channelid
			eRs.update()
			eRs.close()
			eRs = Nothing
			Response.Write("<script language=javascript>" & vbCrLf & _
					"if (confirm('记录添加成功！\n继续添加吗？')){" & vbCrLf & _
					"location='Article_bigclassadd.aspx?channelid=" & channelid & "';" & vbCrLf & _
					"}else{" & vbCrLf & _
					"location='Article_classmanage.aspx?channelid=" & channelid & "';" & vbCrLf & _
					"}</script>")
		End If
	End Sub
	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub
End Class
