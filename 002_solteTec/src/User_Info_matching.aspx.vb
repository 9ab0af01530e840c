Imports adodb
Public Class user_User_Info_matching
    Inherits MemberLoginPage

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim id = Request.QueryString("ID")
        Dim rs, temp, [type], ys, keywords
        ' Val turns a missing or non-numeric ID into 0, so the query stays numeric; if no row
        ' matches, the page ends without writing anything.
        Rs = Execute("select I_keyword,I_type from Asean_info where ID=" & Val(ID))
        If Rs.EOF Then
            Rs.close
            Rs = nothing
            Exit Sub
        End If
        temp = Rs("I_keyword").Value
        [type] = Rs("I_type").Value
        Rs.close
        Rs = nothing
        ' A record of type 1 searches with I_type 2, and any other type searches with I_type 1.
        If [type] = 1 Then
            ys = 2
        Else
            ys = 1
        End If

        ' Keywords are stored comma-joined by the edit page, so "a,b,c" splits into three entries;
        ' each entry is URL-encoded before it goes into the search query string.
        keywords = Split(temp, ",")
        For i = 0 To UBound(keywords)
            Response.Redirect("../Info/search.aspx?keyword=" & Server.UrlEncode(keywords(i)) & "&I_type=" & ys & "")
        Next
    End Sub

End Class
