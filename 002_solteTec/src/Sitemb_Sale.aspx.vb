''' <summary>
''' Builds an HTML grid of one user's listings, three per row and eighteen per page, with each cell
''' showing a linked thumbnail, title and publish date. GetProductHtml runs the query, keeps the
''' recordset in the rsp field and returns the markup. Page_Loaded then closes that recordset and
''' the database connection, so it relies on GetProductHtml having set rsp first.
''' </summary>
Public Class Sitemb_Sale
    Inherits SafePage
    ''' <summary>
    ''' Shared between GetProductHtml, which opens it, and Page_Loaded, which closes it.
    ''' </summary>
    Protected rsp As ADODB.Recordset
    Protected Function GetProductHtml()
        Dim userid = Request.QueryString("userid")
        ' Single quotes in userid are doubled so it stays inside the SQL string literal, and rows
        ' come newest first; the keyset cursor supports the AbsolutePage and RecordCount calls
        ' below.
        rsp = DBMS.Execute("select I_title,id,I_smallpic,I_FbTime from Asean_info where I_Unit<>0 AND I_type=1 and I_userid='" & Replace(CStr(userid), "'", "''") & "' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim strHtml = vbTab & vbTab & vbTab & "<table style=""width:96%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strHtml &= vbCrLf & "      <tr>"
        strHtml &= vbCrLf & "        <td style=""height:10"" colspan=""3""></td>"
        strHtml &= vbCrLf & "      </tr>"
        strHtml &= vbCrLf & "      <tr>"
        strHtml &= vbCrLf & "        <td style=""width:32%"" valign=""center"" align=""center"">"
        If rsp.EOF Then
            strHtml &= vbCrLf & "<li>暂无相关信息!</li>"
        Else
            ' 18 items fill six rows of three cells.
            rsp.PageSize = 18
            rsp.AbsolutePage = AppFun.IsNull(Request("page"), 1)
            For i As Integer = 1 To rsp.PageSize
                If rsp.EOF Then Exit For
                strHtml &= vbCrLf & vbTab & vbTab & "<table style='background-color:#D9D9D9; height:100; width:100' border='0' align='center' cellpadding='2' cellspacing='1'>"
                strHtml &= vbCrLf & "          <tr>"
                strHtml &= vbCrLf & "            <td style='background-color:#FFFFFF'><div align='center'>"
                ' The same detail URL is used for both the thumbnail link and the title link.
                Dim Url = AppFun.GetDetailUrl(CInt(rsp.Fields("id").Value), Nothing, "Info_detail", False)
                ' Rows without a small picture get placeholder text instead of an image.
                If AppFun.IsNull(rsp.Fields("I_smallpic").Value) Then
                    strHtml &= vbCrLf & "                <font color='#666666'>无图</font>"
                Else
                    strHtml &= vbCrLf & "                <a href='" & Url & "'><img src='" & AppConst.SiteUrl & "/upload/info/" & System.Web.HttpUtility.HtmlAttributeEncode(Convert.ToString(rsp.Fields("I_smallpic").Value)) & "' width='80' height='80' border='0' /></a>"
                End If
                strHtml &= vbCrLf & "            </div></td>"
                strHtml &= vbCrLf & "          </tr>"
                strHtml &= vbCrLf & "        </table>"

                strHtml &= vbCrLf & vbTab & vbTab & "<table style='width:166' border='0' align='center' cellpadding='0' cellspacing='0'>"
                strHtml &= vbCrLf & "            <tr>"
                strHtml &= vbCrLf & "              <td style='height:22'><div align='center'><a href='" & Url & "'><font color='#666666'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rsp.Fields("I_title").Value)) & "</font></a></div></td>"
                strHtml &= vbCrLf & "            </tr>"
                strHtml &= vbCrLf & "            <tr>"
                strHtml &= vbCrLf & "              <td style='height:22'><div align='center'><font color='#999999'>" & String.Format("{0:yyyy年M月d日}", rsp.Fields("I_FbTime").Value) & "</font></div></td>"
                strHtml &= vbCrLf & "            </tr>"
                strHtml &= vbCrLf & "          </table>"
                rsp.MoveNext()
                ' Stopping here after the last record avoids opening an empty trailing cell.
                If rsp.EOF Then Exit For
                ' After items 3, 6, 9 and so on a new row starts; otherwise the next column opens,
                ' so i=4 continues the second row.
                If i Mod 3 = 0 Then
                    strHtml &= vbCrLf & "    </td></tr>"
                    strHtml &= vbCrLf & "    <tr><td style=""width:32%"" valign=""top"">"
                Else
                    strHtml &= vbCrLf & "    </td>"
                    strHtml &= vbCrLf & "    <td style=""width:32%"" valign=""top"">"
                End If
            Next
            ' Pads rows when the total is under three: a RecordCount of 1 adds cells for j=2 and
            ' j=3, and with 3 or more the loop does not run.
            For j As Integer = rsp.RecordCount + 1 To 3
                strHtml &= vbCrLf & "    </td><td style=""width:32%"" valign=""top"">"
            Next
        End If
        ' Closes the last cell, row and outer table in both the empty and the filled case.
        strHtml &= vbCrLf & "</td></tr></table>"
        Return strHtml
    End Function

    Protected Sub Page_Loaded()
        rsp.Close()
        rsp = Nothing
        DBMS.Close()
    End Sub
End Class
