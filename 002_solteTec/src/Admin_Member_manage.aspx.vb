Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB
''' <summary>
''' Admin member list. After the login and permission check, an optional send action changes the
''' posted members. The same request then queries Asean_Member joined to Asean_Company for the
''' chosen M_Habitus value, so the list already shows the change. BuildTipString and GetMemberUrl
''' read the current row of rs while the markup renders it.
''' </summary>
Public Class Admin_Member_manage
    Inherits AdminPurviewPage
    ''' <summary>
    ''' usertype, Strkeyword and StrLngPage are kept so GetMemberUrl can carry the current filter
    ''' and page into its links.
    ''' </summary>
    Protected rs, usertype, Strkeyword, Strsend, StrM_user, StrLngPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            PurviewLevel = "Member"
        End Get
    End Property

    Protected Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call AspxInnerScript()
    End Sub
    ''' <summary>
    ''' Closes the listing recordset opened in AspxInnerScript before the shared connection.
    ''' </summary>
    Protected Overloads Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        Call DBMS.Close()
    End Sub

    Sub AspxInnerScript()
        Call AppFun.CheckAdminLogin(PurviewLevel, True) '判断管理员是否登陆，以及是否有权限进入,true 为内地，false为国外
        usertype = Request("usertype") '获取类型
        StrLngPage = AppFun.IsNull(Request("page"), 1)

        Strkeyword = Request.Form("keyword") '获取搜索关键字
        StrM_user = Request.Form("StrM_user") '获取用户等级
        '按条件读取相应数据库信息
        Strsend = Request.QueryString("send") '获取操作名称
        ' None of these actions redirects, so the listing query below always runs afterwards; an
        ' unknown send value does nothing.
        If Strsend <> "" Then
            Select Case Strsend
                Case "del"
                    Call del() '删除指定用户
                Case "free"
                    Call free() '设置为VIP
                Case "iyn"
                    Call iyn() '设置为普通会员
                Case "gold"
                    Call gold() '设置为金牌会员
                Case "pass"
                    Call pass() '密码改为123456
            End Select

        End If
        Dim Str As Object
        ' The left join keeps members with no matching company row, whose company columns come
        ' back null. A missing usertype gives Val of an empty string, so only M_Habitus 0 is
        ' listed.
        Str = "SELECT Asean_Member.id,Asean_Member.M_Userid,Asean_Member.M_Habitus,M_Email,Asean_Member.M_user,Asean_Member.M_password,Asean_Member.M_Adder,Asean_Member.M_Tel,Asean_Member.M_Time,Asean_Company.C_Name as C_name,C_PurveyProducts,C_BuyProducts,C_Cy,Asean_Member.M_Name from Asean_Member left join Asean_Company on (Asean_Member.M_Userid=Asean_Company.C_Userid) where M_Habitus=" & Val(CStr(usertype)) & ""

        ' Quotes are doubled once here, and the escaped text is reused in every LIKE pattern.
        Dim keywordSql As String = Replace(CStr(Strkeyword), "'", "''")
        If Strkeyword <> "" Then Str = Str & " and (Asean_Member.M_userid like '%" & keywordSql & "%' or Asean_Company.C_name like '%" & keywordSql & "%' or Asean_Member.M_Name like '%" & keywordSql & "%' or Asean_Company.C_name like '%" & keywordSql & "%')"
        ' Val keeps leading digits, so a StrM_user of 2x filters on 2.
        If StrM_user <> "" Then Str = Str & " and Asean_Member.M_user=" & Val(CStr(StrM_user)) & ""
        Str = Str & " order by Asean_Member.id desc"
        rs = SqlRecordset.Get(Str, AppConst.SiteListnum, AppFun.IsNull(Request("page"), 1))
    End Sub
    ''' <summary>
    ''' Appending an empty string turns a null column from the left join into empty text. Each value
    ''' is HTML-encoded before it is joined with &lt;br&gt; into the tooltip markup.
    ''' </summary>
    Protected Function BuildTipString()
        Dim TipString As String
        TipString = "公司名称：" & Server.HtmlEncode(rs("C_Name").Value & "") & "<br>"
        TipString = TipString & "公司性质：" & Server.HtmlEncode(rs("C_Cy").Value & "") & "<br>"
        TipString = TipString & "地&nbsp;&nbsp;&nbsp;&nbsp;址：" & Server.HtmlEncode(rs("M_Adder").Value & "") & "<br>"
        TipString = TipString & "真实姓名：" & Server.HtmlEncode(rs("M_Name").Value & "") & "<br>"
        TipString = TipString & "电子邮件：" & Server.HtmlEncode(rs("M_Email").Value & "") & "<br>"
        TipString = TipString & "供应产品：" & Server.HtmlEncode(rs("C_PurveyProducts").Value & "") & "<br>"
        TipString = TipString & "求购产品：" & Server.HtmlEncode(rs("C_BuyProducts").Value & "") & "<br>"
        Return TipString
    End Function
    ''' <summary>
    ''' Members with M_habitus 0 get a dead # link. Others link to Info_manage_add.aspx with their
    ''' user id plus the current usertype, keyword and page, each URL-encoded.
    ''' </summary>
    Protected Function GetMemberUrl()
        If rs("M_habitus").Value = 0 Then
            Return "#"
        Else
            Return "Info_manage_add.aspx?usertype=" & Server.UrlEncode(usertype & "") & "&u=" & Server.UrlEncode(rs("M_userid").Value & "") & "&keyword=" & Server.UrlEncode(Strkeyword & "") & "&page=" & Server.UrlEncode(StrLngPage & "") & ""
        End If
    End Function
    ''' <summary>
    ''' For each posted id, reads that member's M_userid first and skips the id when no user id
    ''' comes back. The user id is captured before the Asean_Member row is deleted, so the deletes
    ''' listed after that one still find their rows by this value.
    ''' </summary>
    Sub del()
        Dim id As String = Request.Form("id")
        Dim MyArray = id.Split(",")
        For Each elementVar As String In MyArray
            Dim userid As Object
            userid = DBMS.ExecScalar("select M_userid,ID from Asean_Member where id=" & Val(elementVar))
            ' Quotes in the user id are doubled because it goes inside quoted SQL literals in
            ' every delete below.
            userid = Replace(userid & "", "'", "''")
            If userid = "" Then Continue For
            Call DBMS.ExecNonQuery("delete from Asean_jifeng where D_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_info where I_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_Company where C_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_Member where id=" & Val(elementVar), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_Productscn where P_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_conews where userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_expo where userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_classad where username='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_bank where memberID='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_favorite where F_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_feedback where name='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_honor where H_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_works where uname='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_Notepad where Userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_OrderForm where UserName='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_otherpicture where P_Userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_sendmember where M_userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_worksbox where reid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Call DBMS.ExecNonQuery("delete from Asean_xunjia where userid='" & userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next

    End Sub

    ''' <summary>
    ''' Sets M_Habitus to 3 for each posted id; iyn and gold do the same with 6 and 11. The listing
    ''' filters on M_Habitus, so changed members leave the list being shown unless usertype equals
    ''' the new value.
    ''' </summary>
    Sub free()
        Dim id As String = Request.Form("id")
        ' Splitting 4,9 gives two updates; Val turns a blank or non-numeric part into 0.
        Dim MyArray = id.Split(",")
        For Each elementVar As String In MyArray
            Call DBMS.ExecNonQuery("update Asean_Member set M_Habitus='3' where id=" & Val(elementVar), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
    End Sub

    Sub iyn()
        Dim id As String = Request.Form("id")
        Dim MyArray = id.Split(",")
        For Each elementVar As String In MyArray
            Call DBMS.ExecNonQuery("update Asean_Member set M_Habitus='6' where id=" & Val(elementVar), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
    End Sub

    Sub gold()
        Dim id As String = Request.Form("id")
        Dim MyArray = id.Split(",")
        For Each elementVar As String In MyArray
            Call DBMS.ExecNonQuery("update Asean_Member set M_Habitus='11' where id=" & Val(elementVar), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
    End Sub

    ''' <summary>
    ''' Works on the single id from Request, not a list. The local rs shadows the page's listing
    ''' recordset, so closing it here leaves the listing open.
    ''' </summary>
    Sub pass()
        Dim rs As Object
        ' A dynamic cursor with optimistic locking makes the recordset updatable. Checking BOF and
        ' EOF together skips the update when no row has that id.
        rs = DBMS.Execute("select * from Asean_Member where id=" & Val(Request("id")) & "", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Not (rs.BOF And rs.EOF) Then
            ' The member's own M_userid is passed to MD5Encrypt as the second argument, with the
            ' fixed text 123456.
            rs("M_password").Value = AppFun.MD5Encrypt("123456", CStr(rs("M_userid").Value)) '修改密码
            rs.Update()
        End If
        rs.Close()
        rs = Nothing
    End Sub
End Class
