Imports b2base
#Region " 会员信息 "
Public Class Sitemb_ClassAd_Detail
    Inherits SafePage
    Protected rsp As ADODB.Recordset
    Protected pageUrl As String
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim adId As Long
        ' A missing or non-numeric id leaves adId at 0, so only a number reaches the query.
        Long.TryParse(CStr(AppFun.IsNull(Me.Request("id"), 0)), adId)
        rsp = DBMS.Execute("select * from Asean_classad where adid=" & adId.ToString(), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rsp.EOF Then AppFun.ShowAlertMessage("分类信息代码无效！")
        ' The site root joined with the raw request path and query string.
        pageUrl = AppConst.SiteUrl & Me.Request.RawUrl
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
