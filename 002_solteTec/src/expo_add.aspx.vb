''' <summary>
''' Inserts a new expo record for the logged-in member when the posted form carries Send=ok, copying
''' form fields into a keyset, pessimistically locked recordset on Asean_expo and then calling
''' Update. Missing author, source and editor values fall back to a default text, and hits, Passed
''' and the display flags start at zero, matching the alert that the entry appears after
''' administrator review. The recordset is closed before the alert sends the browser to the member's
''' list, and Page_Loaded closes the shared DBMS connection.
''' </summary>
Public Class user_User_expo_add
    Inherits MemberLoginPage

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without Send=ok the page only renders and nothing is written.
        If Me.Request.Form.Item("Send") = "ok" Then
            Dim exponetRs
            ' The whole table is selected only to get an updatable recordset for AddNew, and the
            ' keyset cursor with pessimistic lock lets Update write the new row.
            exponetRs = DBMS.Execute("select * from Asean_expo", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            exponetRs.addnew()

            ' CLng throws on non-numeric text, which ends the request before Update runs.
            exponetRs("BigClassID").Value = CLng(Me.Request.Form.Item("BigClassID"))
            exponetRs("Title").Value = Me.Request.Form.Item("Title")
            exponetRs("Author").Value = AppFun.IsNull(Me.Request.Form.Item("Author"), "不详")
            exponetRs("Source").Value = AppFun.IsNull(Me.Request.Form.Item("Source"), "不详")
            exponetRs("EditAuthor").Value = AppFun.IsNull(Me.Request.Form.Item("EditAuthor"), "不详")
            exponetRs("keyword").Value = Me.Request.Form.Item("keyword")
            ' New records start with zero hits and with Passed, Toutiao, Binpai, Tuijian, Guding
            ' and Deled all zero.
            exponetRs("hits").Value = 0
            exponetRs("Content").Value = Me.Request.Form.Item("Content")

            exponetRs("Rate").Value = Me.Request.Form.Item("Rate")
            exponetRs("SmlClassid").Value = AppFun.IsNull(Me.Request.Form.Item("SmlClassid"), 0)
            exponetRs("Passed").Value = 0
            exponetRs("Toutiao").Value = 0
            exponetRs("Binpai").Value = 0
            exponetRs("Tuijian").Value = 0
            exponetRs("Guding").Value = 0
            exponetRs("Isphoto").Value = AppFun.IsNull(Me.Request.Form.Item("Isphoto"), 0)
            exponetRs("photo").Value = Me.Request.Form.Item("Photo")
            exponetRs("Biaoticolor").Value = Me.Request.Form.Item("Biaoticolor")
            exponetRs("Deled").Value = 0
            ' Ownership comes from the login cookie value rather than the form, and the edit and
            ' list pages filter on this column.
            exponetRs("userid").Value = AppConst.CookieUserID
            exponetRs("inputtime").Value = System.DateTime.Now

            exponetRs("address").Value = Me.Request.Form.Item("address") '展会地址
            exponetRs("Begintime").Value = Me.Request.Form.Item("Begintime") '开始时间
            exponetRs("endtime").Value = Me.Request.Form.Item("endtime") '结束时间

            exponetRs("front").Value = Me.Request.Form.Item("front") '正式主办
            exponetRs("undertake").Value = Me.Request.Form.Item("undertake") '承办单位


            exponetRs("linkman").Value = Me.Request.Form.Item("linkman") '联系人
            ' The parts are joined with dashes, and the fourth part and its dash are added only
            ' when AppFun.IsNull reports it as not empty, so 010, 123, 456 and 7 give
            ' 010-123-456-7.
            exponetRs("linktel").Value = Me.Request.Form.Item("linktel1") & "-" & Me.Request.Form.Item("linktel2") & "-" & Me.Request.Form.Item("linktel3") & IIf(AppFun.IsNull(Me.Request.Form.Item("linktel4")), "", "-" + Me.Request.Form.Item("linktel4")) '联系电话
            exponetRs("linkaddress").Value = Me.Request.Form.Item("linkaddress") '联系地址
            exponetRs("linkmail").Value = Me.Request.Form.Item("linkmail") '电子邮箱
            exponetRs("linkcode").Value = Me.Request.Form.Item("linkcode") '邮政编号
            exponetRs("linkmobile").Value = Me.Request.Form.Item("linkmobile") '手机

            ' Update commits the pending AddNew row, so nothing is stored before this call.
            exponetRs.Update()


            exponetRs.close()
            exponetRs = Nothing
            AppFun.ShowAlertMessage("展会添加成功，将会在管理员审核通过之后显示出来！", "user_expo_list.aspx", True)
        End If

    End Sub

    ''' <summary>
    ''' Closes the shared DBMS connection after the page has used it.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
