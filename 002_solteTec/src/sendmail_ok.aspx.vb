Imports ADODB
Public Class Admin_Member_sendmail_ok
    Inherits AdminPurviewPage

    ''' <summary>
    ''' S_num holds the number of members mailed, for the page to show.
    ''' </summary>
    Protected S_num

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim groupid = Request.Form("groupid"), id = Replace(Request.Form("id"), " ", "")
        ' After spaces are removed, " 3, 8" becomes "3,8" and passes. Anything that isn't a comma
        ' list of digits becomes "0", so only id 0 is queried.
        If Not System.Text.RegularExpressions.Regex.IsMatch(id & "", "^\d+(,\d+)*$") Then id = "0"

        Dim tRs = DBMS.Execute("select id,M_name,M_Email,M_userid from Asean_Member where id in(" & id & ")", 1, 1)
        Dim n = 0
        Do Until tRs.Eof
            Dim M_name = "", M_Email = "", M_userid = ""
            M_Email = tRs("M_Email").value
            ' The template is read again for each recipient. A missing row or an empty title or
            ' body writes an error, closes both recordsets and ends the response.
            Dim webRs = DBMS.Execute("select T_email,T_emailtitle from Asean_sysindexmb", 1, 1)
            If webRs.eof OrElse AppFun.IsNull(webRs("T_emailtitle")) OrElse AppFun.IsNull(webRs("T_email")) Then
                Response.Write("读取邮件的模板出错")
                webRs.close()
                tRs.close()
                Response.End()
            Else
                M_name = webRs("T_emailtitle").value
                M_userid = webRs("T_email").value
            End If
            webRs.close()
            webRs = Nothing

            ' The template title is kept in M_name and its body in M_userid, so each member gets
            ' the same mail, not their own fields.
            AppFun.SendMail(M_Email, M_name, M_userid)
            tRs.MoveNext()
            ' n counts each member once SendMail has returned.
            n = n + 1
        Loop
        S_num = n
        tRs.close()
        tRs = Nothing
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
