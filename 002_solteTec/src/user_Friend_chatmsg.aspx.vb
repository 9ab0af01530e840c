' Opens every message the current member sent or received, newest msg_id first, as the paged
' recordset Rs for the markup. Page_Loaded then closes Rs and the connection.
Imports System.Web.UI.WebControls
Imports ADODB


Public Class user_User_Friend_chatmsg
    Inherits MemberLoginPage
    Protected Rs As Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim [type]
        [type] = AppFun.IsNull(Request("type"), 0)

        Rs = DBMS.Execute("SELECT * FROM msg Where sendnmb='" & Replace(AppConst.CookieUserID, "'", "''") & "' OR recvnmb='" & Replace(AppConst.CookieUserID, "'", "''") & "'  Order By msg_id Desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            ' A missing page parameter defaults to page 1; the EOF test avoids setting
            ' AbsolutePage on an empty recordset.
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
    End Sub
    Protected Sub Page_Loaded()

        Rs.Close()
        Rs = Nothing

        DBMS.Close()
    End Sub

End Class
