' Returns a user ad as JavaScript: builds the ad HTML from the keyword, menuid, w and h query
' values with type 1, converts it to script output and writes it, and Page_Loaded closes the
' database.
Imports System.Web.HttpServerUtility
Public Class AD_Adv_banner
    Inherits BasePage

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strHtml = AppFun.CreateUserAd(Request("keyword"), 1, AppFun.IsNull(Request("menuid"), 0), AppFun.IsNull(Request("w"), -1), AppFun.IsNull(Request("h"), -1))
        strHtml = AppFun.ConvertHtmlToJS(strHtml)
        Response.Write(strHtml)
    End Sub

    Protected Sub Page_Loaded()
        dbms.Close()
    End Sub
End Class
