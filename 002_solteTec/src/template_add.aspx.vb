''' <summary>
''' Adds a site template for admins logged in with "Ghtml". On a post with send=ok, it inserts an
''' Asean_webtemplet row from the form fields. It then writes T_info to
''' Sitemb/&lt;T_files&gt;/index.html and asks, by script, whether to add another template or go to
''' the list. Page_Loaded closes the connection.
''' </summary>
Public Class Admin_Member_template_add
    Inherits System.Web.UI.Page

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The query string goes through DefendSQLAndHtml before the login check; the form fields
        ' read below are not passed to it.
        AppFun.DefendSQLAndHtml(Request.QueryString)
        AppFun.CheckAdminLogin("Ghtml", True)

        Select Case Request.Form("send")
            Case "ok"
                Dim T_templet, T_files, T_other, T_unit, T_pic, T_info, tRs
                T_templet = Request.Form("T_templet")
                T_files = Request.Form("T_files")
                T_other = Request.Form("T_other")
                T_unit = Request.Form("T_unit")
                T_pic = Request.Form("T_pic")
                T_info = Request.Form("T_info")

                ' The table is opened by name with arguments 2, 2, and addnew and update then
                ' insert one row.
                tRs = DBMS.Execute("Asean_webtemplet", 2, 2)
                tRs.addnew()
                tRs("T_templet").value = T_templet
                tRs("T_files").value = T_files
                tRs("T_other").value = T_other
                tRs("T_unit").value = T_unit
                tRs("T_pic").value = T_pic
                tRs("T_info").value = T_info
                tRs.update()
                tRs.close()
                tRs = Nothing

                ' A T_files of "blue" maps to ~/Sitemb/blue/index.html. The row is saved before
                ' the file is written, so a failed write still leaves the row.
                Dim pathstr = Server.MapPath("~/Sitemb/" & T_files & "/index.html")
                AppFun.WriteTextFile(pathstr, T_info)
                ' Confirming reloads this page for another entry. Cancelling goes to the template
                ' list.
                Response.Write("<script language=javascript>" & vbCrLf & "if (confirm('记录添加成功！\n继续添加吗？')){" & vbCrLf & "location='Member_template_add.aspx';" & vbCrLf & "}else{" & vbCrLf & "location='Member_templetlist.aspx';" & vbCrLf & "}</script>")
        End Select
    End Sub


    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
