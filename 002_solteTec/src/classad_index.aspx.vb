' Builds HTML fragments for the classified-ads index page from two tables. One is a category bar
' with one link per row of Asean_classadtype. The other is a directory that lists the top six
' approved ads for each category flagged for the index. Each nested class runs its own query,
' walks the recordset forward and joins the markup into a string; the page's two tag functions
' create a fresh instance per call and return that string. In the directory, the inner ad query
' depends on the outer recordset's current row, so it is rerun after each outer MoveNext.
Imports System.Web

Public Class classad_index
    Inherits TempletPage
    Public Class ClassListType
        Protected Rs As ADODB.Recordset
        ''' <summary>
        ''' Reads every category and returns one table row of links: an unfiltered link first, then
        ''' one link per category with its name URL-encoded in the query string, then a register
        ''' link under AppConst.UserPath.
        ''' </summary>
        Function GetListType() As String
            On Error GoTo 0
            rs = DBMS.Execute("select * from Asean_classadtype", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Dim sc As String, i
            sc = ""
            sc = sc + vbNewLine + "<table style=""width:100%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""height:27"" align=""center""><a href=""type." & IIf(AppConst.JtHtml, "html", "aspx") & """><font style=""font-size:14px"" color=""#0000BF"">全部</font></a></td>"

            If rs.EOF Then
                sc = sc + vbNewLine + "<p align='center'><font color='#FF0000'>暂无分类！</font></p>"
            End If
            i = 0
            Do While Not rs.eof
                sc = sc + vbNewLine + "<td style=""height:27"" align=""center""><a href=""type." & IIf(AppConst.JtHtml, "html", "aspx") & "?name=" & HttpContext.Current.Server.UrlEncode(CStr(rs("name").Value)) & """><font style=""font-size:14px"" color=""#0000BF"">" & rs("name").Value & "</font></a> </td>"

                i = i + 1
                ' After every 15th category cell a new row starts; with 30 categories the row
                ' breaks after the 15th and the 30th, so the register link lands alone in a third
                ' row.
                If i Mod 15 = 0 Then
                    sc = sc + vbNewLine + "</tr><tr>"
                End If
                rs.movenext()
            Loop
            sc = sc + vbNewLine + "<td style=""height:27"" colspan=""2"" align=""center""><b><a href=""../" + AppConst.UserPath + "/rega.aspx""><font style=""font-size:14px"" color=""#FF0000""><span class=""pad"">[注册]</span></font></a></b></td>"

            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "</table>"
            GetListType = sc
        End Function
    End Class

    Public Class ClassAdDir
        Protected Rs As ADODB.Recordset
        Protected Rs1 As ADODB.Recordset
        ''' <summary>
        ''' Reruns the ad query for the category at Rs's current row, closing the previous Rs1
        ''' first. It takes up to six ads with mark=1, ordered by money, shouye, ontop and adid, all
        ''' descending; single quotes in the name are doubled for the SQL literal.
        ''' </summary>
        Protected Sub InitClassAd()
            If Not Rs1 Is Nothing Then Rs1.Close() : Rs1 = Nothing
            Rs1 = DBMS.Execute("select top 6 * from Asean_classad where type ='" & Replace(rs("name").Value & "", "'", "''") & "' and mark=1 order by money desc,shouye desc,ontop desc,adid desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        End Sub

        Function GetClassAdDir() As String
            ' With Resume Next a failing statement is skipped and the markup keeps building from
            ' the next one.
            On Error Resume Next
            ' Only categories with indexshow='yes' are listed, in indexid order; each row also
            ' supplies the colors used for its cells.
            rs = DBMS.Execute("select * from Asean_classadtype where indexshow='yes' order by indexid", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Dim sc As String, j

            sc = ""
            ' The status-bar helpers defined here are called by each category cell's mouse
            ' handlers.
            sc = sc + vbNewLine + "<script type=""Text/JavaScript"" language=JavaScript>"
            sc = sc + vbNewLine + "function MM_displayStatusMsg(msgStr) { //v1.0"
            sc = sc + vbNewLine + "status=msgStr;"
            sc = sc + vbNewLine + "document.MM_returnValue = true;"
            sc = sc + vbNewLine + "}"
            sc = sc + vbNewLine + "function statusOut() {"
            sc = sc + vbNewLine + "self.status = '';"
            sc = sc + vbNewLine + "}"
            sc = sc + vbNewLine + "</script>"
            sc = sc + vbNewLine + "<table style=""width:100%"" border=""0"" cellspacing=""1"" cellpadding=""0"">"
            sc = sc + vbNewLine + "<tr style=""background-color:#FFFFFF"">"

            If rs.EOF Then
                sc = sc + vbNewLine + "<p align='center'><font color='#FF0000'>暂无分类！</font></p>"
            End If
            Do While Not rs.eof
                sc = sc + vbNewLine + "<td style=""background-color:" & rs("trcolor").Value & "; width:5; cursor: hand"" align=""center"" onmouseout=""statusOut();"" onmouseover=""MM_displayStatusMsg('键连至 " & rs("name").Value & "分类');return true;"" onclick=""window.open('type." & IIf(AppConst.JtHtml, "html", "aspx") & "?name=" & HttpContext.Current.Server.UrlEncode(CStr(rs("name").Value)) & "','_blank')""><font style=""font-size:14px"" color=""" & rs("titlecolor").Value & """>" & rs("name").Value & "</font></td>"

                sc = sc + vbNewLine + "<td>"
                sc = sc + vbNewLine + "<table style=""width:100%"" border=""0"" align=""center"" cellspacing=""4"">"
                sc = sc + vbNewLine + "<tr>"
                ' Must run after Rs is on this category's row and before Rs1 is read.
                InitClassAd()
                If rs1.EOF Then
                    sc = sc + vbNewLine + "<td style=""height:47; BORDER-RIGHT: " & rs("tdcolor").Value & " 1px dotted; BORDER-TOP: " & rs("tdcolor").Value & " 1px dotted; BORDER-LEFT: " & rs("tdcolor").Value & " 1px dotted; BORDER-BOTTOM: " & rs("tdcolor").Value & " 1px dotted"" align=""center""><font color='" & rs("titlecolor").Value & "'>" + "本分类中暂无信息！" + "</font></td>"
                End If
                j = 1
                Do While Not rs1.eof
                    sc = sc + vbNewLine + "<td align=""center"" style=""height:47; width:173; BORDER-RIGHT: " & rs("tdcolor").Value & " 1px dotted; BORDER-TOP: " & rs("tdcolor").Value & " 1px dotted; BORDER-LEFT: " & rs("tdcolor").Value & " 1px dotted; BORDER-BOTTOM: " & rs("tdcolor").Value & " 1px dotted"">"

                    sc = sc + vbNewLine + "<a href=""" & GetDetailUrl(rs1("adid").Value, "classad", Nothing, True) & """ target=""_blank"">"

                    sc = sc + vbNewLine + "<font style=""font-size:14px"" color=""" & rs("titlecolor").Value & """><b>" & HttpUtility.HtmlEncode(FixedLenText(rs1("title").Value, 20, "…") & "") & "</b></font>"

                    sc = sc + vbNewLine + "</a>"
                    sc = sc + vbNewLine + "<br>"
                    sc = sc + vbNewLine + "<font color=""" & rs("telcolor").Value & """>" & HttpUtility.HtmlEncode(rs1("tel").Value & "") & "</font>"
                    sc = sc + vbNewLine + "</td>"
                    rs1.movenext()
                    ' Rs1 has already advanced, so a row break follows every third ad only if more
                    ' ads remain: six ads give one break after the third and none after the sixth.
                    If j mod 3 = 0 And Not rs1.eof Then
                        sc = sc + vbNewLine + "</tr><tr>"
                    End If
                    j = j + 1
                Loop
                sc = sc + vbNewLine + "</tr>"
                sc = sc + vbNewLine + "</table>"
                sc = sc + vbNewLine + "</td>"
                sc = sc + vbNewLine + "</tr>"
                rs.movenext()
            Loop
            sc = sc + vbNewLine + "</table>"

            GetClassAdDir = sc
        End Function
    End Class

    <PageTag()> _
    Protected Function GetClassAdDir() As Object
        ' A new instance per call keeps its recordsets apart from other calls.
        Dim o As New ClassAdDir
        Return o.GetClassAdDir()
    End Function
    <PageTag()> _
    Protected Function GetListType() As Object
        Dim o As New ClassListType
        Return o.GetListType()
    End Function

End Class
