''' <summary>
''' Adds one record to a channel's content table from a posted admin form. Each load looks up the
''' channel by the channelid request value, reads its directory (also used as the permission level),
''' sort name and type, and builds the target table name from the type. When the form posts Send=ok,
''' it fills a new row from the form fields, using defaults for blanks, adds event fields only for
''' the expo type, saves the row, and sends the user to the manage page with an alert. Page_Loaded
''' closes the DBMS connection.
''' </summary>
Public Class Admin_Article_add
    Inherits AdminPurviewPage
    Protected channelid, channel_dir, Channeltype, C_sortname, tableName
    ''' <summary>
    ''' Returns the channel directory that Page_Load stores, so the required permission follows the
    ''' channel being edited.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String '// 权限判断
        Get
            Return channel_dir
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing channelid falls back to 0 before CLng turns it into the lookup key.
        channelid = AppFun.IsNull(Request("channelid"), 0)
        Dim rsA = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & CLng(channelid) & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rsA.EOF Then
            rsA.Close() : rsA = Nothing
            AppFun.ShowErrorMessage("无效的频道参数！")
        End If
        channel_dir = rsA("c_dir").Value
        Channeltype = LCase(rsA("Channeltype").Value)
        C_sortname = rsA("C_sortname").Value
        ' The table name comes from the lowercased type, so type "Expo" gives "Asean_expo".
        tableName = "Asean_" & Channeltype
        rsA.Close() : rsA = Nothing
        ' Only a post carrying Send=ok writes a row; other requests just load the channel data.
        If Request.Form("Send") = "ok" Then
            ' Opens a keyset cursor with pessimistic locking so that addnew and update can change
            ' the table.
            Dim rs = DBMS.Execute("select * from " & tableName, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            rs.addnew()
            rs("BigClassID").Value = CLng(Request.Form("BigClassID"))
            rs("Title").Value = Request.Form("Title")
            ' A blank author, source or editor is stored as 不详, and blank numeric flags below are
            ' stored as 0.
            rs("Author").Value = AppFun.IsNull(Request.Form("Author"), "不详")
            rs("Source").Value = AppFun.IsNull(Request.Form("Source"), "不详")
            rs("EditAuthor").Value = AppFun.IsNull(Request.Form("EditAuthor"), "不详")
            rs("keyword").Value = Request.Form("keyword")
            rs("hits").Value = AppFun.IsNull(Request.Form("hits"), 0)
            rs("Content").Value = Request.Form("Content")
            rs("Rate").Value = Request.Form("Rate")
            rs("SmlClassid").Value = AppFun.IsNull(Request.Form("SmlClassid"), 0)
            rs("Passed").Value = AppFun.IsNull(Request.Form("Passed"), 0)
            rs("Toutiao").Value = AppFun.IsNull(Request.Form("Toutiao"), 0)
            rs("Binpai").Value = AppFun.IsNull(Request.Form("Binpai"), 0)
            rs("Tuijian").Value = AppFun.IsNull(Request.Form("Tuijian"), 0)
            rs("Guding").Value = AppFun.IsNull(Request.Form("Guding"), 0)
            rs("Isphoto").Value = AppFun.IsNull(Request.Form("Isphoto"), 0)
            rs("photo").Value = Request.Form("Photo")
            rs("Biaoticolor").Value = Request.Form("Biaoticolor")
            rs("Deled").Value = 0
            rs("userid").Value = AppConst.CookieUserID
            rs("inputtime").Value = Now()
            If LCase(Channeltype) = "expo" Then '如果有会议活动的额外信息
                rs("address").Value = Request.Form("address")
                rs("Begintime").Value = AppFun.IsNull(Request.Form("Begintime"), Date.Today)
                rs("endtime").Value = AppFun.IsNull(Request.Form("endtime"), Date.Today.AddMonths(1))
                rs("front").Value = Request.Form("front")
                rs("undertake").Value = Request.Form("undertake")
                rs("linkman").Value = Request.Form("linkman")
                ' The phone is joined as part1-part2-part3 with part4 added directly, so 86, 10,
                ' 1234567 and 8 give "86-10-12345678".
                rs("linktel").Value = Request.Form("linktel1") & "-" & Request.Form("linktel2") & "-" & Request.Form("linktel3") & Request.Form("linktel4")
                rs("linkaddress").Value = Request.Form("linkaddress")
                rs("linkmail").Value = Request.Form("linkmail")
                rs("linkcode").Value = Request.Form("linkcode")
                rs("linkmobile").Value = Request.Form("linkmobile")
            End If
            ' Only article-type tables get the channel id column.
            If Channeltype = "article" Then rs("Channelid").Value = channelid
            rs.update()
            rs.close()
            rs = Nothing
            AppFun.ShowAlertMessage("记录添加成功！", "Article_Manage.aspx?channelid=" & channelid, True)
        End If
    End Sub

    ''' <summary>
    ''' Closes the DBMS connection that Page_Load used.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
