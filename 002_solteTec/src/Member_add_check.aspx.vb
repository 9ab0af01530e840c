Imports System.Web.UI

Public Class Admin_Member_add_check
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property
    ''' <summary>
    ''' Looks up the u query value in Asean_Member with single quotes doubled; no row alerts that
    ''' the name can be registered, a match alerts that it is taken, and both go back a page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        '检查用户名是否存在
        Dim userid, rs
        userid = Request.QueryString("u")
        rs = DBMS.Execute("select M_userid from Asean_Member where M_userid='" & Replace(userid, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rs.eof Then
            Response.Write("<script>alert('可以注册');history.go(-1);</script>")
        Else
            Response.Write("<script>alert('此用户名已被占用,请重新选择');history.go(-1);</script>")
        End If
        ' The recordset and shared connection are closed on every request.
        rs.close()
        rs = Nothing
        DBMS.Close()

    End Sub

End Class
