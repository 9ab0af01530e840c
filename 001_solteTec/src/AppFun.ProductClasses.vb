' Builds two kinds of markup from ADODB queries. The first is an XML gallery file, written under a
' member's flash folder: its frame colour comes from the company's stored template name, and its
' image entries come from that member's flagged products. The second is an HTML table of top-level
' product categories, each with a product count and optional subcategory links, and it is returned
' as a string. Both methods close each recordset after reading it.
Imports System.Web
Imports System.IO
Imports System.Text
Imports ADODB
Partial Public Class AppFun

    Public Shared Sub CreateMemberProductXML(ByVal userid)

        ' Fallback frame colour, kept when the stored template name matches none of page1 to
        ' page10.
        Dim style = "0xCCCCCC"
        Dim st = ExecScalar("select c_mb from Asean_Company where C_userid='" & Replace(userid & "", "'", "''") & "'")
        ' A null template value is treated as page1, giving 0x8CB809; because the match goes
        ' through LCase, "PAGE3" gives 0x0074BC.
        If IsNull(st) Then st = "page1"
        Select Case LCase(st)
            Case "page1"
                style = "0x8CB809"
            Case "page2"
                style = "0xDC49F1"
            Case "page3"
                style = "0x0074BC"
            Case "page4"
                style = "0x01BDBE"
            Case "page5"
                style = "0xBBBD00"
            Case "page6"
                style = "0x97B2D6"
            Case "page7"
                style = "0xEAFC6A"
            Case "page8"
                style = "0x3A92EB"
            Case "page9"
                style = "0xF3E14F"
            Case "page10"
                style = "0xF38FF1"
        End Select
        Dim filepath = HttpContext.Current.Server.MapPath("~/" & AppConst.MemberPath & "/" & userid & "/flash/")
        Dim html = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
        html = html & "<simpleviewergallery maxImageWidth=""480"" maxImageHeight=""480"" textColor=""0x000000"" frameColor=""" & style & """ frameWidth=""4"" stagePadding=""30"" navPadding=""10"" thumbnailColumns=""4"" thumbnailRows=""2"" navPosition=""right"" vAlign=""center""" & " hAlign=""center"" title=""产品展厅"" enableRightClickOpen=""true"" backgroundImagePath="""" imagePath=""" & AppConst.SiteUrl & "/upload/info/"" thumbPath=""" & AppConst.SiteUrl & "/upload/info/small/"">" & vbCrLf
        Dim sql As String
        Dim rs
        Dim pic
        ' Only this user's products with P_mb_tj=1 become gallery images; single quotes in userid
        ' are doubled before it is placed in the SQL text.
        sql = "select P_pic,P_name,P_mb_tj,P_pattern,P_smallpic from Asean_Productscn where P_mb_tj=1 and P_userid='" & Replace(userid & "", "'", "''") & "'"
        rs = Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Do While Not rs.eof
            pic = IsNull(rs("p_pic").value, "")
            html = html & vbTab & "<image>" & vbCrLf
            ' Filename and caption are HTML-encoded so that markup characters in product data do
            ' not break the XML structure.
            html = html & vbTab & vbTab & "<filename>" & HttpUtility.HtmlEncode(pic & "") & "</filename>" & vbCrLf
            html = html & vbTab & vbTab & "<caption>" & HttpUtility.HtmlEncode(Trim(rs("p_pattern").value)) & "</caption>" & vbCrLf
            html = html & vbTab & "</image>" & vbCrLf
            rs.MoveNext()
        Loop
        rs.close()
        html = html & "</simpleviewergallery>" & vbCrLf

        ' Written as UTF-8 to agree with the encoding declared in the XML header.
        WriteTextFile(filepath & "\gallery" & ".xml", html, System.Text.Encoding.UTF8)

    End Sub


    <PageTag("分类导航-产品中心", "products,shopping")> _
    Public Shared Function CreateProductClass(ByVal isprice As Int32, Optional ByVal bigclassnum As Int32 = 40, Optional ByVal columnNum As Int32 = 2, Optional ByVal ShowSmallclass As Boolean = True, Optional ByVal smallclassnum As Int32 = 10, _
    Optional ByVal CssOne As String = "", Optional ByVal CssTwo As String = "")
        'CssOne  一级分类样式
        'CssTwo 二级分类样式
        Dim sql As Object, html As Object = "<table width=""98%"" border=""0"" cellspacing=""2"" cellpadding=""2"" align=center><tr> "
        Dim rs
        ' bigclassnum caps the category count through TOP; the order is PBC_reorder ascending,
        ' then the highest id first.
        rs = Execute("select top " & bigclassnum & " * from Asean_BigClass order By PBC_reorder Asc,id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' coun is the total row count, used below to avoid opening an empty row after the last
        ' category.
        Dim i = 0, coun = rs.recordcount
        Dim file = "Products"
        ' isprice 1 links categories to Shopping pages; any other value links them to Products.
        If isprice = 1 Then file = "Shopping"
        Do While Not rs.eof
            i = i + 1
            sql = "select count(*) from Asean_Productscn where (p_unit=1 or p_unitb=1) and P_safe=0"
            ' Only isprice 0 or 1 adds an Isprice filter; any other value counts every visible
            ' product in the category.
            Select Case isprice
                Case 0, 1
                    sql = sql & " and Asean_Productscn.Isprice=" & isprice
            End Select
            sql = sql & " and P_BigClassId=" & rs("id").value
            Dim total = ExecScalar(sql)
            html = html & vbCrLf & "<td valign=top><img src=""" & AppConst.SiteUrl & "/images/dot.gif""><a href=""" & GetListUrl(rs("id").value, file) & """ target=""_blank"" class=""" & CssOne & """> " & rs("PBC_name").value & "</a></strong><font color=#cccccc>(" & total & ")</font><br>"
            '二级分类
            If ShowSmallclass Then
                ' Subcategories are capped by smallclassnum, and each link carries both the
                ' top-level and the subcategory id.
                Dim sql1 = "select top " & smallclassnum & " *  from Asean_SmallClass where PSC_bigid=" & rs("id").value & " order by  PSC_reorder Asc,id desc"
                Dim rs1 = Execute(sql1, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                Do While Not rs1.eof
                    html = html & vbCrLf & "<nobr><a href=""" & GetSortUrl(rs("id").value, rs1("id").value, file) & """><span class=""" & CssTwo & """>" & rs1("PSC_name").value & "</span></a> &nbsp; </nobr>"
                    rs1.movenext()
                Loop
                rs1.close()
            End If
            html = html & vbCrLf & "</td>"
            '判断换行
            If i Mod columnNum <> 0 Then
                html = html & vbCrLf & "<td width=10></td>"
            End If
            ' A new row opens only if more categories follow; with 4 categories in 2 columns, the
            ' row breaks after cell 2 but not after cell 4.
            If i Mod columnNum = 0 And coun <> i Then html = html & vbCrLf & "</tr><tr>"
            rs.movenext()
        Loop
        rs.close()
        ' The last row is closed whether or not it is full.
        html = html & vbCrLf & "</tr>"
        html = html & vbCrLf & "</table>"
        Return html
    End Function

End Class
