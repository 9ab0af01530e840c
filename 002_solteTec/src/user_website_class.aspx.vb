' The page lets a member of level 6 or higher edit site template settings. Page_Load joins the
' member's company row with the member row. If M_Habitus is below 6, it redirects to the system
' error page. On a posted "send" of "isok", Add writes the thirteen Iyn/IYN form fields onto the
' company row and fills c_mb with "page1" only when it is null. Add then emits a script that
' alerts and moves the browser to User_company_html.aspx. Page_Loaded closes rsc and the
' connection.
Imports System.DateTime
Public Class user_user_website_class
    Inherits MemberLoginPage
    Protected rsc As ADODB.Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The left join keeps the company row even when no member matches; M_Habitus then comes
        ' back empty.
        Dim sqlc As String = "select C_mb,C.id,Iyn_name01,Iyn_name02,Iyn_name03,Iyn_name04,Iyn_name05,Iyn_name06,Iyn_name07,Iyn_name08,Iyn_name09,Iyn_name10,IYN_bbs,IYN_shopname,IYN_c2c,M_Habitus,C_userid from Asean_Company C left join Asean_Member M on(C.c_userid=M.m_userid) where C.C_userid='"& Replace(AppConst.CookieUserID, "'", "''") &"'"
        rsc = DBMS.Execute(sqlc, 1, 1)
		' A level of 5 redirects; 6 or more goes on to the form handling.
		If rsc("M_Habitus").value<6 Then
			Response.Redirect("User_system_error.aspx?action=system")
		End If  
        If Me.Request.Form("send") = "isok" then
            call Add()
            ' rsc was read before the update, so it is closed and reopened with the same query to
            ' show the saved values.
            rsc.Close()
            rsc = DBMS.Execute(sqlc, 1, 1)
        End If 
    End Sub
    Sub Add
        Dim rs
        ' Cursor 2 with lock 3 makes the row writable; without AddNew, the fields below overwrite
        ' the current row, so a company row must already exist.
        rs=DBMS.Execute("select * from Asean_Company where C_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 2, 3)
            rs("Iyn_name01").Value=Me.Request.Form("Iyn_name01")
            rs("Iyn_name02").Value=Me.Request.Form("Iyn_name02")
            rs("Iyn_name03").Value=Me.Request.Form("Iyn_name03")
            rs("Iyn_name04").Value=Me.Request.Form("Iyn_name04")
            rs("Iyn_name05").Value=Me.Request.Form("Iyn_name05")
            rs("Iyn_name06").Value=Me.Request.Form("Iyn_name06")
            rs("Iyn_name07").Value=Me.Request.Form("Iyn_name07")
            rs("Iyn_name08").Value=Me.Request.Form("Iyn_name08")
            rs("Iyn_name09").Value=Me.Request.Form("Iyn_name09")
            rs("Iyn_name10").Value=Me.Request.Form("Iyn_name10")
            rs("IYN_bbs").Value=Me.Request.Form("IYN_bbs")
            rs("IYN_shopname").Value=Me.Request.Form("IYN_shopname")
            rs("IYN_c2c").Value=Me.Request.Form("IYN_c2c")
          ' Only an empty template gets the "page1" default, so a template already chosen is kept.
          if AppFun.IsNull(rs("c_mb").Value) Then
          	rs("c_mb").Value = "page1"
          	end if
        rs.UPDATE
        rs.close
        rs=nothing
        ' The alert and redirect run in the browser once the response arrives, not on the server.
        response.write("<script language=""javascript"">alert('网站模板修改成功!点击自动生成网站！');" & _
            "location.href='User_company_html.aspx'</script>")
    End Sub
    Protected Sub Page_Loaded
        rsc.Close()
        rsc = nothing
        DBMS.Close()
    End Sub
End Class
