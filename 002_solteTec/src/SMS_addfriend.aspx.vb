Imports System
Public Class SMS_addfriend
  Inherits MemberSmsPage 
  Protected u_id, f_id
  Public Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
    dim action = request("action")
    u_id = AppConst.CookieUserID : f_id = request.querystring("id")
  ' Either ID being empty, or the user's own ID matching the target, writes a script alert and
  ' ends the response, so addfriend never runs.
  if u_id = "" or f_id = "" then
    response.write("<script language='Javascript'>alert('未知错误！');history.back(1)</script>") : response.End()
  elseif u_id = f_id then
    response.write("<script language='Javascript'>alert('对不起，自己不能添加自己');window.close();</script>") : response.End()
  end if
    ' Only the "message" action inserts a row; any other action passes the checks and simply
    ' renders the page.
    if action = "message" then addfriend()
  end sub

 Public sub addfriend()
 dim rs, sql
 sql = "select * from msg" 
 ' The whole msg table is opened so AddNew can append one row, which Update then saves.
 rs = Dbms.execute(sql, 1, 2) : rs.addnew
 rs("sendnmb").Value = AppConst.CookieUserID
 rs("recvnmb").Value = request("recvnmb")     
 rs("message").Value = request("saytext")
 ' The new row starts with ifread and ifknow at 0 and msgtype 1.
 rs("ifread").Value = 0
 rs("ifknow").Value = 0
 rs("msgtype").Value = 1
 rs.update
 Response.Write("<script language=javascript>alert('验证信息发送成功，请等待对方的验证！');window.close();</script>")
 Response.end
 end sub

  ''' <summary>
  ''' Closes the shared Dbms connection after the page's work.
  ''' </summary>
  Protected Sub Page_Loaded()
    DBMS.Close()
  End Sub 
End Class
