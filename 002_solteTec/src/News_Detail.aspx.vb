Imports System
Imports System.Collections.specialized
Imports System.Web.UI.WebControls
Public Class Sitemb_News_Detail
	Inherits SafePage
	Protected rsp As ADODB.Recordset
	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		' Val reduces the id to a number, so only a numeric literal reaches the SQL: "12abc"
		' becomes 12 and non-numeric text becomes 0.
		Dim sqlstr = "select * from Asean_CoNews where id=" & Val(AppFun.IsNull(Request("id"), 0))
		rsp = DBMS.Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	End Sub
	Protected Sub Page_Loaded()
		rsp.Close()
		rsp = Nothing
		DBMS.Close()
	End Sub
End Class
