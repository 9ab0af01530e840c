''' <summary>
''' Adds a small class under a big class for the channel chosen by channelid. Page_Load first reads
''' the channel's directory, label and type, which PurviewLevel and the table name
''' Asean_&lt;type&gt;smlclass depend on. Only a post with send=ok writes a row, then returns a
''' script that asks whether to add another. Page_Loaded then closes the connection.
''' </summary>
Public Class Admin_Article_Smallclassadd
    Inherits AdminPurviewPage
    Protected channel_dir, Channeltype
    Protected C_sortname, channelid, tableName
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        channelid = Val(AppFun.IsNull(Request("channelid"), 0))
        Dim rs, Content, Bigclassid, Smallname, nav, rs2
        rs2 = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & channelid & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rs2.EOF Then
            rs2.Close() : rs2 = Nothing
            AppFun.ShowErrorMessage("无效的频道参数！")
        End If
        channel_dir = rs2("c_dir").Value
        Channeltype = LCase(rs2("Channeltype").Value) '取栏目名
        C_sortname = rs2("C_sortname").Value
        ' For example, type Article gives Asean_articlesmlclass.
        tableName = "Asean_" & Channeltype & "smlclass"
        rs2.Close() : rs2 = Nothing
        ' Without send=ok, only the channel lookup runs and the page renders its form.
        If Request.Form("send") = "ok" Then
            ' Bigclassid is read from either the query or the form, and it is carried into the
            ' "continue" link so the next entry keeps the same parent.
            Bigclassid = Request("Bigclassid")
            Smallname = Request.Form("Smallname")
            nav = Request.Form("nav")
            Content = Request.Form("Content")
            ' Opened with a pessimistic lock so AddNew and Update below can insert the row.
            rs = DBMS.Execute(tableName, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
            rs.addnew()
            rs("Smallname").Value = Smallname
            rs("nav").Value = nav
            rs("Content").Value = Content
            rs("Bigclassid").Value = Bigclassid '父级id
            ' Only article channels store Channelid, which matches the Channelid filter in the
            ' article recycle-bin list.
            If Channeltype = "article" Then rs("Channelid").Value = channelid '信息大类id
            rs.update()
            rs.close() : rs = Nothing
            ' If confirmed, the add page reloads with the same Bigclassid and channelid; otherwise
            ' the browser goes to class management.
            Response.Write("<script language=javascript>" & _
                     vbCrLf & _
                           "if (confirm('记录添加成功！" & "\n" & "继续添加吗？')){" & _
                     vbCrLf & _
                           "location='Article_Smallclassadd.aspx?Bigclassid=" & Bigclassid & "&channelid=" & channelid & "';" & _
                     vbCrLf & _
                           "}else{" & _
                     vbCrLf & _
                           "location='Article_classmanage.aspx?channelid=" & channelid & "';" & _
                     vbCrLf & _
                           "}</script>")
        End If
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
