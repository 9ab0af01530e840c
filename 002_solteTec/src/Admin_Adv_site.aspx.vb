' Lists every ad slot together with its ad type name, newest first. When action=del, the slot is
' deleted and the page redirects to itself, so the reload shows the list without the delete
' request. Rs stays open for rendering, and Page_Loaded closes it and the connection.
Imports System.Data.OleDb

Public Class Admin_Admin_Adv_site
	Inherits AdminPurviewPage

	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Adv"
		End Get
	End Property

       Protected Rs As ADODB.Recordset
       Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

           Dim action, id

           action = Request.QueryString("action")
           id = AppFun.IsNull(Request("id"), 0)

           If action = "del" Then
               DBMS.Execute("delete from Asean_adclass where id=" & Val(id), 1, 1)
               Response.Redirect("Admin_Adv_site.aspx")
           End If

           ' The left join keeps slots whose type id matches no type row. The t_id alias keeps the
           ' type id apart from the slot id.
           Rs = DBMS.Execute("select Asean_adclass.S_sortname,Asean_adclass.S_w,Asean_adclass.S_h,Asean_adclass.S_num,Asean_adclass.id,Asean_adclass.S_jifeng,Asean_adtype.T_ad_typename,Asean_adtype.id as t_id from Asean_adclass left join Asean_adtype on(Asean_adclass.S_typeid=Asean_adtype.id) order by Asean_adclass.id desc", 1, 1)
	End Sub

       Protected Sub Page_Loaded()
           Rs.Close()
           Rs = Nothing
           DBMS.Close()
       End Sub
End Class
