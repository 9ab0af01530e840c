' Lists channels for an admin page and, when the request's action is "del", removes one channel
' along with everything tied to it. The delete path first reads the channel's directory name. It
' then deletes the channel row and the rows keyed on its id in the article, class, template and ad
' tables, removes the matching folders under the site root and the template directory, and ends
' the response. Otherwise Page_Load opens the channel recordset sorted by ordernum descending and
' pages it, and Page_Loaded closes that recordset and the connection, so it depends on Rs having
' been opened.
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB
Public Class Admin_channel_manage
		Inherits AdminPurviewPage
	Protected Rs As Recordset
		Public Overrides ReadOnly Property PurviewLevel() As String
				Get
						Return "Channel"
				End Get
		End Property
	Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		If Request("action") = "del" Then
            Dim id, vChanneldir, dir
			id = AppFun.IsNull(Request("id"), 0)
			Dim channelId As Long
			' An id that does not parse as a whole number ends the response before any SQL is
			' built, and the parsed number then replaces the raw request text.
			If Not Long.TryParse(Convert.ToString(id), channelId) Then Response.End()
			id = channelId
			' The folder name has to be read before the channel row is deleted, because it cannot
			' be looked up afterwards.
			vChanneldir = DBMS.ExecScalar("select C_dir from Asean_channel where id=" & id)
			DBMS.Execute("Delete From Asean_channel Where id=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("Delete From Asean_Article Where channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("Delete From Asean_Articlejs Where channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("Delete From Asean_Articlesmlclass Where channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("Delete From Asean_Articlebigclass Where channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("Delete From Asean_Article_Itemplet Where N_channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("Delete From Asean_Article_templet Where NT_channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                DBMS.Execute("Delete From Asean_Article_picad Where channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                DBMS.Execute("Delete From Asean_Article_textad Where channelid=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                ' Without this check an empty name would resolve to "~/" and to the template
                ' directory itself, and both would be deleted recursively.
                If Convert.ToString(vChanneldir).Trim() <> "" Then
                    dir = Me.MapPath("~/" & vChanneldir)
                    If Directory.Exists(dir) Then
                        Directory.Delete(dir, True)
                    End If
                    dir = System.IO.Path.Combine(AppConst.TempletDir, vChanneldir)
                    If Directory.Exists(dir) Then
                        Directory.Delete(dir, True)
                    End If
                End If
                AppFun.ShowAlertMessage("频道删除成功！")
                ' Assigning top.location moves the outermost window, not just this frame, to the
                ' admin index.
                Response.Write("<script type='text/javascript'>top.location = 'Admin_index.aspx';</script>")
            Response.End()
		End If
        Rs = DBMS.Execute("select * from Asean_channel order by ordernum desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
		' AbsolutePage is set only when rows exist. For example, with 10 rows per page and page=3,
		' the cursor starts at row 21.
		Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
	End Sub
	Protected Overloads Sub Page_Loaded()
		Rs.Close()
		Rs = Nothing
		DBMS.Close()
	End Sub
End Class
