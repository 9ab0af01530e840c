''' <summary>
''' Edits an existing ad slot. When action=add, the add routine first writes the posted values into
''' the row named by the form's id and then redirects to the slot list. Page_Load then loads the
''' slot named by the request id into eRs for the form. Only points, width and height are checked as
''' numeric here, while the display count is written as posted. Page_Loaded closes eRs and the
''' connection.
''' </summary>
Public Class Admin_Admin_adv_siteedit
	Inherits AdminPurviewPage

	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Adv"
		End Get
	End Property

	Protected eRs As ADODB.Recordset
       Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

           If Request.QueryString("action") = "add" Then
               [add]()
           End If
           ' This runs after any save, so eRs shows the stored values.
           eRs = DBMS.Execute("select * from Asean_adclass where id=" & Val(AppFun.IsNull(Request("id"), 0)), 1, 1)
       End Sub

       Public Sub [add]()
           Dim Rs, S_id, S_jifeng, S_w, S_h, S_num

           S_jifeng = Request.Form("S_jifeng")
           S_w = Request.Form("S_w")
           S_h = Request.Form("S_H")
           S_num = Request.Form("S_num")

           If Not IsNumeric(S_jifeng) Then
               Response.Write("<script>alert('所需积分只能是数字！立即返回！');history.back();</script>")
               Response.End()
           Else
               If Not IsNumeric(S_w) Then
                   Response.Write("<script>alert('广告宽度只能是数字！立即返回！');history.back();</script>")
                   Response.End()
               Else
                   If Not IsNumeric(S_h) Then
                       Response.Write("<script>alert('广告高度只能是数字！立即返回！');history.back();</script>")
                       Response.End()
                   End If
               End If
           End If

           ' The row to change comes from the posted id field, not from the query string.
           S_id = AppFun.IsNull(Request.Form("id"), 0)
           ' No AddNew is called, so the fields below overwrite the row this query finds.
           Rs = DBMS.Execute("select * from Asean_adclass where id=" & Val(S_id), 1, 2)

           Rs("S_typeid").Value = Request("typeid")
           Rs("S_sortname").Value = Request("S_sortname")
           Rs("S_jifeng").Value = S_jifeng
           Rs("S_remark").Value = Request("S_remark")
           Rs("S_rebate").Value = Request("S_rebate")
           Rs("S_w").Value = S_w
           Rs("S_H").Value = S_h
           Rs("S_num").Value = S_num
           Rs.update()
           Rs.close()

           Rs = Nothing

           AppFun.ShowAlertMessage("修改成功", "Admin_Adv_site.aspx", True)
       End Sub

       Protected Sub Page_Loaded()
           eRs.Close()
           eRs = Nothing
           DBMS.Close()
       End Sub

End Class
