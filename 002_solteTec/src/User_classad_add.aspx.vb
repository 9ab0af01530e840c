Imports System.Data.SqlClient
Imports ADODB

Public Class user_User_classad_add
    Inherits MemberLoginPage

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码
        Dim sql As String
        ' Single quotes in the cookie user ID are doubled so the value stays inside the SQL string
        ' literal.
        sql = "select id,M_Habitus,M_email,M_name from Asean_Member where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'"
        Dim rs1 As Object = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim memberid, username1, usertel1
        username1 = rs1("M_name").Value
        usertel1 = rs1("M_email").Value

        sql = "select uid from Asean_classad where uid='" & Replace(AppConst.CookieUserID, "'", "''") & "'"
        Dim rs As Object = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim sh
        ' Only M_Habitus values 11, 6 and 3 have a limit, and any other value skips the check. For
        ' example, with value 6 and a record count equal to Classadnum02, Redirect with True ends
        ' the request.
        Select Case rs1("M_Habitus").Value
            Case 11
                sh = "ok"
                If rs.recordcount >= AppConst.Classadnum03 Then
                    Response.Redirect("User_system_error.aspx?Action=classad", True)
                End If
            Case 6
                sh = "ok"
                If rs.recordcount >= AppConst.Classadnum02 Then
                    Response.Redirect("User_system_error.aspx?Action=classad", True)
                End If
            Case 3
                sh = "no"
                If rs.recordcount >= AppConst.Classadnum01 Then
                    Response.Redirect("User_system_error.aspx?Action=classad", True)
                End If
        End Select

        Dim send
        send = Request.Form("send")
        ' Without this posted field, the page only runs the limit check.
        If send = "add" Then
            add()
        End If

        ' Both recordsets stay open until add() has run.
        rs.close()
        rs = Nothing
        rs1.close()
        rs1 = Nothing
    End Sub

    Sub add()
        Dim dtitle, dcolor, dbgcolor1, dcu, dstop, dispic, dlei, dpic, dtext, dusername, dtel, dcardid
        dtitle = Trim(Request.Form("dtitle"))
        dcolor = Trim(Request.Form("dcolor"))
        dbgcolor1 = Trim(Request.Form("dbgcolor1"))
        dcu = Trim(Request.Form("dcu"))
        dlei = Trim(Request.Form("dlei"))
        dispic = Trim(Request.Form("dispic"))
        dpic = Trim(Request.Form("dpic"))
        dtext = Request.Form("dtext")
        dusername = Trim(Request.Form("dusername"))
        dtel = Trim(Request.Form("dtel"))
        dcardid = Trim(Request.Form("dcardid"))

        ' The stop date is today plus the posted number of days, so 30 gives today plus 30 days.
        dstop = DateAdd("d", AppFun.IsNull(Request.Form("dstop"), 0), Today)
        Dim ddate
        ddate = Trim(Request.Form("date"))

        ' dtext is not trimmed, so text made only of spaces passes this check. Response.End stops
        ' the request before any row is written.
        if dtitle = "" or dlei = "" or dtext = "" then
            Response.Write("<script>alert('请认真填写！');history.go(-1)</script>")
            Response.End()
        end if


        Dim HTTP_X_FORWARDED_FOR As Object = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
		' The forwarded header is preferred, and REMOTE_ADDR is used when it is empty.
		If HTTP_X_FORWARDED_FOR = "" Then HTTP_X_FORWARDED_FOR = Request.ServerVariables("REMOTE_ADDR")
        Dim userid
        userid = AppConst.CookieUserID

        ' The table is opened by name with optimistic locking so that AddNew and Update can write
        ' to it.
        Dim rs As Object = DBMS.Execute("Asean_classad", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        rs.AddNew()
        rs("uid").Value = userid
        rs("title").Value = dtitle
        rs("color").Value = dcolor
        rs("bgcolor1").Value = dbgcolor1
        rs("cu").Value = dcu
        rs("type").Value = dlei
        rs("ispic").Value = dispic
        If dpic = "http://" Then dpic = ""
        rs("pic").Value = dpic
        rs("text").Value = dtext
        rs("username").Value = dusername
        rs("tel").Value = dtel
        rs("cardid").Value = dcardid
        rs("stop").Value = dstop
        ' A new ad starts with its counters at zero and its hits at 1.
        rs("money").Value = 0
        rs("ontop").Value = 0
        rs("shouye").value = 0
        rs("hits").Value = 1
        rs("hot").Value = 0
        rs("mark").Value = 0
        rs("ip").Value = HTTP_X_FORWARDED_FOR

        ' date stores the full timestamp, while time stores only today's date.
        rs("date").Value = Now()
        rs("time").Value = Today
        rs.update()
        rs.Close()
        rs = Nothing

        AppFun.ShowAlertMessage("您的分类信息已成功发布，我们会在24小时内审核后您的信息，审核后将正式对外公布!", "User_classad_list.aspx", True)
    End Sub

Protected Sub Page_Loaded()
DBMS.Close()
End Sub
End Class
