Option Strict Off
Option Explicit On
''' <summary>
''' Builds the markup for the advertisements in one ad class and sends it back as a single
''' JavaScript document.write statement.
''' </summary>
Public Class AD_Ad
	Inherits BasePage
	
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim rs As Object
		Dim line As Object
			Dim adnum As Object
		Dim CLASSID As Object
		CLASSID = Request("typeid")
		line = ""
		' Val turns adnum into a number, so "3" asks for the newest three ads and non-numeric text
		' gives 0, which selects no rows.
		adnum = AppFun.IsNull(Request("adnum"), 1)
		' Only rows with A_unit=1 qualify, and today's date must fall between A_starttime and
		' A_endtime, compared as a yyyy.mm.dd string (style 102). Rows come newest id first.
		rs = DBMS.Execute("select top " & Val(adnum) & " * from Asean_adlist left join Asean_adclass on (Asean_adlist.A_sortid=Asean_adclass.id) where Asean_adclass.id=" & Val(CLASSID) & " and A_unit=1 and convert(varchar, getdate(), 102) between A_starttime and A_endtime order by Asean_adlist.id desc", 1, 1)
		
        ' Each row adds its own one-cell table plus a 5-pixel spacer row, and the result builds up
        ' in line.
        While (Not (rs.eof))
            line = line & "<table width=\""100%\"" border=\""0\"" cellpadding=\""0\"" cellspacing=\""0\"">"
            line = line & "<tr>"
            line = line & "<td>"
		' Right is case-sensitive here, so "ad.swf" gets Flash markup while "ad.SWF" falls through
		' to the image link.
		If Right(rs("A_pic").Value, 3) = "swf" Then
            line = line & "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,29,0' width=" & rs("S_W").Value & " height=" & rs("S_h").Value & ">"
            line = line & "<param name='movie' value='/Ad/Systemad/" & rs("A_pic").Value & "'>"
            line = line & "<param name='quality' value='high'>"
            line = line & "<embed src='/Ad/Systemad/" & rs("A_pic").Value & "' quality='high' pluginspage='http://www.macromedia.com/go/getflashplayer' type='application/x-shockwave-flash' width='" & rs("S_w").Value & "' height=" & rs("S_h").Value & "></embed>"
            line = line & "</object>"
        Else
            line = line & "<a href=" & rs("A_website").Value & " target='_blank' title=" & rs("A_explain").Value & "><img src='/Ad/Systemad/" & rs("A_pic").Value & "' width='" & rs("S_W").Value & "' height='" & rs("S_h").Value & "' border='0'></a>"
        End If
            line = line & "</td>"
            line = line & "</tr>"
            line = line & "<tr>"
            line = line & "<td height=\""5\""></td>"
            line = line & "</tr>"
            line = line & "</table>"
            rs.movenext()
        End While
			rs.close()
			rs = Nothing
			' Nothing is written until every row is read, so an empty result writes
			' document.write("").
			Response.Write("document.write (" & """" & line & """" & ");")
	End Sub
End Class
