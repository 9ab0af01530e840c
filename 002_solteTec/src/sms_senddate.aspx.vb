'短消息
Public Class SMS_senddate
    Inherits solteTec.MemberSmsPage

    ''' <summary>
    ''' Answers script requests from a chat window by writing back JavaScript. The action value
    ''' decides what is written: read shows the partner's IP and location in Layer5, post stores a
    ''' message and appends it to Layer9, and refresh appends one unread incoming message.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim username, qq_id, sql, sip, sta, time, addrs, mesg, rs, mno, tdate, message, msgText
        username = APPCONST.CookieUserID
        qq_id = Request.QueryString("qq_id")
        ' fexit ends the response, so nothing below runs when qq_id is empty.
        If qq_id = "" Then fexit("alert('无效的登录名！')")
        sta = Request.QueryString("action")
        If sta = "read" Then
            ' An IP is looked up only when the partner is marked online (M_online=1). In every
            ' other case the fallback text is shown instead.
            rs = DBMS.Execute("Select M_ip From Asean_Member Where M_UserID='" & Replace(qq_id, "'", "''") & "' and M_online=1", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs.eof And Not rs.bof Then
                sip = rs("M_ip").Value
                If sip <> "" Then
                    addrs = "<center>" & sip & "<br>" & TQQwry.ip2location(sip) & "</center>"
                Else
                    addrs = "<center>无法取得对方IP，消息将通过服务器<br>中转请注意保护个人隐私</center>"
                End If
            Else
                addrs = "<center>无法取得对方IP，消息将通过服务器<br>中转请注意保护个人隐私</center>"
            End If
            ' addrs is placed inside a double-quoted JavaScript string that is assigned to
            ' Layer5.innerHTML.
            Response.Write("Layer5.innerHTML=""" & addrs & """;")
            rs.Close()
            rs = Nothing
        End If
        If sta = "post" Then
            mesg = Request.QueryString("mesg")
            If mesg = "" Then fexit("alert('不能发送空信息！');")
            If qq_id = "" Then fexit("alert('请选择一个发送对象！');")
            sql = DBMS.Execute("Select * From Asean_MemberFriend Where F_Myuserid='" & Replace(username, "'", "''") & "' and F_Userid='" & Replace(qq_id, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            sql.Close()
            ' Captured once, so the stored wdate and the time echoed back to the sender are the
            ' same value.
            time = Date.Now
            ' Stored with ifread '1', which is the unread state that the refresh branch selects
            ' and later resets to 0.
            DBMS.ExecNonQuery("Insert into msg (sendnmb,recvnmb,message,wdate,ifread) Values ('" & Replace(username, "'", "''") & "','" & Replace(qq_id, "'", "''") & "','" & Replace(mesg, "'", "''") & "','" & time & "','1')", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            message = "<font color='quartz'>" & username & "  " & time & "</font><br><font color='black'>" & SMSFunction.FCreplace(mesg) & "</font><br>"
            ' Appends the sender's own line to Layer9, scrolls it to the bottom and clears the
            ' input, then ends the response.
            fexit("Layer9.innerHTML=Layer9.innerHTML+""" & Replace(message, "*bai?", "%") & """;Layer9.scrollTop=100000;parent.all.saytext.value='';parent.all.saytext.fcous;")
        End If
        If sta = "refresh" Then
            ' Selects unread messages of type 0 from qq_id to the current user. Only the first row
            ' is used, so each poll delivers at most one message.
            rs = DBMS.Execute("Select * From msg Where recvnmb='" & Replace(username, "'", "''") & "' and sendnmb='" & Replace(qq_id, "'", "''") & "' and ifread=1 and msgtype=0", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs.eof And Not rs.bof Then
                msgText = SMSFunction.base64_decode(rs("message").Value)
                tdate = rs("wdate").Value
                mno = rs("msg_id").Value
                ' Marking that row read lets the next poll return the following message.
                DBMS.ExecNonQuery("Update  msg set ifread='0' Where msg_id=" & mno, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                ' The displayed time is the current server time, not the stored wdate.
                message = "<font color='blue'>" & qq_id & "  " & Date.Now & "</font><br><font color='black'>" & SMSFunction.FCreplace(msgText) & "</font><br>"
                Response.Write("document.cookie=""md=0"";")
                Response.Write("Layer9.innerHTML=Layer9.innerHTML+""" & Replace(message, "*bai?", "%") & """;Layer9.scrollTop=100000;")
            End If
            rs.Close()
            rs = Nothing
            ' Ends the response whether or not a message was found.
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Writes the given script and ends the response; in ASP.NET Response.End aborts the request
    ''' thread, so code after a call to fexit does not run.
    ''' </summary>
    Sub fexit(ByVal script)
        Response.Write(script)
        Response.End()
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
