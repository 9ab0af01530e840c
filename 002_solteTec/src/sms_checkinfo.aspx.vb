''' <summary>
''' Handles friend-verification replies chosen by the action parameter. "yes" stores a type-1
''' message and adds a checked friend row. "no" stores a type-1 refusal message. "ook" adds the
''' friend row without a message. Friend rows are inserted only when the sender and recipient pair
''' has none, and each path that passes its checks sets one pending type-1 message to the current
''' user back to type 0. Page_Load then opens the current user's first remaining type-1 message and
''' also clears its type if it is the rejection notice. Page_Loaded closes that recordset and the
''' connection.
''' </summary>
Public Class SMS_checkinfo : Inherits MemberSmsPage

Protected srs As ADODB.Recordset
Protected f_id
Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim ac
    ac = Me.Request("action")
    
    If ac = "yes" Then addfriend()
    If ac = "no" Then exitfriend()
    If ac = "ook" Then ook()
    
    f_id = Me.Request.QueryString("id")
    
    ' This query runs after the action, so a message already reset by DeleteSystemMessage is no
    ' longer found here.
    srs = DBMS.Execute("select top 1 * from msg where recvnmb='" & Replace(CookieUserID, "'", "''") & "' and msgtype=1", 1, 2)
    ' AndAlso makes sure the message field is read only when a row exists.
    if not srs.EOF AndAlso srs.Fields("message").Value = "对方已拒绝你的验证！" then
        srs.Fields("msgtype").Value=0
        srs.Update()
    end if
End Sub

Sub addfriend()
    Dim rs
    ' Nothing is written unless sendnmb matches the cookie user, compared as strings.
    If CStr(Request("sendnmb")) <> CStr(CookieUserID) Then Exit Sub
   
    rs = DBMS.Execute("select * from msg", 1, 2)
    rs.addnew
    rs("sendnmb").Value = Request("sendnmb")
    rs("recvnmb").Value = Request("recvnmb")
    rs("message").Value = Request("saytext")
    rs("ifread").Value = 0
    rs("ifknow").Value = 0
    rs("msgtype").Value = 1
    rs.update
    rs.close
    
    DeleteSystemMessage()
    
  
    rs = DBMS.Execute("SELECT * from Asean_MemberFriend where F_Myuserid='" & Replace(Request("sendnmb"), "'", "''") & "' and F_Userid='" & Replace(Request("recvnmb"), "'", "''") & "'", 1, 3)

    ' An empty result means the pair has no friend row yet. A checked row is then added in the
    ' requested class; otherwise the user is told the number was already added and is sent back.
    if rs.eof or rs.bof then
    rs.addnew
    rs("F_Myuserid").Value=Request("sendnmb")
    rs("F_Userid").Value=Request("recvnmb")
    rs("F_FriendClass").Value=Request("F_friendclass")
    rs("F_check").Value=1
    rs.Update()
    Session("lcount")=4
    Response.Write("<script language=javascript>alert('添加成功!');window.close();</script>")
    else
     Response.Write("<script language='Javascript'>alert('你已经添加了这个号码');history.back(1)</script>")
    end if
    rs.close
    rs=nothing
End Sub

Sub exitfriend()
   
    Dim rs
   
    rs = DBMS.Execute("select * from msg", 1, 2)
    rs.addnew
    rs("sendnmb").Value = Request("sendnmb")
    rs("recvnmb").Value = Request("recvnmb")
    rs("message").Value = Request("eixttext")
    rs("ifread").Value = 0
    rs("ifknow").Value = 0
    rs("msgtype").Value = 1
    rs.update
    rs.close
    
    DeleteSystemMessage()
    Response.Write ("<script language=javascript>window.close();</script>")
End Sub

''' <summary>
''' Nothing is deleted here. The first type-1 message to the current user is set to type 0, so later
''' msgtype=1 queries, such as the one in Page_Load, skip it. When no such message exists, nothing
''' changes.
''' </summary>
Sub DeleteSystemMessage()
    Dim rs
    rs = DBMS.Execute("SELECT TOP 1 * FROM msg WHERE msgtype=1 AND recvnmb='" & Replace(CookieUserID, "'", "''") & "'", 1, 2)
    If Not rs.EOF Then
        rs("msgtype").Value = 0
        rs.Update()
    End If
    rs.close()
    rs = Nothing
End Sub


''' <summary>
''' Adds the same friend row as addfriend but writes no message, closes the window in both outcomes,
''' and resets the pending message only after frs is closed.
''' </summary>
Sub ook()
    If CStr(Request("sendnmb")) <> CStr(CookieUserID) Then Exit Sub
    Dim frs, sql
    sql = "SELECT * FROM Asean_MemberFriend WHERE F_Myuserid='" & Replace(Request("sendnmb"), "'", "''") & "' and F_Userid='" & Replace(Request("recvnmb"), "'", "''") & "'"
    frs = DBMS.Execute(sql, 1, 3)
    
    if frs.eof or frs.bof then
    frs.addnew
    frs("F_Myuserid").Value=Request("sendnmb")
    frs("F_Userid").Value=Request("recvnmb")
    frs("F_FriendClass").Value=Request("F_friendclass")
    frs("F_check").Value=1
    frs.Update()
    Session("lcount")=4
    Response.Write("<script language=javascript>alert('添加成功!');window.close();</script>")

    else
     Response.Write("<script language='Javascript'>alert('你已经添加了这个号码');window.close();</script>")
    end if
    
    frs.close
    frs=nothing
    DeleteSystemMessage()
End Sub


Protected Sub Page_Loaded()
	srs.Close()
	srs = Nothing
	DBMS.Close()
End Sub

End Class
