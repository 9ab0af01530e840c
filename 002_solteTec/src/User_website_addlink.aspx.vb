' After the member login check, a posted "send" of "isok" runs Add. Add first keeps one tally row
' per user in Asean_jifeng. It creates that row with a start time, an end time and the client
' address, or it adds one to D_num if the row exists. It then appends a friend-link row built from
' the form and the cookie user ID, and alerts that the link was added. Page_Loaded closes the
' connection.
Imports System.DateTime
Public Class user_user_website_addlink
    Inherits MemberLoginPage
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AppFun.CheckMemberLogin(6, True, True)
        If Me.Request.Form("send") = "isok" then
            call Add()
        End If   
    End Sub
    Sub Add
        Dim rs,rsk
        rs=DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") &"'", 1, 2)
        If rs.eof
          rs.addnew
          rs("D_userid").Value = AppConst.CookieUserID
          rs("D_starttime").Value = Now()
          ' This is the midnight that starts the next day: a post at 15:00 gets an end time of
          ' 00:00 the following day.
          rs("D_endtime").Value = Date.Today.AddDays(1)
          ' REMOTE_ADDR is the member's address.
          rs("D_ip").Value=Me.Request.ServerVariables("REMOTE_ADDR")
          rs.update 
          rs.close
          rs = nothing
        else
          ' A new row does not set D_num here, so its first value comes from what the table holds.
          rs("D_num").Value=rs("D_num").Value+1
          rs.update
          rs.close
          rs = nothing
        End If
        
        ' The source is a bare table name rather than a query; cursor 2 and lock 2 open it dynamic
        ' and pessimistic so a row can be added.
        rsk=DBMS.execute("Asean_Userfriendlink", 2, 2)
          rsk.Addnew
          rsk("L_title").Value=Me.Request.Form("L_title")
          rsk("L_type").Value=Me.Request.Form("L_type")
          rsk("L_logo").Value=Me.Request.Form("L_logo")
          rsk("L_comment").Value=Me.Request.Form("L_comment")
          rsk("L_unit").Value=Me.Request.Form("L_unit")
          rsk("L_userID").Value = AppConst.CookieUserID 
          rsk.Update
          rsk.Close
          rsk=nothing
  		call AppFun.ShowAlertMessage("友情链接添加成功!", "user_website_link.aspx", True)
  		
    	If Err.number <> 0 Then 
    		call AppFun.ShowErrorMessage("对不起！程序在写入图片库的过程中发生了错误！|请与管理员联系！|")
    	End If
  	
    End Sub
    Protected Sub Page_Loaded
        DBMS.Close()
    End Sub

End Class
