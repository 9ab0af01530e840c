Imports System.Web

Partial Public Class AppFun

    ''' <summary>
    ''' This builds a grid of big classes, columnNum per row. Each entry shows a list link, its info
    ''' count and, optionally, links to its small classes.
    ''' </summary>
    <PageTag("分类导航-商业机会", "info")> _
    Public Shared Function CreateInfoClass(ByVal infoType As InfoType, Optional ByVal bigclassnum As Integer = 40, Optional ByVal columnNum As Integer = 2, _
                                              Optional ByVal ShowSmallclassNum As Boolean = True, Optional ByVal smallclassnum As Integer = 10, _
                                              Optional ByVal CssOne As String = "", Optional ByVal CssTwo As String = "") As String
        Dim infoStr_TypeWhere As Object, infoStr_Where As Object
        Dim infoTypeArg As Object
        Dim strReturn As String = "<table width=""98%"" border=""0"" cellspacing=""2"" cellpadding=""2"" align=center><tr> "
        Dim foxBig As ADODB.Recordset, smallclass As Object
        Dim smallclassCount, smallclassi As Integer
        ' At most bigclassnum big classes are read, ordered by PBC_reorder and then newest id.
        foxBig = DBMS.Execute("select top " & bigclassnum & " * from Asean_BigClass order By PBC_reorder Asc,id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        smallclassi = 0
        ' The keyset cursor supplies RecordCount. The count is used below so that no row break
        ' follows the last class.
        smallclassCount = foxBig.RecordCount
        ' A type of zero or below passes Nothing to the URL builders, so their links carry no
        ' type.
        If infoType > 0 Then infoTypeArg = CInt(infoType) Else infoTypeArg = Nothing
        While foxBig.EOF = False
            smallclassi = smallclassi + 1
            ' One count query runs for each big class. It leaves out infos whose I_unit is 0 and,
            ' when infoType is positive, adds a filter on I_type.
            infoStr_Where = "select count(*) from Asean_info where I_unit<>0 and I_BigClassId=" & foxBig.Fields("id").Value
            If infoType > 0 Then infoStr_Where = infoStr_Where & " and I_type=" & CInt(infoType)


            ' When InfoDQTime is False, only infos whose I_JzTime has not passed yet are counted.
            If AppConst.InfoDQTime = False Then    '不开启过期显示,加判断条件
                infoStr_Where = infoStr_Where & " and I_JzTime>=GetDate() "
            End If

            infoStr_TypeWhere = DBMS.ExecScalar(infoStr_Where)
            ' The count is shown in grey parentheses after the class name. The class name goes
            ' into the HTML as stored.
            strReturn = strReturn & "<td valign=top><img src=""" & AppConst.SiteUrl & "/images/dot.gif""><a href=""" & GetListUrl(foxBig.Fields("id").Value, "info", Nothing, Nothing, infoTypeArg) & """ target=""_blank"" class=""" & CssOne & """> " & foxBig.Fields("PBC_name").Value & "</a></strong><font color=#cccccc>(" & infoStr_TypeWhere & ")</font><br>"
            If ShowSmallclassNum = True Then '并显示小类
                ' Up to smallclassnum small classes of this big class are listed, in PSC_reorder
                ' order. Each one links through GetSortUrl with the same type argument.
                smallclass = DBMS.Execute("select top " & smallclassnum & " *  from Asean_SmallClass where PSC_bigid=" & foxBig.Fields("id").Value & " order by  PSC_reorder Asc,id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                While Not smallclass.eof
                    strReturn = strReturn & "<nobr><a href=""" & GetSortUrl(foxBig.Fields("id").Value, smallclass("id").Value, "info", Nothing, Nothing, infoTypeArg) & """><span class=""" & CssTwo & """>" & smallclass("PSC_name").Value & "</span></a> &nbsp; </nobr>"
                    smallclass.movenext()
                End While
                smallclass.close()
            End If
            strReturn = strReturn & "</td>"
            ' Every cell except the last in a row gets a spacer. With columnNum 2, classes 1, 3, 5
            ' get a spacer, and classes 2, 4 end the row. A columnNum of 0 makes Mod throw.
            If Not smallclassi Mod columnNum = 0 Then strReturn = strReturn & "<td width=10></td>" 'concol 列数,最多为初始化时总列数
            ' The row is not broken after the final class, which avoids an empty trailing row.
            If smallclassi Mod columnNum = 0 And smallclassCount <> smallclassi Then strReturn = strReturn & "</tr><tr>" '每行最后一列时，换行
            foxBig.MoveNext()
        End While
        foxBig.Close()
        strReturn = strReturn & "</tr>"
        strReturn = strReturn & "</table>"
        Return strReturn
    End Function


    <PageTag("获取推荐商机信息列表", "info")>
    Public Shared Function CreateInfoTuiJian(Optional ByVal classes As String = Nothing, Optional ByVal P_num As Integer = 20, Optional ByVal P_line As Integer = 2)
        Dim innum, rs, rsU, userid As Object
        Dim SqlU As Object
        ' Only infos with I_unit=3 are listed, newest I_tjtime first. The left join brings in the
        ' poster's company id and name, which are null when no company matches I_userid.
        SqlU = "SELECT TOP " & P_num & " Asean_info.*,Asean_Company.id as c_id,c_name FROM Asean_info LEFT JOIN Asean_Company on (Asean_info.I_userid=Asean_Company.C_userid)"
        SqlU = SqlU & " WHERE I_unit=3" & GetInClassWhere(classes, "I_bigclassid", "I_smallclassid")
        SqlU = SqlU & " order by Asean_info.I_tjtime desc"

        rsU = DBMS.Execute(SqlU, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        innum = 1
        ' In this method rs holds the HTML being built, and rsU is the recordset.
        rs = "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0""><tr>"
        While Not rsU.eof
            rs = rs & "<td height=""90"">"
            rs = rs & "<table width=""100%""  border=""0"" cellpadding=""0"" cellspacing=""0""><tr>"
            rs = rs & "<td width=""28%""><table width=""110"" height=""110"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            rs = rs & "<tr><td><TABLE border=0 align=""center"" cellPadding=""0"" cellSpacing=1 bgColor=#999999>"
            rs = rs & "<TR><TD noWrap align=middle width=100 bgColor=#ffffff height=100><div align=""center"">"
            ' A null I_smallpic shows a no-picture label. Otherwise the thumbnail from upload/info
            ' links to the detail page.
            If IsNull(rsU("I_smallpic").Value) = True Then
                rs = rs & "<FONT color=#666666>无图</FONT>"
            Else
                rs = rs & "<a href=""" & GetDetailUrl(rsU("id").Value, "info", Nothing, True) & """><img src=""" & AppConst.SiteUrl & "/upload/info/" & rsU("I_smallpic").Value & """ border=0></a>"
            End If
            rs = rs & "</div></TD></TR></TABLE></td></tr></table></td><td width=""75%"" align=""left"">"
            rs = rs & "<a href=""" & GetDetailUrl(rsU("id").Value, "info", Nothing, True) & """ style=""font:14px;font-weight: bold;"">" & rsU("I_title").Value & ""
            ' The "(图)" marker is added only when the picture value is both non-null and
            ' non-empty.
            If IsNull(rsU("I_smallpic").Value) = False AndAlso rsU("I_smallpic").Value <> "" Then rs = rs & "(图)"
            rs = rs & "</a><br>"
            userid = rsU("I_userid").Value
            ' The company link costs one habitus lookup per info row, on top of the joined company
            ' data.
            rs = rs & GetCompanyHyperlink(GetMemberHabitus(userid), rsU("c_id").Value, userid, rsU("C_name").Value)
            rs = rs & "&nbsp;<font color=""#999999"">" & String.Format("{0:yyyy/M/d}", rsU("I_FBtime").Value) & "</font>"
            rs = rs & "</tr></table></td>"
            ' The cursor advances before the break test, so a row is closed only when more items
            ' follow. With P_line 2 and 5 items, breaks come after items 2 and 4.
            rsU.MoveNext()
            If Not rsU.EOF AndAlso innum Mod P_line = 0 Then
                rs = rs & "</tr><tr>"
            End If
            innum = innum + 1
        End While
        rsU.close()
        rsU = Nothing
        rs = rs & "</tr></table>"
        Return rs
    End Function


    ''' <summary>
    ''' Bracket markers become HTML. Each colour or bold marker is replaced by an opening tag, and
    ''' one closing tag is appended at the end, so the style runs to the end of the text. For
    ''' example, "[红]新品" becomes "&lt;font color=ff0000&gt;新品&lt;/font&gt;". Label markers such as
    ''' [推荐] are kept and wrapped in red.
    ''' </summary>
    Public Shared Function CovtTitle(ByVal content)
        Dim ss
        ' In Visual Basic, Nothing compares equal to "", so a missing title also returns an empty
        ' string.
        If content = "" Then
            ss = ""
        Else
            ss = content
            ss = Replace(ss, "[粗]", "<b>")
            ' InStr with compare mode 1 is a text comparison. The check finds the tag anywhere in
            ' the string, including text that already held it before the replacement.
            If InStr(1, ss, "<b>", 1) <> 0 Then ss += "</b>"
            ss = Replace(ss, "[红]", "<font color=ff0000>")
            If InStr(1, ss, "<font color=ff0000>", 1) <> 0 Then ss += "</font>"
            ss = Replace(ss, "[蓝]", "<font color=blue>")
            If InStr(1, ss, "<font color=blue>", 1) <> 0 Then ss += "</font>"
            ss = Replace(ss, "[绿]", "<font color=green>")
            If InStr(1, ss, "<font color=green>", 1) <> 0 Then ss += "</font>"
            ss = Replace(ss, "[紫]", "<font color=990099>")
            If InStr(1, ss, "<font color=990099>", 1) <> 0 Then ss += "</font>"
            ss = Replace(ss, "[酱]", "<font color=790000>")
            If InStr(1, ss, "<font color=790000>", 1) <> 0 Then ss += "</font>"
            ss = Replace(ss, "[橙]", "<font color=FF6600>")
            If InStr(1, ss, "<font color=FF6600>", 1) <> 0 Then ss += "</font>"
            ss = Replace(ss, "[建议]", "<font color=red>[建议]</font>")
            ss = Replace(ss, "[注意]", "<font color=red>[注意]</font>")
            ss = Replace(ss, "[下载]", "<font color=red>[下载]</font>")
            ss = Replace(ss, "[公告]", "<font color=red>[公告]</font>")
            ss = Replace(ss, "[转载]", "<font color=red>[转载]</font>")
            ss = Replace(ss, "[焦点]", "<font color=red>[焦点]</font>")
            ss = Replace(ss, "[社会]", "<font color=red>[社会]</font>")
            ss = Replace(ss, "[推荐]", "<font color=red>[推荐]</font>")
            ss = Replace(ss, "[原创]", "<font color=red>[原创]</font>")
        End If
        Return ss
    End Function

    <PageTag("根据商机类型ID获取商机名称", "system")>
    Public Shared Function GetInfoTypeName(ByVal typenum As Integer) As String
        Dim re As Integer
        ' Values 1 to 6 return the InfoType member's name through ToString. Anything else returns
        ' the generic label.
        If (typenum < 1) OrElse (typenum > 6) Then
            re = 0
        Else
            re = 1
        End If
        Select Case re
            Case 0
                Return "商机"
            Case Else
                Dim typename As InfoType
                typename = CType(typenum, InfoType)
                GetInfoTypeName = typename.ToString
        End Select

    End Function

    Public Shared Function GetInfoTypeColor(ByVal typenum As Integer) As String
        ' Black is the default for any value outside 1 to 6.
        GetInfoTypeColor = "#000000"
        Select Case typenum
            Case 1
                GetInfoTypeColor = "#ff0000"
            Case 2
                GetInfoTypeColor = "#990000"
            Case 3
                GetInfoTypeColor = "#009900"
            Case 4
                GetInfoTypeColor = "#008282"
            Case 5
                GetInfoTypeColor = "#B5B500"
            Case 6
                GetInfoTypeColor = "#9E9E9E"
        End Select
    End Function


    ''' <summary>
    ''' This regenerates a member's site. It loads member and company data, checks the habitus,
    ''' copies the chosen template folder and writes the product XML. It then makes sure the
    ''' template index exists and renders each page with the same open recordset.
    ''' </summary>
    Public Shared Sub CreateMemberIndex(ByVal userid As String)
        Dim rs As ADODB.Recordset, tmp, indexFN, webTemp, memberPhysicsPath As String, tmpFN As Object
        ' Only members with M_habitus above 3 are found. Because of the left join, the company
        ' columns may be null.
        rs = DBMS.Execute("select C.*,m.*,C.id as Cid from Asean_Member m left join Asean_Company c on(m.M_userid=c.C_userid) where M_habitus>3 and m.M_userid='" & Replace(userid, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rs.EOF = True Then
            ShowErrorMessage("找不到数据，不能生成！")
        ElseIf rs.Fields("M_Habitus").Value < 6 Then
            rs.Close()
            HttpContext.Current.Response.Redirect("User_system_error.aspx?action=system")
        End If
        ' The template folder name comes from C_mb, with "page1" passed to IsNull as the fallback.
        tmp = IsNull(rs.Fields("C_mb").Value, "page1")

        memberPhysicsPath = HttpContext.Current.Server.MapPath("~/" & AppConst.MemberPath & "/" & userid)
        webTemp = HttpContext.Current.Server.MapPath("~/SiteMB/" & tmp & "/")

        ' Both paths are fully resolved, and the base gets exactly one trailing separator. A
        ' template name that resolves outside SiteMB, such as one containing "..", or a sibling
        ' folder like SiteMB2, fails the prefix test. In that case the method stops here.
        Dim templetBase As String = System.IO.Path.GetFullPath(HttpContext.Current.Server.MapPath("~/SiteMB")).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        If Not System.IO.Path.GetFullPath(webTemp).StartsWith(templetBase, StringComparison.OrdinalIgnoreCase) Then
            ShowErrorMessage("找不到数据，不能生成！")
            rs.Close()
            rs = Nothing
            Exit Sub
        End If

        ' The template files are copied into the member's folder before any page is generated.
        CopyFolder(webTemp, memberPhysicsPath)

        CreateMemberProductXML(userid)

        ' The index is checked in the template folder, not the member folder. A missing file is
        ' written from Asean_webtemplet.T_info, matched by T_files equal to the template name.
        indexFN = System.IO.Path.Combine(webTemp, "index.html")
        If System.IO.File.Exists(indexFN) = False Then
            tmpFN = DBMS.ExecScalar("select T_info from Asean_webtemplet where T_files = '" & Replace(tmp, "'", "''") & "'")
            WriteTextFile(indexFN, tmpFN)
        End If
        ' Each page gets the same recordset, a source name and an output name. The recordset must
        ' stay open until the last page is done, so it is closed only after the final call.
        CreateMemberPage(rs, userid, "index.html", "index.html")

        CreateMemberPage(rs, userid, "Shopping.aspx", "Shopping.aspx")
        CreateMemberPage(rs, userid, "Shopping_detail.aspx", "Shopping_detail.aspx")
        CreateMemberPage(rs, userid, "Products.aspx", "Products.aspx")
        CreateMemberPage(rs, userid, "Products_detail.aspx", "Products_detail.aspx")
        CreateMemberPage(rs, userid, "News.aspx", "News.aspx")
        CreateMemberPage(rs, userid, "News_Detail.aspx", "News_Detail.aspx")
        CreateMemberPage(rs, userid, "Sale.aspx", "Sale.aspx")
        CreateMemberPage(rs, userid, "Buy.aspx", "Buy.aspx")
        CreateMemberPage(rs, userid, "Info_detail.aspx", "Info_detail.aspx")

        CreateMemberPage(rs, userid, "New_Products.aspx", "New_Products.aspx")
        CreateMemberPage(rs, userid, "New_ProductsPwd.aspx", "New_ProductsPwd.aspx")

        CreateMemberPage(rs, userid, "ClassAd.aspx", "ClassAd.aspx")
        CreateMemberPage(rs, userid, "ClassAd_Detail.aspx", "ClassAd_Detail.aspx")
        CreateMemberPage(rs, userid, "Jobs.aspx", "Jobs.aspx")
        CreateMemberPage(rs, userid, "Expo.aspx", "Expo.aspx")
        CreateMemberPage(rs, userid, "Expo_Detail.aspx", "Expo_Detail.aspx")
        CreateMemberPage(rs, userid, "Honor.aspx", "Honor.aspx")
        CreateMemberPage(rs, userid, "Appraise.aspx", "Appraise.aspx")
        CreateMemberPage(rs, userid, "Appraise_F.aspx", "Appraise_F.aspx")

        CreateMemberPage(rs, userid, "Publish.aspx", "Publish.aspx")
        CreateMemberPage(rs, userid, "add_link.aspx", "add_link.aspx")

        rs.Close()
        rs = Nothing
    End Sub

End Class
