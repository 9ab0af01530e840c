' Builds HTML table fragments listing products read from the database, laid out a fixed number of
' cells per row. Both functions assemble a SELECT limited to the requested count, filtered on flag
' columns, an optional price flag and the class filter from GetInClassWhere. Each then walks the
' recordset, appending one nested table cell per product and closing the row every columnNum
' cells, and closes the recordset before returning the markup. The first function also runs an
' extra member query per row so GetCompanyUrl can build the company link.
Imports System.Web
Imports b2b.DBMS

Partial Public Class AppFun
    <PageTagAttribute("获取推荐产品信息列表", "products,shopping")> _
    Public Shared Function CreateProductTuiJian(ByVal isprice As Integer, Optional ByVal classes As String = Nothing, Optional ByVal P_num As Integer = 20, Optional ByVal columnNum As Integer = 2, Optional ByVal textLength As Integer = 15)
        Dim SqlStr = "Select top " & P_num & " P_name,P_pic,P_smallpic,P_userid,Asean_Productscn.Id,Asean_Productscn.Isprice,Asean_Company.C_url,Asean_Company.C_name,Asean_Company.id AS c_id,Asean_Company.C_mb from Asean_Productscn left join Asean_Company on (Asean_Company.C_userid=Asean_Productscn.P_userid)"
        SqlStr &= " where Asean_Productscn.P_tjunit=1 and P_safe=0 "
        Dim filterPrice As Boolean
        ' Only isprice 0 or 1 adds an Isprice condition; any other value, such as -1, lists both
        ' kinds.
        Select Case isprice
            Case 0, 1
                filterPrice = True
            Case Else
                filterPrice = False
        End Select
        If filterPrice Then SqlStr &= " and Asean_Productscn.Isprice=" & isprice
        ' The class condition is appended before ORDER BY, so GetInClassWhere must return text
        ' that continues the WHERE clause, or nothing.
        SqlStr &= GetInClassWhere(classes, "P_bigclassid", "P_smallclassid")
        SqlStr &= " order by Asean_Productscn.p_tjtime desc"
        Dim rs = DBMS.Execute(SqlStr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Only isprice 1 links to "shopping". Both 0 and the unfiltered case link to "products".
        Dim UrlPrefix = IIf(isprice = 1, "shopping", "products")
        Dim text = "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0""><tr>"
        Dim i = 1

        While Not rs.eof
            Dim p_userid = rs("p_userid").Value
            ' This runs one extra query per product to fetch the member value passed to
            ' GetCompanyUrl. Single quotes in the user id are doubled so it stays inside the
            ' string literal.
            Dim Habitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(p_userid & "", "'", "''") & "'", 1, 1)
            ' The shortened name is shown as link text, while the full name (P_title) goes into
            ' alt and title attributes. Both are HTML-encoded after any truncation.
            Dim P_name = HttpUtility.HtmlEncode(FixedLenText(rs("P_name").Value, textLength, "…") & "")
            Dim P_title = HttpUtility.HtmlEncode(rs("P_name").Value & "")
            Dim C_name = HttpUtility.HtmlEncode(rs("C_name").Value & "")
            Dim P_smallPic = HttpUtility.HtmlEncode(rs("P_smallPic").Value & "")
            ' CInt assumes the id column is numeric. A null id would make the conversion throw.
            Dim P_url = GetDetailUrl(CInt(rs("id").Value), UrlPrefix, Nothing, True)
            Dim C_url = GetCompanyUrl(Habitus, rs("c_id").Value, p_userid)
            text &= vbCrLf & "<td class=""uline""><table height=""120"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            text &= vbCrLf & "<tr>"
            text &= vbCrLf & "<td width=""120""><a href=""" & P_url & """ target=""_blank"">"
            text &= vbCrLf & "<div align=""center""><img src=""" & AppConst.SiteUrl & "/upload/info/" & P_smallPic & """ alt=""" & P_title & """ width=""100"" height=""100"" border=0 class=""pic1""></div></a></td>"
            text &= vbCrLf & "<td>"
            text &= vbCrLf & "<table width=""100%"" border=""0"" cellspacing=""2"" cellpadding=""2"">"
            text &= vbCrLf & "<tr>"
            text &= vbCrLf & "<td class=""Font14b""><a href=""" & P_url & """ title=""" & P_title & """ target=""_blank"">" & P_name & "</a></td>"
            text &= vbCrLf & "</tr>"
            text &= vbCrLf & "<tr>"
            text &= vbCrLf & "<td><a href=""" & C_url & """ title=""" & P_title & """ target=""_blank"">" & C_name & "</a></td>"
            text &= vbCrLf & "</tr>"
            text &= vbCrLf & "<tr>"
            ' The company name is URL-encoded for the query string, then HTML-encoded because the
            ' URL sits inside an attribute.
            text &= vbCrLf & "<td><a href=""" & AppConst.SiteUrl & "/info/search.aspx?keyword=" & HttpUtility.HtmlEncode(HttpUtility.UrlEncode(rs("C_name").Value & "")) & """ target=""_blank"">该会员所有供应信息</a> <a href=""" & C_url & """ title=""" & P_title & """ target=""_blank"">查看该会员企业网站</a></td>"
            text &= vbCrLf & "</tr>"
            text &= vbCrLf & "</table></td>"
            text &= vbCrLf & "</tr>"
            text &= vbCrLf & "</table></td>"
            If i Mod columnNum <> 0 Then
            End If
            ' columnNum must be positive, because zero makes Mod throw. With columnNum 2, items 2,
            ' 4, … close the current row and open a new one.
            If i Mod columnNum = 0 Then
                text &= vbCrLf & "</tr>"
                text &= vbCrLf & "<tr>"
            End If
            rs.movenext()
            i = i + 1
        End While

        ' The recordset is closed only after the loop finishes, so an exception inside the loop
        ' leaves it open.
        rs.CLOSE()
        rs = Nothing
        ' The final row is closed here whether it holds cells or not.
        text &= vbCrLf & "</tr>"
        text &= vbCrLf & "</table>"
        ' The result is returned by assigning to the function name, so the function has no
        ' declared return type.
        CreateProductTuiJian = text
    End Function

    <PageTagAttribute("获取最新产品信息列表", "products,shopping")> _
    Public Shared Function CreateNewProducts(ByVal isprice As Integer, Optional ByVal classes As String = Nothing, Optional ByVal productNum As Integer = 10, Optional ByVal columnNum As Integer = 2)
        ' This query orders by id descending rather than by a time column, so "newest" means the
        ' highest id.
        Dim SqlStr = "Select Top " & productNum & " P_name,P_pic,P_smallPic,Asean_Productscn.Id,Asean_Productscn.Isprice,Asean_Company.C_name from Asean_Productscn left join Asean_Company on (Asean_Company.C_userid=Asean_Productscn.P_userid)"
        SqlStr = SqlStr & " where Asean_Productscn.P_unit=1 and Asean_Productscn.P_safe=0"
        Dim filterPrice As Boolean
        Select Case isprice
            Case 0, 1
                filterPrice = True
            Case Else
                filterPrice = False
        End Select
        If filterPrice Then SqlStr = SqlStr & " and Asean_Productscn.Isprice=" & isprice
        SqlStr = SqlStr & GetInClassWhere(classes, "P_bigclassid", "P_smallclassid")
        SqlStr = SqlStr & " order by Asean_Productscn.id desc"
        Dim rs = DBMS.Execute(SqlStr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim i = 1
        Dim text = "<table width=""100%""  border=""0"" cellspacing=""0"" cellpadding=""0""><tr>"
        While Not rs.eof
            text = text & vbCrLf & "<td><div align=""center""><table width=""80%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            text = text & vbCrLf & "<tr>"
            ' Every item links with the "Products" prefix regardless of isprice.
            text = text & vbCrLf & "<td height=""74""><div align=""center""><a href=""" & GetDetailUrl(CInt(rs("ID").Value), "Products", Nothing, True) & """ target=""0""><img src=""" & AppConst.SiteUrl & "/upload/info/" & HttpUtility.HtmlEncode(rs("P_smallPic").Value & "") & """ width=""97"" height=""97"" class=""pic1"">"
            text = text & vbCrLf & "</A></div></td>"
            text = text & vbCrLf & "</tr><tr>"
            text = text & vbCrLf & "<td height=""23""><div align=""center""><a href=""" & GetDetailUrl(CInt(rs("ID").Value), "Products", Nothing, True) & """ target=""0"">" & HttpUtility.HtmlEncode(rs("P_name").Value & "") & "</a></div></td>"
            text = text & vbCrLf & "</tr></table></div></td>"
            rs.MoveNext()
            ' The row break is checked after MoveNext, so no empty row follows the last item. With
            ' 4 records and columnNum 2, a break follows item 2 but not item 4.
            If Not rs.EOF AndAlso i Mod columnNum = 0 Then text = text & vbCrLf & "</tr><tr>"
            i = i + 1
        End While
        rs.close()
        rs = Nothing
        text = text & vbCrLf & "</tr></table>"
        Return text
    End Function

End Class
