''' <summary>
''' Lets a logged-in member who has posted at least one job in Asean_works send a message to a
''' person looked up by the id request value. Both lookups end the response with a script alert and
''' redirect or window close when nothing is found. When mailtext is present it is encoded by
''' htmlencode2 and added as a new pmailbox row addressed to that person's uname, after which the
''' browser is sent to User_work_list.aspx.
''' </summary>
Public Class user_user_person_sendmail
    Inherits MemberLoginPage
    Protected rs, username, iname, rename
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Sid, sql, mailtext, title
        Dim cs
        ' Buffering lets the script written before each Response.End be sent as a complete reply.
        Response.Buffer = True

        ' A missing id becomes 0, which then fails the person lookup with the "not found" alert.
        Sid = AppFun.IsNull(Request("id"), 0)
        sql = "select * from Asean_works where uname='" & Replace(AppConst.CookieUserID, "'", "''") & "' and job<>'""'"
        cs = DBMS.execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If cs.bof or cs.eof Then
            Response.write("<script language=javascript>" & vbcrlf _
                & "alert(""请先发布招聘信息！"");" & vbcrlf _
                & "location='User_work_add.aspx'" & vbcrlf _
                & "</script>")
            Response.End()
        End if
        CS.close
        CS=Nothing

        sql = "select * from person where id='" & Replace(CStr(sid), "'", "''") & "'"
        cs = DBMS.execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If cs.bof or CS.eof Then
            Response.write("<SCRIPT language=JavaScript>alert('用户[" & sid & "]不存在！');")
            Response.write("javascript:window.close();</SCRIPT>")
            Response.End()
        End If
        iname=cs("iname").value
        username = cs("uname").value
        rename =cs("iname").value
        cs.close
        cs=Nothing

        mailtext = htmlencode2(Request("mailtext"))
        title = Request("title")

        ' A request without message text stops here, after both checks, so a row is only added
        ' when text was submitted.
        If mailtext = "" Then
            response.End
        End If

        sql = "select * from pmailbox"
        ' Opened with a static cursor and optimistic locking so AddNew and Update can write to the
        ' table.
        cs = DBMS.execute(sql, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        cs.addnew
        ' The recipient is the person's uname; sender id and sender name are both the logged-in
        ' user's id.
        cs("reid").value = username
        cs("senduid").value = AppConst.CookieUserID
        cs("sendname").value = AppConst.CookieUserID
        cs("title").value = title
        cs("mailtext").value = mailtext
        cs("sdate").value = Now
        cs.update

        Response.Write("<script language=javascript>" & vbcrlf _
        & "alert(""信息发送成功，点击返回我的招聘中心！"");" & vbcrlf _
        & "location='User_work_list.aspx'" & vbcrlf _
        & "</script>")
    End Sub

    ''' <summary>
    ''' Escapes &lt;, &gt;, " and &amp;, turns each CR into &lt;br&gt; (the LF that follows is kept
    ''' as is), and a tab into four spaces. A lone space between other characters stays a space,
    ''' while a space beside another space or a tab, or at either end, becomes &amp;nbsp;: "a  b"
    ''' gives "a&amp;nbsp;&amp;nbsp;b".
    ''' </summary>
    Function htmlencode2(str)
        Dim i, strlen, outstr
        Dim bl As Boolean
        Dim s As String
        if AppFun.IsNull(str) then htmlencode2 = "" : exit Function
        strlen=len(str)
        outstr=""
        for i=1 to strlen
        s=mid(str,i,1)
        if s="<" then
        outstr=outstr+"&lt;"
        elseif s=">" then
        outstr=outstr+"&gt;"
        elseif s=chr(13) then
        outstr=outstr+"<br>"
        elseif s = """" then
        outstr=outstr+"&quot;"
        elseif s="&" then
        outstr=outstr+"&amp;"
        elseif s=" " then

        ' True only when the space has a neighbour on both sides; first and last positions fall to
        ' the &nbsp; branch.
        bl = i+1 <=strlen and i-1 >0

        if bl then
        if mid(str,i+1,1)=" " or mid(str,i+1,1)=chr(9) or mid(str,i-1,1)=" " or mid(str,i-1,1)=chr(9) then
        outstr=outstr+"&nbsp;"
        else
        outstr=outstr+" "
        end if
        else
        outstr=outstr+"&nbsp;"
        end if
        elseif s=chr(9) then
        outstr=outstr+"    "
        else
        outstr=outstr+mid(str,i,1)
        end if

        next
        htmlencode2 = outstr
    End function

    Protected Sub Page_Loaded()
        DBMS.close()
    End Sub

End Class
