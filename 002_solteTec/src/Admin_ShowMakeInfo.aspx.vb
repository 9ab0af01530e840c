' Writes MakeHtml's generation status, plus a script that disables btnCancel whenever MakeHtml
' reports it is not busy.
Imports System.Web.UI

Class Admin_ShowMakeInfo
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim info As String = MakeHtml.GetMakeInfo()
        If MakeHtml.IsBusy = False Then info &= "<script type='text/javascript'>document.all.btnCancel.disabled=true;</script>"
        Response.Write(info)
    End Sub


End Class
