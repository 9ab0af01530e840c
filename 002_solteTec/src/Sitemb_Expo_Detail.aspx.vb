Imports b2base
#Region " 会员信息 "
Public Class Sitemb_Expo_Detail
    Inherits SafePage
    Protected rsp As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sql
        Dim expoId As Long
        ' Non-numeric or missing ids become 0 through TryParse before they go into the query.
        Long.TryParse(CStr(AppFun.IsNull(Me.Request("id"), 0)), expoId)
        sql = "select * from Asean_expo where id=" & expoId.ToString()
        ' Reads at most the single expo row with this id.
        rsp = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    '----释放资源
    Protected Sub Page_Loaded()
        ' Closes the recordset, then the connection.
        rsp.Close()
        rsp = Nothing
        DBMS.Close()
    End Sub
End Class
#End Region
