' Merges ad categories: when the form posts action "ok", every ad whose type equals cata_1 is
' moved to cata_2. If checkbox equals "checkbox", the cata_1 row is then deleted from the type
' table. A cata_1 of "0", or a target equal to the source, only shows an alert and stops.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Admin_Classad_fixtype : Inherits AdminPurviewPage
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Classad"
		End Get
	End Property
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim action, cata_1, cata_2, checkbox
		action = Trim(Request.Form("action"))
		cata_1 = Trim(Request.Form("cata_1"))
		cata_2 = Trim(Request.Form("cata_2"))
		checkbox = Trim(Request.Form("checkbox"))
		If action = "ok" Then
			If cata_1 = "0" Then
				Response.Write("<Script Language='Javascript'>")
				Response.Write("alert('请选择您要操作的分类!');")
				Response.Write("</Script>")
				Exit Sub
			Else
				If cata_1 = cata_2 Then
					Response.Write("<Script Language='Javascript'>")
					Response.Write("alert('要操作的分类不能相同，请重新操作！');")
					Response.Write("</Script>")
					Exit Sub
				Else
					' Single quotes are doubled so names like a'b become a''b, and ads are retyped
					' before the old category row is removed.
					ExecNonQuery("update Asean_classad set type='" & Replace(cata_2, "'", "''") & "' where type='" & Replace(cata_1, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
					If checkbox = "checkbox" Then
						ExecNonQuery("delete from Asean_classadtype where name='" & Replace(cata_1, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
					End If
					' The success alert is followed by a script redirect to the list.
					Response.Write("<script language=javascript>" & vbCrLf & "alert('栏目合并成功！');" & vbCrLf & "location='Classad_list.aspx';" & vbCrLf & "</script>")
				End If
			End If
		End If
	End Sub
	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub
End Class
