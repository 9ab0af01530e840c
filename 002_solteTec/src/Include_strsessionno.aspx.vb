''' <summary>
''' Writes a JavaScript document.write welcome line. A visitor with a non-empty
''' AppConst.CookieUserID sees their id and a logout link; anyone else sees register and login
''' links.
''' </summary>
Public Class Include_strsessionno
    Inherits BasePage
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim User_Title, rs, strsessionno
        If AppConst.CookieUserID <> "" Then
            rs = DBMS.Execute("select * From Asean_Member Where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            ' When no member row matches, User_Title stays unset and falls through to Case Else.
            If Not rs.EOF Then User_Title = rs("M_Habitus").Value
            ' M_Habitus codes 3, 6 and 11 map to member titles, and any other code becomes a
            ' single space. For example, 6 gives the site name followed by the word for member.
            Select Case User_Title
                Case 3
                    User_Title = "免费会员"
                Case 6
                    User_Title = "" & AppConst.SiteNameFW & "会员"
                Case 11
                    User_Title = "金牌供应商"
                Case Else
                    User_Title = " "
            End Select
            rs.Close()
            rs = Nothing
            ' Single-quoted attributes keep the markup inside the double-quoted JavaScript string.
            ' The _parent target makes the logout link load in the parent of the frame that
            ' includes this script.
            strsessionno = "欢迎您,<font color='#CC0000'>" & AppConst.CookieUserID & "</font> &nbsp;<a href='" & AppConst.SiteUrl & "/" & AppConst.UserPath & "/user_system_exit.aspx' target='_parent'><font color='#CC0000'>退出</font></a>"
            Response.Write("document.write(""" & strsessionno & """)")
        Else
            ' Unquoted attribute values avoid double quotes, which would end the document.write
            ' string.
            Response.Write("document.write(""欢迎您，请 <a href=" & AppConst.SiteURL & "/" & AppConst.UserPath & "/rega.aspx target=_parent>注册</a> 或 <a href=" & AppConst.SiteURL & "/" & AppConst.UserPath & "/login.aspx target=_parent>登录</a>！！"")")
        End If
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
