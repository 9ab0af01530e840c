Imports b2base
#Region " 会员信息 "
''' <summary>
''' Builds an HTML grid of one member's classified ads for the page to emit through GetProductHtml,
''' then releases the recordset and connection in Page_Loaded.
''' </summary>
Public Class Sitemb_ClassAd
    Inherits SafePage
    ''' <summary>
    ''' Opened by GetProductHtml and closed by Page_Loaded, so GetProductHtml must run first or the
    ''' Close call has no recordset.
    ''' </summary>
    Protected rsp As ADODB.Recordset
    Protected Function GetProductHtml()
        Dim Uname
        Uname = Me.Request.QueryString("userid")
        ' Doubles each single quote so the id can sit inside the quoted literal of the query.
        Uname = Replace(CStr(Uname), "'", "''")
        ' A keyset cursor supports the paging properties and RecordCount used below; the newest
        ' ad, with the highest adid, comes first.
        rsp = DBMS.Execute("select title,adid,color,bgcolor1,text,money,type,username,pic,tel from Asean_classad where uid='" & Uname & "' order by adid desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim html
        ' The outer table has three 32% columns; the first cell opens here, and each ad closes its
        ' cell and opens the next.
        html = vbTab & vbTab & vbTab & "<table style=""width:96%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        html = html & vbCrLf & "      <tr>"
        html = html & vbCrLf & "        <td style=""height:10"" colspan=""3""></td>"
        html = html & vbCrLf & "      </tr>"
        html = html & vbCrLf & "      <tr>"
        html = html & vbCrLf & "        <td style=""width:32%"" valign=""center"" align=""center"">"

        Dim j
        If rsp.EOF Then
            ' With no ads, only this notice is placed in the first cell.
            html = html & vbCrLf & "<li>暂无相关信息!</li>"
        Else
            rsp.PageSize = 18
            ' The page number comes from the request's page value, with 1 as the fallback; for
            ' example, page 2 with 18 per page starts at the 19th ad.
            rsp.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
            For j = 1 To rsp.PageSize
                If rsp.EOF Then Exit For
                html = html & vbCrLf & vbTab & vbTab & "<table style='background-color:#D9D9D9; height:100; width:100' border='0' align='center' cellpadding='2' cellspacing='1'>"
                html = html & vbCrLf & "          <tr>"
                html = html & vbCrLf & "            <td style='background-color:#FFFFFF'><div align='center'>"
                ' An ad without a picture shows grey placeholder text and no link.
                If AppFun.IsNull(rsp.Fields("pic").Value) Then
                    html = html & vbCrLf & "                <font color='#666666'>无图</font>"
                Else
                    ' JtHtml chooses a static ClassAd_Detail_{adid}.html link over the dynamic
                    ' ClassAd_Detail.aspx?id= link.
                    If AppConst.JtHtml Then
                        html = html & vbCrLf & "                <a href='ClassAd_Detail_" & rsp.Fields("adid").Value & ".html'><img src='" & AppConst.SiteUrl & "/upload/classad/" & rsp.Fields("pic").Value & "' width='80' height='80' border='0' /></a>"
                    Else
                        html = html & vbCrLf & "                <a href='ClassAd_Detail.aspx?id=" & rsp.Fields("adid").Value & "'><img src='" & AppConst.SiteUrl & "/upload/classad/" & rsp.Fields("pic").Value & "' width='80' height='80' border='0' /></a>"
                    End If
                End If
                html = html & vbCrLf & "            </div></td>"
                html = html & vbCrLf & "          </tr>"
                html = html & vbCrLf & "        </table>"

                html = html & vbCrLf & vbTab & vbTab & "<table style='width:166' border='0' align='center' cellpadding='0' cellspacing='0'>"
                html = html & vbCrLf & "            <tr>"
                If AppConst.JtHtml Then
                    html = html & vbCrLf & "              <td style='height:22'><div align='center'><a href='ClassAd_Detail_" & rsp.Fields("adid").Value & ".html'><font color='#666666'>" & rsp.Fields("title").Value & "</font></a></div></td>"
                Else
                    html = html & vbCrLf & "              <td style='height:22'><div align='center'><a href='ClassAd_Detail.aspx?id=" & rsp.Fields("adid").Value & "'><font color='#666666'>" & rsp.Fields("title").Value & "</font></a></div></td>"
                End If
                html = html & vbCrLf & "            </tr>"
                html = html & vbCrLf & "          </table>"

                rsp.MoveNext()
                ' Stopping right after the move means no empty cell is opened after the last ad.
                If rsp.EOF Then Exit For
                ' After every third ad (j = 3, 6, ...) the row ends and a new one starts;
                ' otherwise the next cell opens in the same row.
                If j Mod 3 = 0 Then
                    html = html & vbCrLf & "    </td></tr>"
                    html = html & vbCrLf & "    <tr><td style=""width:32%"" valign=""top"">"
                Else
                    html = html & vbCrLf & "    </td>"
                    html = html & vbCrLf & "    <td style=""width:32%"" valign=""top"">"
                End If
            Next
            ' Pads with empty cells when the whole result has fewer than three ads: with
            ' RecordCount 1, j runs 2 to 3, so two cells are added to fill the row.
            For j = rsp.RecordCount + 1 To 3
                html = html & vbCrLf & "    </td><td style=""width:32%"" valign=""top"">"
            Next
        End If
        ' Closes whichever cell is still open, the row and the outer table.
        html = html & vbCrLf & "</td></tr></table>"

        Return html
    End Function
    '----释放资源
    Protected Sub Page_Loaded()
        ' The recordset is closed before the shared connection.
        rsp.Close()
        rsp = Nothing
        DBMS.Close()
    End Sub
End Class
#End Region
