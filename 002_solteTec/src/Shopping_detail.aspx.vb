Imports System
Public Class Sitemb_Shopping_Detail
    Inherits SafePage
    Protected rsp As ADODB.Recordset, pageUrl As String
    Public sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim sql
        ' Val turns a non-numeric id into 0, so the query always gets a number; only rows with
        ' P_safe=0 match.
        sql = "SELECT P_name,id,P_smallPic,P_pattern,p_userid,P_pic,P_Explain,P_from,P_price " & _
            "from Aldano_Productscn where id=" & Val(AppFun.IsNull(request("id"), 0)) & " and P_safe=0"
        rsp = DBMS.Execute(sql, 1, 1)
        ' The page URL is the site root followed by the raw request path and query.
        pageUrl = AppConst.SiteUrl & Request.RawUrl
    End sub
    Protected Sub Page_Loaded()
        ' Releases the product recordset before closing the DBMS connection.
        rsp.Close() : rsp = Nothing
        DBMS.Close()
    End Sub
End Class
