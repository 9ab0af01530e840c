''' <summary>
''' Builds a category select list with an all-industries first option, then writes it out after
''' conversion by AppFun.ConvertHtmlToJS.
''' </summary>
Public Class Info_inc_sort
	Inherits SafePage

	Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim str
		str = "<select name=Dinfo id=Dinfo>"
		str = str & vbCrLf & "<option value='' selected>搜索所有行业...</option>"
		str = str & vbCrLf & AppFun.GetBigClassOptions(-1)
		str = str & vbCrLf & "</select>"
        Response.Write(AppFun.ConvertHtmlToJS(str))
    End Sub

End Class
