' Deletes or audits classified ads picked by a comma-separated adid list. The action comes from
' the query string and adid from the form, and if either is missing the page alerts and ends.
' "del" deletes each row separately and removes its generated detail page. "audit" sets mark to 1
' for every valid id in one update, and both return to the referring page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB

Public Class Admin_Classad_del
		Inherits AdminPurviewPage

		Public Overrides ReadOnly Property PurviewLevel() As String
				Get
						Return "Classad"
				End Get
		End Property
		Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
				Dim adid, classPath, sql
				adid = Request.Form("adid")
				classPath = Request.QueryString("action")
				If AppFun.IsNull(adid) OrElse AppFun.IsNull(classPath) Then
						Response.Write("<script>alert('参数错误，关闭窗口！');window.close();</script>")
						Response.End()
				End If
				If classPath = "del" Then
						' Trimming spaces and outer commas turns ",3,5," into "3,5" before
						' splitting.
						adid = AppFun.IsNull(Request("adid"), "").Trim.Trim(",")
						If AppFun.IsNull(adid) Then Exit Sub
						Dim tempArray() As String = Split(adid, ",")
						Dim temp As String
						Dim tempId As Long
						For Each temp In tempArray
								' Parts that are not whole numbers are skipped, so "3,x,5" deletes
								' only 3 and 5.
								If Long.TryParse(temp.Trim(), tempId) Then
										sql = "delete from Asean_classad where adid=" & tempId
										DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
										MakeHtml.DeleteHtmlPage("Classad", "detail", temp, Nothing)
								End If
						Next
						' JavaScriptStringEncode keeps the referrer from breaking out of the
						' quoted script string.
						Response.Write("<script>alert('删除成功！');location='" + System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables("HTTP_REFERER")) + "'</script>")
				ElseIf classPath = "audit" Then
						'审核
						adid = AppFun.IsNull(Request("adid"), "").Trim.Trim(",")
						If AppFun.IsNull(adid) Then Exit Sub
						Dim idList As New List(Of String)
						Dim idValue As Long
						For Each idPart As String In Split(adid, ",")
								' Only parsed numbers are re-serialised, so "7, 9" becomes "in
								' (7,9)".
								If Long.TryParse(idPart.Trim(), idValue) Then idList.Add(idValue.ToString())
						Next
						' If no part parsed, nothing is updated and no message is written.
						If idList.Count = 0 Then Exit Sub
						sql = "update Asean_classad set mark=1 where adid in (" & String.Join(",", idList) & ")"
						DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
						Response.Write("<script>alert('审核成功！');location='" + System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables("HTTP_REFERER")) + "'</script>")
				Else
						AppFun.ShowAlertMessage("参数错误，关闭窗口！", Request.ServerVariables("HTTP_REFERER"), True)
				End If
		End Sub
		Protected Overloads Sub Page_Loaded()
				DBMS.Close()
		End Sub
End Class
