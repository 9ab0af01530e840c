' Builds HTML fragments for site advertising from ADODB recordsets returned by DBMS.Execute.
' CreateAd reads a slot's size and capacity from its Asean_adclass row. It then lays that slot's
' currently active ads into a table of colnum columns and pads the rest with placeholder cells.
' CreateUserAd renders a single keyword ad in one of two layouts chosen by typeid. The three
' option builders turn lookup tables into <option> lists. Each method opens and closes its own
' recordsets, so no state is shared between calls.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class AppFun

    ''' <summary>
    ''' Convert.ToString turns Nothing or DBNull into an empty string, so a missing field gives an
    ''' empty attribute instead of an exception; the text is then HTML-encoded so it can sit inside
    ''' quoted attributes or element content.
    ''' </summary>
    Private Shared Function EncodeAdValue(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' 生成网站广告
    ''' </summary>
    ''' <param name="typeid">广告位ID</param>
    ''' <param name="colnum">广告列数</param>
    ''' <remarks>
    ''' 调用网站的表“asean_adclass”[广告位表]
    '''	S_w[广告位宽度]   width
    '''	S_H[广告位高度]	height
    '''	S_num[一次显示的广告个数]
    ''' </remarks>
    <PageTagAttribute("网站广告位通用函数")> _
    Public Shared Function CreateAd(ByVal typeid As Integer, ByVal colnum As Integer) As String
        Dim num, retStr, s_h, i, rs
        ' The value 1 is adOpenKeyset for the cursor and adLockReadOnly for the lock. A keyset
        ' cursor is what lets rs.RecordCount further down report the actual number of rows
        ' returned.
        Dim adcs As ADODB.CursorTypeEnum = 1
        Dim adls As ADODB.LockTypeEnum = 1
        Dim classRs As ADODB.Recordset = DBMS.Execute("SELECT * FROM Asean_adclass WHERE id=" & typeid, adcs, adls)
        Dim s_w, s_bl
        Dim sqlStr As String

        ' An unknown slot id returns Nothing, not an empty table.
        If classRs.EOF Then
            classRs.Close()
            Return Nothing
        End If
        s_w = classRs.Fields("S_w").Value
        s_h = classRs.Fields("S_H").Value
        num = classRs.Fields("S_num").Value
        classRs.Close()
        ' A zero or negative column count becomes 1, which keeps the Mod in the loop below from
        ' dividing by zero.
        colnum = IIf(colnum > 0, colnum, 1)
        ' TOP num caps the rows at the slot's capacity. Only enabled ads (A_unit=1) are kept, and
        ' only if today's date, formatted as style-102 text, falls between A_starttime and
        ' A_endtime. Newest ids come first.
        sqlStr = "select top " & num & " * from Asean_adlist where A_sortid=" & typeid & " and A_unit=1 and convert(varchar, getdate(), 102) between A_starttime and A_endtime order by id desc"
        rs = DBMS.Execute(sqlStr, adcs, adls)
        retStr = "<table width=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
        retStr &= vbNewLine & "<tr>"
        ' Emits at most num cells, one per ad. A name ending in "swf" becomes a Flash object;
        ' anything else becomes a linked image in the slot's width and height.
        For i = 1 To num
            If rs.eof Then Exit For
            retStr &= vbNewLine & "<td>"
            If Right(rs("A_pic").Value, 3) = "swf" Then
                retStr &= vbNewLine & "<object classid=""clsid:D27CDB6E-AE6D-11cf-96B8-444553540000"" codebase=""http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,29,0"" width=" & s_w & " height=" & s_h & ">"
                retStr &= vbNewLine & "<param name=""movie"" value=""/Ad/Systemad/" & EncodeAdValue(rs("A_pic").Value) & """>"
                retStr &= vbNewLine & "<param name=""quality"" value=""high"">"
                retStr &= vbNewLine & "<embed src=""/Ad/Systemad/" & EncodeAdValue(rs("A_pic").Value) & """ quality=""high"" pluginspage=""http://www.macromedia.com/go/getflashplayer"" type=""application/x-shockwave-flash"" width=""" & s_w & """ height=" & s_h & "></embed>"
                retStr &= vbNewLine & "</object>"
            Else
                retStr &= vbNewLine & "<a href=""" & EncodeAdValue(rs("A_website").Value) & """ target=""_blank"" title=""" & EncodeAdValue(rs("A_explain").Value) & """><img src=""/Ad/Systemad/" & EncodeAdValue(rs("A_pic").Value) & """ width=""" & s_w & """ height=""" & s_h & """ border=""0""></a>"
            End If
            retStr &= vbNewLine & "</td>"
            rs.MoveNext()
            ' Leaving here, before the row-break check, means a last ad that lands exactly on a
            ' column boundary leaves its row open. The check after the loop closes that row.
            If rs.EOF Then Exit For
            If i Mod colnum = 0 Then
                retStr &= vbNewLine & "    </tr>"
                retStr &= vbNewLine & "    <tr height=""5""></tr><tr>"
            End If
        Next
        ' Caps the column count at the slot capacity, then rounds num up to a whole number of
        ' rows. Example: num=5 and colnum=3 gives colnum=3, and num becomes 5+3-2=6.
        colnum = Math.Max(Math.Min(num, colnum), 1)
        If num Mod colnum > 0 Then
            num = num + colnum - (num Mod colnum)
        End If
        ' A row of real ads that ends on a column break is closed before the placeholder cells.
        If rs.RecordCount > 0 AndAlso rs.RecordCount < num AndAlso rs.RecordCount Mod colnum = 0 Then
            retStr &= vbNewLine & "    </tr>"
            retStr &= vbNewLine & "    <tr height=""5""></tr><tr>"
        End If
        ' Fills positions RecordCount+1 through num with placeholder images named after typeid.
        ' Example: 3 ads in a 3-column slot with num=6 give placeholders 4 to 6. A row break is
        ' written after the 6th.
        For i = rs.RecordCount + 1 To num
            retStr &= vbNewLine & "<td><a href=""/Ad/"" title=""广告位招租""><img src=""/Ad/free/" & typeid & ".gif"" width=""" & s_w & """ height=""" & s_h & """ border=""0""/></a></td>"
            If i Mod colnum = 0 Then
                retStr &= vbNewLine & "    </tr>"
                retStr &= vbNewLine & "    <tr height=""5""></tr><tr>"
            End If
        Next
        retStr &= vbNewLine & "</tr></table>"
        rs.close()
        rs = Nothing

        Return retStr
    End Function

    <PageTagAttribute("用户关键字广告", "info,products,company,shopping")> _
    Public Shared Function CreateUserAd(ByVal keyword As String, ByVal typeid As Integer, ByVal menuid As Integer, Optional ByVal width As Integer = -1, Optional ByVal height As Integer = -1) As String
        Dim rs
        Dim retStr, s_w As String
        Dim sqlStr As String

        ' Single quotes in the keyword are doubled to keep it inside the SQL string literal.
        ' typeid and menuid are integers, so they are concatenated directly.
        sqlStr = "select * from Asean_keywordad where keyword='" & Replace(keyword, "'", "''") & "' and typeid=" & typeid & " and menuid=" & menuid & " and unit=1"
        rs = DBMS.Execute(sqlStr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Without a matching enabled row the method returns Nothing.
        If rs.EOF Then
            rs.close()
            Return Nothing
        End If

        retStr = ""
        s_w = ""

        ' A typeid other than 1 or 2 matches no case, so retStr stays "" and that is what gets
        ' returned.
        Select Case typeid
            Case 1

                ' s_w collects both the width and height attributes. It is reused on the table,
                ' the cell and the image. Case 1 defaults to 776px by 100px.
                If width <= 0 Then
                    s_w &= " width='776px' "
                Else
                    s_w &= " width='" & width & "px' "
                End If
                If height > 0 Then
                    s_w &= " height='" & height & "px' "
                Else
                    s_w &= " height='100px' "
                End If

                retStr &= "<table " & s_w & " border='0' align='center' cellpadding='0' cellspacing='0'>"
                retStr &= vbNewLine & "<tr><td " & s_w & ">"
                If rs.eof Then
                    retStr &= vbNewLine & "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,29,0' " & s_w & ">"
                    retStr &= vbNewLine & "<param name='movie' value='" & AppConst.SiteUrl & "/images/Adv_banner.swf'>"
                    retStr &= vbNewLine & "<param name='quality' value='high'>"
                    retStr &= vbNewLine & "<embed src='" & AppConst.SiteUrl & "/images/Adv_banner.swf' quality='high' pluginspage='http://www.macromedia.com/go/getflashplayer' type='application/x-shockwave-flash' " & s_w & "></embed>"
                    retStr &= vbNewLine & "</object>"
                Else
                    retStr &= vbNewLine & "<a href='" & EncodeAdValue(rs("weburl").Value) & "' target='_blank'><img src='" & AppConst.SiteUrl & "/Ad/Info/" & EncodeAdValue(rs("pic").Value) & "' " & s_w & " border='0'></a>"
                End If

                ' A narrow second cell holds a fixed 16x80 image linking to the ad index page.
                retStr &= vbNewLine & "</td><td width='21'>"
                retStr &= vbNewLine & "<a href='" & AppConst.SiteUrl & "/ad/index.aspx'><img src='" & AppConst.SiteUrl & "/images/notes.jpg' width='16' height='80' border='0'></a></td>"
                retStr &= vbNewLine & "</tr>"
                retStr &= vbNewLine & "</table>"

            Case 2

                ' Case 2 defaults the width to 215px. A height attribute is written only when a
                ' positive height is passed.
                If width <= 0 Then
                    s_w &= " width='215px' "
                Else
                    s_w &= " width='" & width & "px' "
                End If
                If height > 0 Then
                    s_w &= " height='" & height & "px' "
                End If

                If rs.eof Then
                    retStr = ("<img src='" & AppConst.SiteUrl & "/images/rnoad.jpg' border=0>")
                Else
                    retStr = "<a href='" & EncodeAdValue(rs("weburl").Value) & "' target='_blank'><img src='" & AppConst.SiteUrl & "/Ad/Info/" & EncodeAdValue(rs("pic").Value) & "' " & s_w & " border='0'></a>"
                End If

        End Select

        rs.close()
        rs = Nothing
        Return retStr
    End Function
    <PageTagAttribute()> _
    Public Shared Function GetAdClassTypeOptions(Optional ByVal valueColumn As String = "name") As String
        Dim rs As ADODB.Recordset
        Dim retStr = ""

        ' Rows come in indexid order.
        rs = DBMS.Execute("select * from Asean_classadtype order by indexid", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        While Not rs.EOF
            ' valueColumn picks the column used for each option's value; the visible text is
            ' always the name column. An empty table yields "".
            retStr &= "<option value=""" & EncodeAdValue(rs.Fields(valueColumn).Value) & """>" & EncodeAdValue(rs.Fields("name").Value) & "</option>" & vbNewLine
            rs.MoveNext()
        End While
        rs.Close()


        Return retStr
    End Function
    '------------------------------------------
    'Asean_adtype[广告样式]
    Public Shared Function GetAdTypeOptions()
        Dim rs
        Dim retStr = ""
        ' Ad styles are listed with the newest id first. The id goes into the value unencoded.
        rs = DBMS.Execute("Select * from Asean_adtype order by id desc", 1, 1)
        While Not rs.eof
            retStr &= "<option value=""" & rs("id").Value & """>" & EncodeAdValue(rs("T_ad_typename").Value) & "</option>" & vbNewLine
            rs.movenext
        End While
        rs.close()
        rs = Nothing
        ' Assigning to the function name sets the return value. With no declared return type, the
        ' string is returned as Object.
        GetAdTypeOptions = retStr

    End Function
    '------------------------------------------
    'Asean_adclass[广告位]
    Public Shared Function GetAdClassOptions()
        Dim rs
        Dim retStr = ""
        ' Slots are ordered by S_typeid descending. Unlike the other builders, no line break is
        ' written between options.
        rs = DBMS.Execute("select * from Asean_adclass order by S_typeid desc", 1, 1)
        While Not rs.eof
            retStr &= "<option value=""" & rs("id").Value & """>" & EncodeAdValue(rs("S_sortname").Value) & "</option>"
            rs.movenext
        End While
        rs.close()
        rs = Nothing
        GetAdClassOptions = retStr

    End Function
End Class
