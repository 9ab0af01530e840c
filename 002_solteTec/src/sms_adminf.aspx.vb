''' <summary>
''' Lists and edits the current user's friends. A request with an id first deletes that friend row
''' or moves it to the group in ftype, and the result is kept in the session as a status message.
''' The page then opens the friends in group ftype, joined with member and company data, keeping
''' only rows with F_check=1, 15 to a page. Page_Loaded closes the recordset and the connection.
''' </summary>
Public Class SMS_adminf : Inherits MemberSmsPage

Protected rs As ADODB.Recordset
Protected msg, ftype
Const MaxPerPage = 15
Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
	Dim fid,cmd
    fid = Request("id")
    cmd = Request("cmd")
    ftype = AppFun.IsNull(Request("ftype"), 1)
    
    If fid <> "" Then
    	' With On Error Resume Next, any failure in the lookup, delete or update falls through to
    	' the Err check, which chooses between the failure and success messages.
    	On Error Resume Next
    	rs = DBMS.Execute("select * from Asean_MemberFriend where F_Userid='" & Replace(fid, "'", "''") & "' and F_Myuserid='" & Replace(CookieUserID, "'", "''") & "'", 2, 3)
    	If cmd = "del" Then
    		rs.Delete()
    		rs.Update()
    		rs.Close()
    	elseif cmd = "add" Then
    		rs("F_FriendClass").Value = ftype
    		rs.Update()
    		rs.Close()
    	End If
    	If Err.Number<>0 Then
    		Session("msg") = "<font color=#ff0000>操作失败</font>"
    	Else
    		Session("msg") = "<font color=#0000ff>操作成功</font>"
    	End If       
    End If
    
    ' The session message is shown once and then removed. With none set, a note that these
    ' operations cannot be undone is shown.
    If Session("msg") = "" Then msg = "提示：以上操作均不能恢复" Else msg = Session("msg")
    Session.Remove("msg")
    
    rs = DBMS.Execute("select M_userid,M_name,M_face,M_Province,M_city,M_old,M_sex,F_Userid ,C_name from Asean_MemberFriend,Asean_Member,Asean_Company where M_userid=C_userid and M_userid=F_Userid and F_Myuserid='" & Replace(CookieUserID, "'", "''") & "' and F_FriendClass=" & Val(ftype) & " and F_check=1", 2)
    ' Paging is set only when rows exist, because ADO raises an error when AbsolutePage is set on
    ' an empty recordset. For example, page 2 starts at the 16th friend.
    If Not rs.EOF Then
    	rs.PageSize = MaxPerPage
    	rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
    End If
End Sub

Protected Sub Page_Loaded()
	rs.Close()
	rs = Nothing
	DBMS.Close()
End Sub

End Class
