''' <summary>
''' Adds a new ad slot from posted form values, and only when the query string has action=add. The
''' add routine checks points, width, height and display count in that order. At the first value
''' that is not numeric, it writes a script that alerts and sends the browser back, then ends the
''' response. Otherwise it appends a row with AddNew, saves it with update and shows a success
''' alert. Page_Loaded only closes the DBMS connection, because this page keeps no recordset open.
''' </summary>
Public Class Admin_Admin_adv_siteadd
	Inherits AdminPurviewPage

	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Adv"
		End Get
	End Property

       Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
           Dim action
           action = Request.QueryString("action")
           If action = "add" Then
               [add]()
           End If
       End Sub

	Public Sub [add]()
		Dim Rs, S_jifeng, S_w, S_h, S_num
           ' The whole table is opened only so that AddNew can append a row; no existing row is
           ' read.
           Rs = DBMS.Execute("select * from Asean_adclass", 1, 2)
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
                   Else
                       If Not IsNumeric(S_num) Then
                           Response.Write("<script>alert('广告列表显示个数只能是数字！立即返回！');history.back();</script>")
                           Response.End()
                       End If
                   End If
               End If
           End If

           Rs.addnew()
           ' These fields come from Request, which searches the query string, form, cookies and
           ' server variables, and they are not checked like the numeric fields above.
           Rs("S_typeid").Value = Request("typeid")
           Rs("S_sortname").Value = Request("S_sortname")
           Rs("S_jifeng").Value = S_jifeng
           Rs("S_remark").Value = Request("S_remark")
           ' The rebate set here is the factor the list page multiplies into the cost when it
           ' approves an ad.
           Rs("S_rebate").Value = Request("S_rebate")
           Rs("S_w").Value = S_w
           Rs("S_H").Value = S_h
           Rs("S_num").Value = S_num
           Rs.update()
           Rs.close()

           Rs = Nothing
           AppFun.ShowAlertMessage("添加成功！")
       End Sub

	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub

End Class
