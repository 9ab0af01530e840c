Imports ADODB
Public Class Admin_Member_template_edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rs holds the template row that GetTempletInfo reads while the page renders. Page_Loaded
    ''' closes it.
    ''' </summary>
    Protected Rs As Recordset

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AppFun.DefendSQLAndHtml(Request.QueryString)
        AppFun.CheckAdminLogin("Ghtml", True)

        ' id defaults to 0, and 0 is reported as an invalid id.
        Dim id = AppFun.IsNull(Request("id"), 0)

        If id = 0 Then
            AppFun.ShowErrorMessage("ＩＤ不合法！")
        End If

        Select Case Request.Form("send")
            Case "ok"
                Dim T_templet, T_files, T_other, T_unit, T_pic, T_info
                T_templet = Request.Form("T_templet")
                T_files = Request.Form("T_files")
                T_other = Request.Form("T_other")
                T_unit = Request.Form("T_unit")
                T_pic = Request.Form("T_pic")
                T_info = Request.Form("T_info")

                ' On save, the row is reopened with arguments 2, 2, overwritten from the form, and
                ' updated. Then index.html is rewritten, so the file and the row carry the same
                ' T_info.
                Rs = DBMS.Execute("Select * from Asean_webtemplet where id=" & Val(id), 2, 2)
                Rs.Fields("T_templet").value = T_templet
                Rs.Fields("T_files").value = T_files
                Rs.Fields("T_other").value = T_other
                Rs.Fields("T_unit").value = T_unit
                Rs.Fields("T_pic").value = T_pic
                Rs.Fields("T_info").value = T_info
                Rs.Update()
                Rs.Close()
                Rs = Nothing

                Dim pathstr = Server.MapPath("~/Sitemb/" & T_files & "/index.html")
                AppFun.WriteTextFile(pathstr, T_info)

                AppFun.ShowAlertMessage("记录修改成功！", "Member_templetlist.aspx", True)
        End Select

        ' After any save, the row is loaded again with arguments 1, 1 for display. No row gives a
        ' not-found error.
        Rs = DBMS.Execute("SELECT * FROM Asean_webtemplet WHERE id=" & Val(id), 1, 1)
        If Rs.EOF Then
            AppFun.ShowErrorMessage("没有找到相应模板！")
        End If
    End Sub

    Protected Function GetTempletInfo() As String
        ' T_files picks the folder, so the path depends on the row's current value.
        Dim path = Server.MapPath("~/Sitemb/" & Rs.Fields("T_files").value & "/index.html")
        If System.IO.File.Exists(path) Then
            ' The file's text takes priority over T_info, so changes made to index.html directly
            ' show up. Encoding.Default is the system's default code page.
            Return System.IO.File.ReadAllText(path, System.Text.Encoding.Default)
        Else
            Return Rs.Fields("T_info").value
        End If
    End Function

    Protected Sub Page_Loaded()
        ' Rs must already be set here, by the load after the save block.
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
