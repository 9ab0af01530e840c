Imports System.Web.HTTPUTILITY
''' <summary>
''' Takes a user id from AppFun.IsNull over the Aseanec_userid and Dallerio_userid request values
''' and looks up that member's M_online flag. It then writes a script showing either an online badge
''' or an offline badge, each opening the /Sms/online.aspx popup. Nothing is written when no member
''' row matches.
''' </summary>
Public Class Include_online
    Inherits SafePage
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rs, statedes
        Dim userid = AppFun.IsNull(Request.Item("Aseanec_userid"), Request.Item("Dallerio_userid"))
        ' Doubling single quotes keeps the id inside the SQL string literal.
        rs = DBMS.Execute("select M_online from Asean_Member where M_userid='" & Replace(userid, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If Not rs.eof Then
            ' UrlEncode leaves apostrophes unchanged, so they are replaced with %27 by hand;
            ' otherwise an apostrophe would end the single-quoted window.open argument in the
            ' onclick handler.
            Dim userParam = Replace(UrlEncode(userid), "'", "%27")
            statedes = "<div align=center>"
            ' Only an M_online of 1 selects the "chat with me" link. Any other value gives the
            ' "leave me a message" link.
            If AppFun.IsNull(rs("M_online").Value, 0) = 1 Then
                statedes += "<a href=javascript:; onclick=window.open('/Sms/online.aspx?userid=" & userParam & "','','width=300,height=156,top=200,left=300')><img src=" & AppConst.SiteURL & "/images/Iyn_online.gif alt=我现在在网上，使用" & AppConst.SiteNameFW & "进行对话 border=0>"
                statedes += "<br>跟我洽谈</a>"
            Else
                statedes += "<a onclick=window.open('/Sms/online.aspx?userid=" & userParam & "','','width=300,height=156,top=200,left=300') href='#'><img src=" & AppConst.SiteURL & "/images/Iyn_onoff.gif alt=我现在不在网上，使用" & AppConst.SiteNameFW & "时通给我留言  border=0>"
                statedes += "<br>给我留言</a>"
            End If
            statedes += "</div>"
            ' The generated markup leaves attribute values unquoted and uses no double quotes,
            ' because a double quote would end the document.write string literal.
            Response.Write("document.write(""" & statedes & """)")
        End If
        ' The recordset is closed whether or not a row was found.
        rs.close()
        rs = Nothing
    End Sub
End Class

''' <summary>
''' This is a side-by-side layout variant. It trims the id, reads M_online as a single scalar, and
''' writes the badge markup for any id, without checking whether the member exists.
''' </summary>
Public Class Include_online_style1
    Inherits BasePage

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim userid As Object, _state As Object
        userid = Trim(AppFun.IsNull(Request.Item("Aseanec_userid"), Request.Item("Dallerio_userid")))
        _state = DBMS.ExecScalar("select M_online from Asean_Member where M_userid='" & Replace(userid, "'", "''") & "'")
        Dim userParam = Replace(UrlEncode(userid), "'", "%27")
        Dim htmlstr = "<div>"
        ' Only a scalar equal to 1 takes the online branch.
        If _state = 1 Then
            ' The image link opens a popup 126 pixels high, while the text link beside it opens
            ' one 156 pixels high.
            htmlstr += "<div style=float:left;padding-top:4px;><a href=javascript:; onclick=window.open('/Sms/online.aspx?userid=" & userParam & "','','width=300,height=126,top=200,left=300')><img src=" & AppConst.SiteURL & "/images/Iyn_online.gif border=0></a></div>"
            htmlstr += "<div style=float:left;padding-top:1px;padding-bottom:3px;padding-left:5px;><a href=javascript:; onclick=window.open('/Sms/online.aspx?userid=" & userParam & "','','width=300,height=156,top=200,left=300')>我正在网上<BR>马上和我洽谈!</a></div>"
        Else
            htmlstr += "<div style=float:left;padding-top:4px;><a href=javascript:; onclick=window.open('/Sms/online.aspx?userid=" & userParam & "','','width=300,height=126,top=200,left=300')><img src=" & AppConst.SiteURL & "/images/Iyn_onoff.gif border=0></a></div>"
            htmlstr += "<div style=float:left;padding-top:1px;padding-bottom:3px;padding-left:5px;><a href=javascript:; onclick=window.open('/Sms/online.aspx?userid=" & userParam & "','','width=300,height=156,top=200,left=300')>我现在不在网上<br>给我留个消息吧!</a> </div>"
        End If
        htmlstr += "</div>"
        Response.Write("document.write(""" & htmlstr & """)")
    End Sub

End Class
