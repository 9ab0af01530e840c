''' <summary>
''' Edits one article record in a channel-specific table. Page_Load reads the channel's directory,
''' display name and type from Asean_channel and derives the table name from the type. When the form
''' posts Send=ok, it overwrites the record's columns from the form, saves, and redirects through an
''' alert. It then reloads the record read-only into eRs for the page markup. PurviewLevel returns
''' channel_dir, which is empty until Page_Load has run, and Page_Loaded closes eRs and the DBMS
''' connection, so it must run after the markup has finished reading eRs.
''' </summary>
Public Class Admin_Article_Edit : Inherits AdminPurviewPage

    ''' <summary>
    ''' Untyped fields that Page_Load fills in and the page markup reads.
    ''' </summary>
    Protected eRs, channelid, channel_dir, Channeltype, C_sortname, tableName

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' A missing channelid falls back to 0, and CLng on the next line turns it into a number
        ' before it is put into the SQL.
        channelid = AppFun.IsNull(Request("channelid"), 0)
        With DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & CLng(channelid), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            channel_dir = .Fields("c_dir").Value
            Channeltype = LCase(.Fields("Channeltype").Value)
            C_sortname = .Fields("C_sortname").Value
            ' The type is lowercased first, so a type of "Expo" gives the table "Asean_expo" and
            ' also matches the "expo" test further down.
            tableName = "Asean_" & Channeltype
            .close()
        End With



        Dim ID
        ID = AppFun.IsNull(Request.QueryString("id"), 0)
        ' A missing id falls back to 0, which is rejected here.
        If ID = 0 Then
            AppFun.ShowErrorMessage("ID号不正确！")
        End If

        If Request.Form("Send") = "ok" Then
            ' A keyset cursor with a pessimistic lock lets the fields below be assigned and then
            ' written back by .update.
            With DBMS.Execute("select * from " & tableName & " where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
                .Fields("BigClassID").Value = CLng(Request.Form("BigClassID"))
                .Fields("Title").Value = Request.Form("Title")
                ' Empty author, source and editor fields are replaced with a placeholder text, and
                ' empty numeric flags with 0.
                .Fields("Author").Value = AppFun.IsNull(Request.Form("Author"), "不详")
                .Fields("Source").Value = AppFun.IsNull(Request.Form("Source"), "不详")
                .Fields("EditAuthor").Value = AppFun.IsNull(Request.Form("EditAuthor"), "不详")
                .Fields("keyword").Value = Request.Form("keyword")
                .Fields("hits").Value = AppFun.IsNull(Request.Form("hits"), 0)
                .Fields("Content").Value = Request.Form("Content")
                .Fields("Rate").Value = Request.Form("Rate")
                .Fields("SmlClassid").Value = AppFun.IsNull(Request.Form("SmlClassid"), 0)
                .Fields("Passed").Value = AppFun.IsNull(Request.Form("Passed"), 0)
                .Fields("Toutiao").Value = AppFun.IsNull(Request.Form("Toutiao"), 0)
                .Fields("Binpai").Value = AppFun.IsNull(Request.Form("Binpai"), 0)
                .Fields("Tuijian").Value = AppFun.IsNull(Request.Form("Tuijian"), 0)
                .Fields("Guding").Value = AppFun.IsNull(Request.Form("Guding"), 0)
                .Fields("Isphoto").Value = AppFun.IsNull(Request.Form("Isphoto"), 0)
                .Fields("photo").Value = Request.Form("Photo")
                .Fields("Biaoticolor").Value = Request.Form("Biaoticolor")
                ' The owner and timestamp are replaced with the current user and time on every
                ' save.
                .Fields("userid").Value = AppConst.CookieUserID
                .Fields("inputtime").Value = Date.Now

                ' The exhibition-only columns are written only for channels of type expo.
                If Channeltype = "expo" Then

                    .Fields("address").Value = Request.Form("address")
                    .Fields("Begintime").Value = AppFun.IsNull(Request.Form("Begintime"), Date.Today())
                    ' If no end date is given, it defaults to one calendar month after today.
                    .Fields("endtime").Value = AppFun.IsNull(Request.Form("endtime"), Date.Today().AddMonths(1))
                    .Fields("front").Value = Request.Form("front")
                    .Fields("undertake").Value = Request.Form("undertake")
                    .Fields("linkman").Value = Request.Form("linkman")

                    ' Parts 1 to 3 are joined with hyphens and part 4 is appended directly, so
                    ' "86", "10", "1234" and "5" give "86-10-12345".
                    .Fields("linktel").Value = Request.Form("linktel1") & "-" & Request.Form("linktel2") & "-" & Request.Form("linktel3") & Request.Form("linktel4")
                    .Fields("linkaddress").Value = Request.Form("linkaddress")
                    .Fields("linkmail").Value = Request.Form("linkmail")
                    .Fields("linkcode").Value = Request.Form("linkcode")
                    .Fields("linkmobile").Value = Request.Form("linkmobile")

                End If
                .update()
                .close()
            End With
            AppFun.ShowAlertMessage(C_sortname & "修改成功！", "Article_Manage.aspx?channelid=" & channelid, True)
        End If
        ' This runs on GET and also after a save, so the form shows what was stored.
        eRs = DBMS.Execute("Select * from " & tableName & " where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If eRs.eof Then
            AppFun.ShowErrorMessage("没有找到相应的" & C_sortname & "记录！|")
        End If


    End Sub
    Protected Sub Page_Loaded()
        eRs.Close()
        eRs = Nothing
        DBMS.Close()
    End Sub

End Class
