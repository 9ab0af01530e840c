Imports b2base
#Region " 展会 "
Public Class Sitemb_Expo
    Inherits SafePage
    Protected rsj As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Uname
        Uname = Me.Request.QueryString("userid")
        ' Doubles single quotes so the user id fits inside the quoted SQL literal.
        Uname = Replace(CStr(Uname), "'", "''")
        ' Returns all columns of this member's expos, newest id first.
        rsj = DBMS.Execute("select * from Asean_expo where userid='" & Uname & "' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    '----释放资源
    Protected Sub Page_Loaded()
        ' Closes the recordset before the connection.
        rsj.Close()
        rsj = Nothing
        DBMS.Close()
    End Sub
End Class
#End Region
