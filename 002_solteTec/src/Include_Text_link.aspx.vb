''' <summary>
''' Writes the same friend-link list as the picture version, but selects rows with L_tw=0 and
''' outputs each link as plain text named by L_Name, wrapped in a JavaScript document.write call.
''' </summary>
Public Class Include_Text_link
    Inherits BasePage
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim html = ""
        Dim rs
        Dim sql = "select * from Asean_friendlink where L_unit=1 and L_tw=0 and L_order=1"
        rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not rs.Eof
            ' Attributes use single quotes so the markup never closes the double-quoted
            ' document.write string.
            html += "<a href='/Include/url.aspx?url=" & rs("L_Url").Value & "' target='_blank'>" & rs("L_Name").Value & "</a>&nbsp;"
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
