Imports b2base
#Region " 会员信息 "
Public Class Sitemb_Info_Detail
    Inherits SafePage
    Protected rsp As ADODB.Recordset
    Protected pageUrl As String
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sql
        Dim infoId As Long
        ' A missing or non-numeric id leaves infoId at 0.
        Long.TryParse(CStr(AppFun.IsNull(Me.Request("id"), 0)), infoId)
        ' Selects only the listed product fields for the one record whose id matches.
        sql = "select I_title,id,I_Pic,I_specification,I_userid,I_Explain,I_CountNumber,I_price,I_packageexplain from Asean_info where id=" & infoId.ToString()
        rsp = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        ' The site root plus the raw request path and query string.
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
