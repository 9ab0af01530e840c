Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls.HtmlControl
Imports System.Web.UI.HtmlControls
Imports System.Math
''' <summary>
''' Renders one poll as JavaScript meant to be loaded by a script tag. It loads the poll, or the
''' newest one when no id is given, and builds an HTML form of its options. It then turns that
''' markup into script with AppFun.ConvertHtmlToJS and appends a submit function. That function
''' opens a popup named tou and posts the checked options, as voted, to votetou.aspx, while the
''' second button opens showvote.aspx. The suffix tzmid keeps form and function names distinct per
''' poll, so several polls can share one page.
''' </summary>
Public Class Vote_votedy
    Inherits SafePage

    Sub Page_Load(ByVal Sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim SiteUrl As Object = AppConst.SiteUrl & "/vote/"
        Dim classid, conn
        Dim rstitle, rstype
        Dim str As Object = ""
        Dim tzmid
        ' With id=7, tzmid becomes vote7, which names the form formvote7 and the function
        ' touvote7; without an id the suffix is plain vote.
        If AppFun.IsNull(Request("id")) Or Request("id") = "" Then
            conn = DBMS.Execute("select top 1 * from Asean_voteclass order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            tzmid = "vote"
        Else
            conn = DBMS.Execute("select * from Asean_voteclass where id=" & CLng(Val(Request("id"))), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            tzmid = "vote" & CLng(Val(Request("id")))
        End If
        ' When no poll matches, the output is a script line that prints a message, and the
        ' response stops there because the caller runs it as JavaScript.
        If conn.eof Then Response.Write("document.write (""没有该投票！"");") : Response.End()
        rstitle = conn("title").value
        ' The style column becomes every option's input type attribute and is also passed on to
        ' votetou.aspx.
        rstype = conn("style").value
        classid = conn("id").value
        conn.close()
        str = str & vbCrLf & "<form name='form" & tzmid & "' method='POST'>"
        str = str & vbCrLf & "<table border='0' width='100%' cellspacing='0' cellpadding='0'>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td width='100%' height='25'>"
        str = str & vbCrLf & "<p align='center'><b><span class='biaoti'>" & rstitle & "</span><b></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td width='100%'>"
        str = str & vbCrLf & "<div align='center'>"
        str = str & vbCrLf & "<center>"
        str = str & vbCrLf & "<table border='0' width='90%' cellspacing='0' cellpadding='0'>"
        ' The same recordset object is reopened for the option list once the poll row has been
        ' read and closed.
        conn.open("select * from Asean_votelist where class=" & classid)
        Do While Not conn.eof
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td width='100%' height='25'><label><input type='" & rstype & "' name='voted' value='" & conn("id").value & "' size='20'>　<span class=coment>" & conn("vote").value & "</span></label></td>"
            str = str & vbCrLf & "</tr>"
            conn.movenext()
        Loop
        conn.close()
        conn = Nothing
        str = str & vbCrLf & "</table>"
        str = str & vbCrLf & "</center>"
        str = str & vbCrLf & "</div>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td width='100%' valign='bottom' align='center' height='30'><input type='button' value='投票' name='B1' onclick='tou" & tzmid & "();'>&nbsp;&nbsp;<input type='button' value='查看' name='B1' onclick=window.open('" & SiteUrl & "showvote.aspx?classid=" & classid & "','','width=650,height=300,resizable=1,scrollbars=1');></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table></form>"
        ' Conversion comes before the function is appended because that function is already script
        ' and must not be wrapped again.
        str = AppFun.ConvertHtmlToJS(str)
        str = str & vbCrLf & "function tou" & tzmid & "(){"
        str = str & vbCrLf & "  window.open('about:blank','tou','width=650,height=300,resizable=1,scrollbars=1');"
        str = str & vbCrLf & "  form" & tzmid & ".action='" & SiteUrl & "votetou.aspx?classid=" & classid & "&style=" & rstype & "';"
        str = str & vbCrLf & "  form" & tzmid & ".target='tou';"
        str = str & vbCrLf & "  form" & tzmid & ".submit();"
        str = str & vbCrLf & "}"
        Response.Write(str)
    End Sub
End Class
