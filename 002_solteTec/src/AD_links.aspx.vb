' Builds friendly-link HTML for a given link type: GetTextLinks lays out text links six per row,
' GetPicLinks lays out 88x31 image links five per row, and both HTML-encode each database value
' through EncodeField before inserting it.
Imports System.Web.HttpServerUtility
Public Class AD_links
  Inherits ChannelPage
  Public Function GetTextLinks(ByVal linkType As Integer) As String
    Dim Html
    Dim Rs
    ' Lists only rows with L_unit=1, L_tw=0 and L_order=0, while the picture list below selects
    ' L_tw=1 instead.
    Dim strSql = "select * from Asean_friendlink where L_unit=1 and L_tw=0 and L_type=" & linkType & " and L_order=0"
    Rs = dbms.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    Html = "<table width=""96%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
    Html = Html & "<tr>"

    Dim i = 1
    Do Until Rs.EOF

      Html = Html & "<td style=""line-height:180%"" class=""bottomline"">"
      Html = Html & "&nbsp;&nbsp;<nobr><a href=""" & EncodeField(Rs("L_Url").value) & """ target=""_blank"" title=""" & EncodeField(Rs("L_Name").value) & """>" & EncodeField(Rs("L_Name").value) & "</a>&nbsp;&nbsp;</nobr><br>"
      Html = Html & "</td>"
      ' i starts at 1 and is tested before it is incremented, so a row break follows the 6th, 12th
      ' and later cells.
      If (i Mod 6 = 0) Then
        Html = Html & "</tr>"
        Html = Html & "<tr>"
      End If
      Rs.MoveNext()
      i = i + 1
    Loop
    Html = Html & "</tr></table>"
    Rs.Close()
    Rs = Nothing
    Return Html
  End Function
  Public Function GetPicLinks(ByVal linkType As Integer) As String
    Dim Html
    Dim Rs
    Dim strSql = "select * from Asean_friendlink where L_tw=1 and L_unit=1 and L_type=" & linkType
    Rs = dbms.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    ' Returns only tr rows, so the caller must supply the enclosing table.
    Html = "<tr>"
    Dim i = 0
    Do Until Rs.EOF
      Html = Html & vbCrLf & "<td style='height:40; width:19%'>"
      Html = Html & vbCrLf & "<div align='center'><a href='" & EncodeField(Rs("L_url").value) & "' target='_blank'><img src='Userlink/" & EncodeField(Rs("L_pic").value) & "' alt='" & EncodeField(Rs("L_name").value) & "' width='88' height='31' border='0' /></a></div></td>"
      Rs.MoveNext()
      i = i + 1
      ' i is incremented before the test, and the EOF check stops a new row opening after the last
      ' link, so 5 links give one row and 6 links put the sixth in a second row.
      If (i Mod 5 = 0) AndAlso (Not Rs.EOF) Then
        Html = Html & vbCrLf & "</tr><tr>"
      End If
    Loop
    Rs.Close()
    Rs = Nothing
    Html = Html & vbCrLf & "</tr>"
    Return Html
  End Function
  Private Function EncodeField(ByVal value As Object) As String
    ' Concatenating with an empty string turns the field value into a string before it is encoded.
    Return System.Web.HttpUtility.HtmlEncode("" & value)
  End Function
  Protected Sub Page_Loaded()
    dbms.Close()
  End Sub
End Class
