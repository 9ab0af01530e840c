Imports solteTec.DBMS
Imports solteTec.AppFun
Imports solteTec.AppEnum
Imports solteTec.AppConst
Public Class SMS_list
    Inherits solteTec.MemberSmsPage
    Protected rs As ADODB.Recordset
    Protected F_zid1, f_id1, f_id2, f_id3 As Int32

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Session("refresh") = True
        ' Without a user cookie, the page alerts, goes to login.aspx and ends the response, so the
        ' page's friend queries are not reached.
        If IsNull(CookieUserID) Then
            Response.Write("<script language=javascript>alert(""服务器超时或登录失败,请重新登录!"");location.href='login.aspx';</script>")
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of checked friends the cookie user has in one friend class; with
    ''' onlyOnline set, only friends whose member row has M_online=1 and a non-empty M_SessionID are
    ''' counted.
    ''' </summary>
    Public Function GetFriendCount(ByVal friendClass As Integer, ByVal onlyOnline As Boolean)
        Dim sqlstr As Object
        If onlyOnline Then
            ' The left join is filtered on friend columns in the where clause, so only members
            ' holding a friend row for this user are counted.
            sqlstr = "select count(Asean_MemberFriend.id) as F_zid  from Asean_Member left join Asean_MemberFriend on(Asean_Member.M_userid=Asean_MemberFriend.F_Userid) where Asean_MemberFriend.F_Myuserid='{0}' and Asean_MemberFriend.F_FriendClass={1} and Asean_Member.M_online=1 and IsNull(M_SessionID,'')!='' and Asean_MemberFriend.F_check=1"
        Else
            sqlstr = "select count(id) as F_id from Asean_MemberFriend where F_Myuserid='{0}' and Asean_MemberFriend.F_FriendClass={1} and Asean_MemberFriend.F_check=1"
        End If
        ' The cookie user id and friendClass are passed as the values for the {0} and {1}
        ' placeholders.
        GetFriendCount = ExecScalar(sqlstr, CType(CookieUserID, String), friendClass)
    End Function


    '---------------------
    '写出朋友列表-------
    '---------------------
    Public Sub WriteFriendList(ByVal friendClass As Integer)
        ' This local rs hides the page field of the same name, so the field is not touched here.
        Dim sqlstr, Huserid, Hextname, Hqm, HMemberMood, rs, html, js
        ' Selects friends of the cookie user in the given class with F_check=1, sorted by member
        ' name; the class number is concatenated in directly.
        sqlstr = "select M_userid,M_name,M_face,M_online,M_qm,M_sex from Asean_MemberFriend left join Asean_Member on(Asean_Member.M_userid=Asean_MemberFriend.F_Userid) where Asean_MemberFriend.F_Myuserid='" & Replace(CookieUserID, "'", "''") & "' and Asean_MemberFriend.F_FriendClass=" & friendClass & " and Asean_MemberFriend.F_check=1 order by M_name"
        rs = Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        html = ""
        js = ""
        '同窗好友
        Do While Not rs.eof
            Huserid = rs.Item("M_userid").value
            ' Each friend costs one extra query to fetch the company name for that user id.
            Hextname = ExecScalar("select C_name from Asean_Company where C_userid='" & Huserid & "'")
            Hextname = FixedLenText(Hextname, 18, "…")
            ' Online friends show face image m.gif, and offline friends show m1.gif.
            HMemberMood = IIf(IsTrue(rs.Item("M_online").value), "m", "m1")
            ' The tooltip puts the login name and the nickname on separate lines, and HtmlEncode
            ' keeps quotes in them from breaking the title attribute.
            Hqm = System.Web.HttpUtility.HtmlEncode(CStr(vbCr & "　登录名：" & rs.Item("M_userid").value & "　" & vbCr & "　真实昵称：" & rs.Item("m_name").value & "　" & vbCr))
            ' Each friend adds one table row; both the face image (id f1 plus the user id) and the
            ' name call show with the user id on double-click.
            html = html & "<tr><td align='right' width='25' height='22' >" & _
             "<img id='f1" & rs.Item("M_userid").value & "' title='" & Hqm & "' src='image/face/" & HMemberMood & ".gif' width='18' height='19' onMouseOver=this.className='face-1' onMouseOut=this.className='' " & _
             "onDblClick=show('" & rs.Item("M_userid").value & "');this.src='image/face/" & HMemberMood & ".gif'>" & _
             "</td><td height='18'>&nbsp;" & _
             "<a style='cursor:hand' onDblClick=show('" & Huserid & "') title='" & Hqm & "'>" & Huserid & "</a><font color=666666>(" & Hextname & ")</font></td></tr>"
            rs.movenext
        Loop
        rs.close()
        rs = Nothing
        ' js is never filled, so only the rows are written, directly into the response at the
        ' point where this method is called.
        Response.Write(html & js)
    End Sub

    Protected Sub Page_Loaded()
        Close()
    End Sub
End Class
