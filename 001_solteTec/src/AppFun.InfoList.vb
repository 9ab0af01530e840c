' Turns the newest listings from the SQL_info view into an HTML table fragment for a page tag.
' CreateInfo builds a SELECT from the flag, type and class filters, reads up to rowCount records
' and wraps each in its own cell. Each cell is either a one-line text entry or a picture with text
' beside or below it. EncodeInfoText HTML-encodes each database value placed in the markup.
Imports b2b.DBMS
Imports ADODB
Imports System.Web

Partial Public Class AppFun

    ''' <summary>
    ''' Returns the HTML as a string. columnCount must be nonzero, because the row-break test
    ''' divides by it. pictureStyle picks between the text layout and the picture layout.
    ''' </summary>
    <PageTag("商业机会自定义标签", "info")> Public Shared Function CreateInfo(ByVal pictureStyle As Boolean, Optional ByVal classes As String = Nothing, Optional ByVal rowCount As Integer = 10, Optional ByVal columnCount As Integer = 1, Optional ByVal textLength As Integer = 30, Optional ByVal intNavPic As Integer = 1, Optional ByVal isTuiJian As Boolean = False, Optional ByVal isHot As Boolean = False, Optional ByVal showDate As Boolean = False, Optional ByVal dateFmt As String = "M/d", Optional ByVal dateColor As String = "#999999", Optional ByVal picWidth As Integer = 130, Optional ByVal picHeight As Integer = 90, Optional ByVal infoType As InfoType = InfoType.所有, Optional ByVal textRight As Boolean = True, Optional ByVal TableCss As String = "", Optional ByVal TdCss As String = "") As Object
        Dim picPath = GetNavPicture(intNavPic)

        Dim rs, url, comurl, html, link
        ' I_unit 0 is always excluded. If both isTuiJian and isHot are set, the query accepts 2 or
        ' 3. If only one is set, it accepts just that value.
        Dim sql = "select TOP " & rowCount & " * from SQL_info where I_unit<>0 "
        If isTuiJian And isHot Then
            sql &= " and (I_unit=2 or I_unit=3) "
        ElseIf isTuiJian Then
            sql &= " and I_unit=2 "
        ElseIf isHot Then
            sql &= " and I_unit=3 "
        End If
        ' Type filtering applies only for positive values, so InfoType.所有 leaves every type in.
        If infoType > 0 Then sql &= " and I_type=" & infoType
        ' The class condition is appended before the ordering, so the TOP rows taken are the
        ' highest ids that pass every filter.
        sql &= GetInClassWhere(classes, "I_bigclassid", "I_smallclassid") & " order by id desc"
        rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Try
        html = "<table width=""100%"" border=0 cellspacing=0 cellpadding=0><tr>"
        ' The loop runs at most rowCount times and leaves early when the recordset runs out, so
        ' fewer rows give fewer cells.
        For i As Integer = 1 To rowCount

            If rs.eof Then Exit For
            ' comurl is only placed in the markup by the picture layout with textRight set.
            comurl = GetCompanyUrl(CInt(rs("M_Habitus").Value), rs("C_id").Value, rs("I_userid").Value, False)
            link = GetDetailUrl(rs("id").Value, "info", Nothing, True)
            ' I_type values 1 to 6 get a coloured bracket label. Any other value falls to the 其它
            ' label.
            If rs("I_type").Value = 1 Then
                url = "【供应】"
            ElseIf rs("I_type").Value = 2 Then
                url = "【<font color=#ff6633>求购</font>】"
            ElseIf rs("I_type").Value = 3 Then
                url = "【<font color=#ff3300>合作</font>】"
            ElseIf rs("I_type").Value = 4 Then
                url = "【<font color=#00cc00>代理</font>】"
            ElseIf rs("I_type").Value = 5 Then
                url = "【<font color=#0033ff>库存</font>】"
            ElseIf rs("I_type").Value = 6 Then
                url = "【<font color=#6600ff>加工</font>】"
            Else
                url = "【其它】"
            End If

            html &= vbCrLf & "<td>"
            ' The text layout shows the label, the title cut to textLength, and an optional date.
            ' The picture layout shows an image plus text.
            If Not pictureStyle Then
                '正文
                html &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                html &= "<tr>"

                html &= "<td  class=" & TdCss & ">" & picPath & "" & url & "<A href=" & link & " target=_blank title='" & EncodeInfoText(rs("I_title").Value) & "'>" & CovtTitle(EncodeInfoText(FixedLenText(rs("I_title").Value, textLength, "…"))) & "</A></td>"
                If showDate Then
                    ' The format is spliced into a composite format item. With dateFmt "M/d", a
                    ' I_fbtime of the 5th of March gives "3/5".
                    Dim dateStr = String.Format("{0:" & dateFmt & "}", rs("I_fbtime").Value)

                    html &= "<td  class=" & TdCss & "><div align=""right""><font color=" & dateColor & ">" & dateStr & "</font></div></td>"
                End If
                html &= "</tr></table>"
            Else
                ' The image cell is 10 pixels wider and taller than the image. A 130 by 90 picture
                ' gets a 140 by 100 cell.
                Dim width As Integer = picWidth + 10
                Dim height As Integer = picHeight + 10
                html &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                html &= "<tr>"
                ' A null I_smallpic falls back to the skin's NoLogo.gif, so every record still
                ' shows an image.
                If IsNull(rs("I_smallpic").Value) Then
                    html &= "<td align='center' width=" & width & " height=" & height & "><div align=""center""><a href=" & link & " target=_blank><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/NoLogo.gif"" width=" & picWidth & " height=" & picHeight & " border=""0""></a></div></td>"
                Else
                    html &= "<td align='center' width=" & width & " height=" & height & "><div align=""center""><a href=" & link & " target=_blank><img src=""" & AppConst.SiteUrl & "/upload/info/" & EncodeInfoText(rs("I_smallpic").Value) & """ width=" & picWidth & " height=" & picHeight & " border=""0"" class=""Pic1""></a></div></td>"
                End If
                ' When textRight is off, the title moves to a new row under the image and the
                ' company, contact and phone lines are left out.
                If Not textRight Then
                    html &= "</tr><tr>"
                End If
                '右边的描述
                html &= "<td><table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"">"
                html &= "<tr>"
                If Not textRight Then
                    html &= "<td  class=" & TdCss & "><a href=" & link & " target=_blank>" & EncodeInfoText(FixedLenText(rs("I_title").Value, textLength, "…")) & "</a></td>"
                Else
                    html &= "<td  class=" & TdCss & "><a href=" & link & " target=_blank><span class=font14b>" & EncodeInfoText(FixedLenText(rs("I_title").Value, textLength, "…")) & "</span></a></td>"
                End If
                html &= "</tr>"
                If textRight Then
                    html &= "<tr>"
                    html &= "<td  class=" & TdCss & "><a href=" & comurl & " target=_blank>" & EncodeInfoText(rs("C_name").Value) & "</a></td>"
                    html &= "</tr>"
                    html &= "<tr>"
                    html &= "<td  class=" & TdCss & ">联系人：" & EncodeInfoText(rs("C_ceo").Value) & "</td>"
                    html &= "</tr>"
                    html &= "<tr>"
                    html &= "<td  class=" & TdCss & ">Tel：" & EncodeInfoText(rs("M_Tel").Value) & "</td>"
                    html &= "</tr>"
                End If
                html &= "</table></td>"

                html &= "</tr>"
                html &= "</table>"
            End If
            ' The cursor advances before the column check, so the EOF test below sees whether
            ' another record follows.
            rs.movenext()
            html &= vbCrLf & "</td>"
            ' With columnCount 2 and five records, new rows start after cells 2 and 4, and the
            ' last row holds one cell.
            If i Mod columnCount = 0 AndAlso Not rs.EOF Then html &= vbCrLf & "</tr><tr>"
        Next
        html &= vbCrLf & "</tr></table>"
        Return html
        Finally
            ' The recordset is closed even when building the markup throws.
            rs.Close()
        End Try
    End Function

    Private Shared Function EncodeInfoText(ByVal value As Object) As String
        ' Convert.ToString turns Nothing and DBNull into an empty string, so null fields render as
        ' blank text.
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

End Class
