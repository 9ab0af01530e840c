Imports solteTec.DBMS
Imports solteTec.AppFun
Imports solteTec.AppConst
Public Class SMS_main
    Inherits solteTec.MemberSmsPage
    ''' <summary>
    ''' Filled by Page_Load with the company row joined to its member row for the cookie user, and
    ''' left open so the page can read it.
    ''' </summary>
    Protected rs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Session("refresh") = True ' 2005-2-28 运行session("refresh")频繁刷新
        ' Single quotes in the cookie user id are doubled, so ab'c becomes 'ab''c' and stays one
        ' SQL string literal.
        Dim Sql = "select C.C_mb,C.id,M.M_Habitus from Asean_Company C left join Asean_Member M on(M.M_Userid=C.C_userid) where C.C_userid='" & Replace(CookieUserID, "'", "''") & "'"
        rs = Execute(Sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        Close()
    End Sub
End Class
