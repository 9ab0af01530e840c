Imports System
Imports System.Collections.specialized
Imports System.Web.UI.WebControls
Public Class Sitemb_News
	Inherits SafePage
	Protected rsj As ADODB.Recordset
	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim userid = Request.QueryString("userid")
		' The recordset stays open for the markup to read and is closed in Page_Loaded; quotes in
		' userid are doubled before it goes into the literal.
		rsj = DBMS.Execute("select * from Asean_CoNews where userid='" & Replace(userid, "'", "''") & "' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	End Sub
	Protected Sub Page_Loaded()
		rsj.Close()
		rsj = Nothing
		DBMS.Close()
	End Sub
End Class
