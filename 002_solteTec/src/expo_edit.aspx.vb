''' <summary>
''' Edits an existing expo record, loading it by the id in the request together with the member id
''' from the cookie, then overwriting its fields from the posted form when Send=ok. The same
''' recordset serves both display and save, so on a normal load Rs stays open for the markup and is
''' closed and cleared only after a save. Each save sets Passed and the display flags back to zero
''' and restamps inputtime, the same values the add page gives a new record. Page_Loaded closes the
''' shared DBMS connection.
''' </summary>
Public Class user_User_expo_edit
    Inherits MemberLoginPage


    ''' <summary>
    ''' Holds the member's record for the page markup as well as for the save, and is set to Nothing
    ''' after saving.
    ''' </summary>
    Protected Rs As ADODB.Recordset



    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Val turns a missing or non-numeric id into 0, and the userid parameter limits the match
        ' to the member's own record, so another member's id yields no row.
        Rs = DBMS.ExecCommand("select * from Asean_expo where id=" & Val(AppFun.IsNull(Me.Request("id"), 0)) & " and userid=?", AppConst.CookieUserID)

        ' The save assumes the lookup above found a row for this id and member.
        If Me.Request.Form.Item("Send") = "ok" Then

            Rs("BigClassID").Value = CLng(Me.Request.Form.Item("BigClassID"))
            Rs("Title").Value = Me.Request.Form.Item("Title")
            Rs("Author").Value = AppFun.IsNull(Me.Request.Form.Item("Author"), "不详")
            Rs("Source").Value = AppFun.IsNull(Me.Request.Form.Item("Source"), "不详")
            Rs("EditAuthor").Value = AppFun.IsNull(Me.Request.Form.Item("EditAuthor"), "不详")
            Rs("keyword").Value = Me.Request.Form.Item("keyword")
            ' hits is not written here, so an edit keeps the record's hit count.
            Rs("Content").Value = Me.Request.Form.Item("Content")

            Rs("Rate").Value = Me.Request.Form.Item("Rate")
            Rs("SmlClassid").Value = AppFun.IsNull(Me.Request.Form.Item("SmlClassid"), 0)
            Rs("Passed").Value = 0
            Rs("Toutiao").Value = 0
            Rs("Binpai").Value = 0
            Rs("Tuijian").Value = 0
            Rs("Guding").Value = 0
            Rs("Isphoto").Value = AppFun.IsNull(Me.Request.Form.Item("Isphoto"), 0)
            Rs("photo").Value = Me.Request.Form.Item("Photo")
            Rs("Biaoticolor").Value = Me.Request.Form.Item("Biaoticolor")
            Rs("Deled").Value = 0
            ' userid gets the same cookie value that already matched in the query, so ownership
            ' stays unchanged.
            Rs("userid").Value = AppConst.CookieUserID
            Rs("inputtime").Value = System.DateTime.Now

            Rs("address").Value = Me.Request.Form.Item("address") '展会地址
            Rs("Begintime").Value = Me.Request.Form.Item("Begintime") '开始时间
            Rs("endtime").Value = Me.Request.Form.Item("endtime") '结束时间
            Rs("front").Value = Me.Request.Form.Item("front") '正式主办
            Rs("undertake").Value = Me.Request.Form.Item("undertake") '承办单位
            Rs("linkman").Value = Me.Request.Form.Item("linkman") '联系人
            ' Same dash-joined phone format as the add page, with the fourth part optional.
            Rs("linktel").Value = Me.Request.Form.Item("linktel1") & "-" & Me.Request.Form.Item("linktel2") & "-" & Me.Request.Form.Item("linktel3") & IIf(AppFun.IsNull(Me.Request.Form.Item("linktel4")), "", "-" + Me.Request.Form.Item("linktel4")) '联系电话
            Rs("linkaddress").Value = Me.Request.Form.Item("linkaddress") '联系地址
            Rs("linkmail").Value = Me.Request.Form.Item("linkmail") '电子邮箱
            Rs("linkcode").Value = Me.Request.Form.Item("linkcode") '邮政编号
            Rs("linkmobile").Value = Me.Request.Form.Item("linkmobile") '手机

            Rs.Update()

            Rs.close()
            Rs = Nothing
            ' A plain redirect, unlike the add page's alert, returns to the member's list.
            Me.Response.redirect("user_expo_list.aspx")

        End If
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
