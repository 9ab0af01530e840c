Imports ADODB
Imports b2b.DBMS

Public Class user_User_work_mail
    Inherits MemberLoginPage
    Protected rse As Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing id becomes 0. The reid filter only returns a message addressed to the
        ' logged-in member.
        rse = DBMS.Execute("select * from Asean_worksbox where id=" & Val(AppFun.IsNull(Me.Request.QueryString("id"), 0)) & " and reid='" & AppConst.CookieUserID & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        ' This assumes Page_Load opened rse.
        rse.Close()
        rse = Nothing
        DBMS.Close()
    End Sub

End Class
