Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls.HtmlControl
Imports System.Web.UI.HtmlControls
Imports System.Math
''' <summary>
''' Records a vote posted by the poll form. It rejects closed or expired polls and repeat voters,
''' increments the count of each chosen option, marks the poll as voted in a cookie and redirects to
''' showvote.aspx.
''' </summary>
Public Class Vote_votetou
    Inherits ChannelPage

    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim con
        ' The cookie holds pipe-delimited poll ids and starts as a single pipe, so every id ends
        ' up enclosed in pipes, e.g. |3|7|.
        If AppFun.IsNull(AppFun.GetCookie("cardnumber", Nothing)) Then
            Response.Cookies("cardnumber").Value = "|"
            Response.Cookies("cardnumber").Expires = Today.AddDays(365)
        End If
        con = DBMS.Execute("select kg,overtime from Asean_voteclass where id=" & CLng(Val(Request("classid"))), ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
        If con("kg").Value = 1 Then
            Response.Write("<script>alert('这个项目已经关闭了。');</script>")
            con.close()
            show()
        End If
        ' An overtime value starting with 0- means no deadline; otherwise a negative seconds
        ' difference from now means the deadline has passed.
        If Left(con("overtime").value, 2) <> "0-" Then
            If DateDiff("s", Now(), FormatDateTime(con("overtime").value, DateFormat.GeneralDate)) < 0 Then
                Response.Write("<script>alert('这个项目已经到截至日期了。');</script>")
                con.close()
                show()
            End If
        End If
        con.close()
        ' Searching for |7| rather than 7 keeps poll 17 from matching poll 7.
        If InStr(AppFun.GetCookie("cardnumber"), "|" & Request("classid") & "|") <> 0 Then
            Response.Write("<script>alert('这个项目你已经投过了。');</script>")
            show()
        End If
        If AppFun.IsNull(Request("voted")) Then
            Response.Write("<script>alert('请选择投票项目。');window.close()</script>")
            Response.End()
        End If
        ' Several checked options arrive as comma-joined ids, so each one gets its own increment,
        ' and IsNull(count, 0) lets a null count become 1.
        Dim rchuo() as string = Request("voted").Split(","c)
        Dim i as integer
        For i = 0 To rchuo.Length-1
            DBMS.ExecNonQuery("UPDATE Asean_votelist SET count=IsNull(count, 0) + 1 WHERE id=" & CLng(Val(rchuo(i))), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        Response.Cookies("cardnumber").Value = AppFun.IsNull(AppFun.GetCookie("cardnumber"), "|") & Request("classid") & "|"
        Response.Cookies("cardnumber").Expires = Today.AddDays(365)
        show()
    End Sub

    Sub show()
        ' Redirect with True ends the response, so code after each show() call does not run.
        Response.Redirect("showvote.aspx?classid=" & Request("classid"), True)
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
