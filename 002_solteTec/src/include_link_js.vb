Imports ADODB
Public Class Include_link_js
    Inherits SafePage

    ''' <summary>
    ''' Builds an HTML block of friend links for the userid in the query string, converts it with
    ''' AppFun.ConvertHtmlToJS and writes the result to the response.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rs, userid, html, i
        userid = Trim(Request.QueryString("userid"))
        ' Doubling single quotes keeps the userid inside the SQL string literal; at most eight
        ' L_unit=1 rows are read, ordered by L_type descending.
        rs = DBMS.Execute("SELECT TOP 8 * FROM Asean_UserfriendLink WHERE L_unit=1 AND L_userid='" & Replace(userid, "'", "''") & "' ORDER BY L_type DESC", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Encoding happens after the query, so SQL gets the raw value and the apply links get the
        ' URL-encoded one.
        userid = Server.UrlEncode(userid)

        html = "<table style=""width:100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf
        html = html & "<tr>" & vbCrLf
        html = html & "<td style=""background-image:url(images/page1_14.jpg); height:28; width:88%"" valign=""bottom"" class=""font14"">　友情链接</td>" & vbCrLf
        html = html & "<td style=""background-image:url(images/page1_14.jpg); height:28; width:12%"" valign=""bottom""  align=""center"" class=""font14""><a href=""add_link.aspx?userid=" & userid & """>点击申请</a>　</td>" & vbCrLf
        html = html & "</tr></table>" & vbCrLf

        html = html & "<table width=""100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf
        html = html & "<tr>" & vbCrLf
        ' i starts at 1 and rises once per link, so it ends at links+1; the padding loop then
        ' fills the row to eight cells, e.g. 5 links leave i=6 and add apply cells 6 through 8.
        i = 1
        Do While Not rs.EOF
            i = i + 1
            ' A true L_type shows the L_logo image from the ad/userlink folder; otherwise the link
            ' title is shown as text.
            If AppFun.IsTrue(rs("L_type").Value) Then
                html = html & "<td><a href=""" & rs("L_Comment").Value & """ title=""" & rs("L_title").Value & """ target=""_blank""><img src=""../../ad/userlink/" & rs("L_logo").Value & """ border=""0"" class=""linkcss""></a></td>" & vbCrLf
            Else
                html = html & "<td align=""center""><a class=""linkcss"" href=""" & rs("L_Comment").Value & """ title=""" & rs("L_title").Value & """ target=""_blank"">" & rs("L_title").Value & "</a></td>" & vbCrLf
            End If
            rs.MoveNext()
        Loop

        For i = i To 8
            html = html & "<td><a class=""linkcss"" href=""add_link.aspx?userid=" & userid & """>点击申请</a></td>" & vbCrLf
        Next
        html = html & "</tr></table>" & vbCrLf

        rs.Close()
        rs = Nothing
        html = AppFun.ConvertHtmlToJS(html)
        Response.Write(html & vbCrLf)
    End Sub
End Class
