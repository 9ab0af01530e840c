Imports solteTec.DBMS

Public Class user_user_adv_sendsort : Inherits MemberLoginPage

    ''' <summary>
    ''' Only closes the shared DBMS connection, because this page opens no recordset.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
