''' <summary>
''' Renders each friend-link row matching fixed filters (L_unit=1, L_tw=1, L_order=1) as an 88x31
''' image linked through /Include/url.aspx, and writes the result as a JavaScript document.write
''' call so another page can embed it with a script tag.
''' </summary>
Public Class Include_Pic_link
    Inherits ChannelPage
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim html = ""
        Dim rs
        Dim sql = "select * from Asean_friendlink where L_unit=1 and L_tw=1 and L_order=1"
        rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not rs.Eof
            ' VB treats the backslash as a literal character, so each \"" produces \" in the
            ' output, which is an escaped quote inside the double-quoted JavaScript string.
            html += "<a href=\""/Include/url.aspx?url=" & rs("L_Url").Value & "\"" target=\""_blank\"" title=\""" & rs("L_Name").Value & "\""><img src=\""../ad/userlink/" & rs("L_pic").Value & "\"" width=\""88\"" height=\""31\"" border=\""0\""></a>&nbsp;"
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
        Response.Write("document.write(""" & html & """)")
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
