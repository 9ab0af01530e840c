''' <summary>
''' Opens two read-only recordsets on the msg table for the cookie user and keeps them in protected
''' fields: one with rows where ifread=1, and one with rows where msgtype=1. Page_Loaded closes both
''' recordsets and the DBMS connection.
''' </summary>
Public Class Include_refresh
    Inherits BasePage
    Protected rsmsg, srs
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        rsmsg = DBMS.Execute("select * from msg where recvnmb='" + Replace(AppConst.CookieUserID, "'", "''") + "' and ifread=1", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        srs = DBMS.Execute("select * from msg where recvnmb='" + Replace(AppConst.CookieUserID, "'", "''") + "' and msgtype=1", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    Protected Sub Page_Loaded()
        rsmsg.close()
        rsmsg = Nothing
        srs.Close()
        srs = Nothing
        DBMS.Close()
    End Sub
End Class
