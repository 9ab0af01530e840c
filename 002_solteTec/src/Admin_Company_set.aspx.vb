' Edits the recommendation categories (C_Unit) of one company. Page_Load loads the company's
' current C_Unit read-only, and TuiJianType uses it to mark the matching checkboxes. When
' action=up, up writes the submitted value, then answers with a script that shows an alert and
' returns to the list page.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB

Public Class Admin_Company_set
	Inherits AdminPurviewPage
	Protected rs
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			Return "Company"
		End Get
	End Property
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.rs = DBMS.Execute("select id,C_Unit from Asean_Company where id=" & CLng(Request("id")), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
		Dim action As Object = Request("action")
		' up runs after rs is loaded, so rs still holds the value from before the update.
		If action = "up" Then
			up()
		End If
	End Sub

	Public Function TuiJianType(ByVal tj)
		Dim C_Unit
		C_Unit = IsNull(rs("C_Unit").value, "")
		' Adding commas on both sides stops partial matches: for "1,11" the text becomes ",1,11,",
		' so tj 1 matches ",1," and tj 2 does not match.
		C_Unit = "," & C_Unit.Trim(",") & ","
		If C_Unit.IndexOf("," & tj & ",") >= 0 Then
			Return "checked"
		Else
			Return ""
		End If
	End Function
	Public Sub up()
		Dim C_Unit, id, tj
		C_Unit = Trim(Request("C_Unit"))
		tj = Request.Form("tj")
		id = Request.Form("page")
		' This local rs is opened with a pessimistic lock so it can be written; it hides the
		' field, which stays open for Page_Loaded.
		Dim rs As Object = DBMS.Execute("select C_Unit,id,c_tjtime,C_tjunit from Asean_Company where id=" & CLng(Request("id")), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
		rs("C_Unit").value = C_Unit
		' Saving resets C_tjunit to 0 and stamps C_tjtime with the current time.
		rs("C_tjunit").value = 0
		rs("C_tjtime").value = Date.Now
		rs.update()
		rs.Close()
		rs = Nothing
		Response.Write("<script language=javascript>" & vbCrLf)
		Response.Write("alert('企业属性设置成功！');" & vbCrLf)
		' id here holds the posted page number, which is passed back along with tj to
		' Company_list.
		Response.Write("location='Company_list.aspx?page=" & HttpUtility.UrlEncode(id & "") & "&tj=" & HttpUtility.UrlEncode(tj & "") & "';")
		Response.Write(vbCrLf & "</script>")
	End Sub

	Protected Sub Page_Loaded()
		rs.close()
		rs = Nothing
		DBMS.Close()
	End Sub
End Class
