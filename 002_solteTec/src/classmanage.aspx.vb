' Lists a channel's top-level classes ordered by ordernum, and can save a new ordernum for one
' class. Page_Load resolves the channel, runs edit when action=edit, and then opens rsBigClass for
' the page, which Page_Loaded closes. Here tableName has no "bigclass" suffix; each query adds it.
Imports Microsoft.VisualBasic
Public Class Admin_Article_classmanage
	Inherits AdminPurviewPage
	Protected channelid
	Protected channel_dir
	Protected Channeltype
	Protected C_sortname
	Protected ErrMsg
	Protected tableName
	Protected rsBigClass As ADODB.Recordset
	Protected rsSmallClass As ADODB.Recordset
	Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		' Unlike the add and edit pages, there is no IsNull default here; only Val is applied.
		channelid = Val(Request("channelid"))
		Dim eC As Object = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & channelid & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		If eC.EOF Then
			eC.Close() : eC = Nothing
			AppFun.ShowErrorMessage("无效的频道参数！")
		End If
		channel_dir = eC("c_dir").Value
		Channeltype = LCase(eC("Channeltype").Value)
		C_sortname = eC("C_sortname").Value

		' For example, an article channel gives "Asean_article", and the suffix is added inside
		' each query.
		tableName = "Asean_" & Channeltype
		eC.close()
		eC = Nothing

		Dim action
		action = Request.QueryString("action")
		' Only "edit" is handled; any other action goes straight to the listing.
		Select Case action
			Case "edit"
				edit()
		End Select
		' Article classes sit in one table shared by channels and are filtered by channelid; other
		' types list every row.
		If Channeltype = "article" Then
			rsBigClass = DBMS.Execute("Select * From " & tableName & "bigclass  where channelid=" & channelid & " order by ordernum", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Else
			rsBigClass = DBMS.Execute("Select * From " & tableName & "bigclass order by ordernum", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		End If

	End Sub
	Public Sub edit()
		' The placeholders follow the argument order: {0} is tableName, {1} the id and {2} the
		' ordernum. For example, id 7 with ordernum 3 gives "update Asean_articlebigclass set
		' ordernum=3 where id=7".
		DBMS.ExecNonQuery("update {0}bigclass set ordernum={2} where id={1}", tableName, Val(AppFun.IsNull(Request("id"), 0)), Val(AppFun.IsNull(Request.Form("ordernum"), 0)))
		AppFun.ShowAlertMessage("修改成功!", "Article_classmanage.aspx?channelid=" & channelid, True)
	End Sub
	Protected Sub Page_Loaded()
		rsBigClass.Close()
		rsBigClass = Nothing
		DBMS.Close()
	End Sub
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			' Permission here comes from AppFun.GetChannel rather than channel_dir.
			Return AppFun.GetChannel(Nothing)
		End Get
	End Property
End Class
