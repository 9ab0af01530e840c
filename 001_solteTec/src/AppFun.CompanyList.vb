Imports ADODB
Partial Public Class AppFun

#Region "企业大全"

    ''' <summary>
    ''' 企业大全标签
    ''' </summary>
    <PageTagAttribute("企业大全自定义标签", "company")> _
    Public Shared Function CreateCompany( _
        ByVal pictureStyle As Boolean, _
        Optional ByVal classes As String = Nothing, _
        Optional ByVal infoNum As Integer = 10, _
        Optional ByVal columnCount As Integer = 1, _
        Optional ByVal textLength As Integer = 30, _
        Optional ByVal intNavPic As Integer = 1, _
        Optional ByVal isTuiJian As Boolean = False, _
        Optional ByVal isHot As Boolean = False, _
        Optional ByVal showDate As Boolean = False, _
        Optional ByVal dateFmt As String = "yyyy-M-d", _
        Optional ByVal dateColor As String = "#999999", _
        Optional ByVal picWidth As Integer = 130, _
        Optional ByVal picHeight As Integer = 90, _
        Optional ByVal textRight As Boolean = True, _
        Optional ByVal TableCss As String = "", _
        Optional ByVal TdCss As String = "", _
         Optional ByVal memberType As Integer = -1) As Object

        ' The query takes at most infoNum companies with a non-null C_name. The loop below also
        ' stops at infoNum. The class filter from GetCompanyClassWhere, built from classes and the
        ' two class columns, is appended as returned.
        Dim strSQL = "select TOP " & infoNum & " * from SQL_company " _
                & "where C_name is not null " & GetCompanyClassWhere(classes, "C_ProductsBClas", "C_ProductsSClas")
        Dim strContent = ""

        ' The default of -1 leaves M_Habitus unfiltered, and so does zero, because only positive
        ' values add the condition. The filter is appended here because every branch below ends
        ' the SQL with its ORDER BY.
        If memberType > 0 Then
            strSQL &= " and M_Habitus=" & memberType
        End If
        ' There are four cases. With both flags set, only M_Habitus above 3 is kept, ordered by
        ' C_hits and then newest id. With isTuiJian alone, the same filter is kept, newest first.
        ' With isHot alone, rows are ordered by C_hits only. With neither flag, rows are ordered
        ' newest first.
        If isTuiJian AndAlso isHot Then
            strSQL &= " and M_Habitus>3 order by C_hits desc,id desc"
        ElseIf isTuiJian Then
            strSQL &= " and M_Habitus>3 order by id desc"
        ElseIf isHot Then
            strSQL &= " order by C_hits desc"
        Else
            strSQL &= " order by id desc"
        End If



        ' The keyset, read-only recordset stays open through the loop and is closed after it.
        Dim rs = DBMS.Execute(strSQL, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Dim strTitle
        Dim strDate
        Dim strUrl
        Dim intPicWidth
        Dim intPicHeight

        ' One outer row is opened here. Each company becomes one cell, and rows are split by
        ' columnCount at the end of the loop.
        strContent &= "<table style='width:100%' border=0 cellspacing=0 cellpadding=0><tr>"

        ' The loop runs at most infoNum times and leaves early when the query returned fewer rows.
        For i = 1 To infoNum
            If rs.eof Then Exit For
            strContent &= vbCrLf & "<td>"
            If pictureStyle = False Then
                ' In text mode the stored M_Habitus is passed on, so GetCompanyHyperlink makes no
                ' extra member lookup. It also shortens the name to textLength and encodes it.
                strTitle = GetCompanyHyperlink(rs("M_Habitus").Value, rs("id").Value, rs("C_userid").Value, rs("C_name").Value, textLength)
                If showDate Then
                    ' dateFmt is placed inside a composite format item, so any custom .NET date
                    ' pattern works. With the default "yyyy-M-d", the month and day are written
                    ' without leading zeros.
                    strDate = String.Format("{0:" & dateFmt & "}", rs("M_time").Value)
                    strContent &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                    strContent &= "<tr>"
                    strContent &= "<td  class=" & TdCss & ">" & GetNavPicture(intNavPic) & strTitle & "</td>"
                    strContent &= "<td  class=" & TdCss & "><div align=""right""><font color=" & dateColor & ">" & strDate & "</font></div></td>"
                    strContent &= "</tr>"
                    strContent &= "</table>"
                Else
                    strContent &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1""  class=" & TableCss & ">"
                    strContent &= "<tr>"
                    strContent &= "<td  class=" & TdCss & ">" & GetNavPicture(intNavPic) & strTitle & "</td>"
                    strContent &= "</tr>"
                    strContent &= "</table>"
                End If
            Else
                ' Picture mode uses the three-argument GetCompanyUrl with the row's own M_Habitus,
                ' so no habitus lookup is needed.
                strUrl = GetCompanyUrl(rs("M_Habitus").Value, rs("id").Value, rs("C_userid").Value)
                ' The cell is 10 pixels larger than the image in each direction. With the defaults
                ' 130 and 90, the cell is 140 by 100.
                intPicWidth = picWidth + 10
                intPicHeight = picHeight + 10

                strContent &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"">"
                strContent &= "<tr>"
                ' A null C_logo falls back to NoLogo.gif under the skin path. Otherwise the logo
                ' file name is attribute-encoded into the company/Logo folder URL.
                If IsNull(rs("C_logo").Value) Then
                    strContent &= "<td width=" & intPicWidth & " height=" & intPicHeight & "><div align=""center""><a href=" & strUrl & " target=_blank><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/NoLogo.gif"" width=" & picWidth & " height=" & picHeight & " style=""border:1px #cccccc solid""></a></div></td>"
                Else
                    strContent &= "<td width=" & intPicWidth & " height=" & intPicHeight & "><div align=""center""><a href=" & strUrl & " target=_blank><img src=""" & AppConst.SiteUrl & "/company/Logo/" & System.Web.HttpUtility.HtmlAttributeEncode(Convert.ToString(rs("C_logo").Value)) & """ width=" & picWidth & " height=" & picHeight & " style=""border:1px #cccccc solid""></a></div></td>"
                End If
                ' When textRight is False, the row is closed here, so the name goes into a second
                ' row under the picture instead of beside it.
                If Not textRight Then
                    strContent &= "</tr>"
                    strContent &= "<tr>"
                End If
                strContent &= "<td>"
                strContent &= "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"">"
                strContent &= "<tr>"
                If Not textRight Then
                    ' FixedLenText cuts the raw name before CovtTitle turns markers into tags, so
                    ' the added tags are never cut off.
                    strContent &= "<td  class=" & TdCss & "><a href=" & strUrl & " target=_blank>" & CovtTitle(FixedLenText(rs("C_name").Value, textLength, "…")) & "</a></td>"
                Else
                    strContent &= "<td  class=" & TdCss & "><a href=" & strUrl & " target=_blank><span class=font14b>" & CovtTitle(FixedLenText(rs("C_name").Value, textLength, "…")) & "</span></a></td>"
                End If
                strContent &= "</tr>"
                ' Address, contact and phone rows appear only in the side-by-side layout.
                ' Convert.ToString turns a DBNull into an empty string before encoding.
                If textRight Then
                    strContent &= "<tr>"
                    strContent &= "<td  class=" & TdCss & ">地址:" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs("M_Province").Value)) & "-" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs("M_City").Value)) & "</td>"
                    strContent &= "</tr>"
                    strContent &= "<tr>"
                    strContent &= "<td  class=" & TdCss & ">联系人：" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs("C_ceo").Value)) & "</td>"
                    strContent &= "</tr>"
                    strContent &= "<tr>"
                    strContent &= "<td  class=" & TdCss & ">Tel：" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs("M_Tel").Value)) & "</td>"
                    strContent &= "</tr>"
                End If
                strContent &= "</table></td>"
                strContent &= "</tr>"
                strContent &= "</table>"
            End If
            ' The cursor advances before the row-break test below, so EOF there tells whether
            ' another company follows.
            rs.movenext()
            strContent &= vbCrLf & "</td>"
            'columnCount=2时，如果是奇数则到第二列，一行显示完了则退出循环，否则会导致空的td
            If i Mod columnCount = 0 AndAlso Not rs.EOF Then strContent &= vbCrLf & "</tr><tr>"
        Next
        rs.Close()
        ' This closes the last row, whether it is full or partly filled.
        strContent &= vbCrLf & "</tr></table>"
        Return strContent
    End Function


    ''' <summary>
    ''' 企业详细页面地址
    ''' </summary>
    Public Shared Function GetCompanyUrl(ByVal userId As String, Optional ByVal onlyDetail As Boolean = False) As String
        ' The single quotes in userId are doubled before the ID is looked up in Asean_Company by
        ' C_userid. The scalar result is assigned to an Integer and passed to the next overload.
        Dim intId As Integer = DBMS.ExecScalar("SELECT ID FROM Asean_Company WHERE C_userid='" & Replace(userId, "'", "''") & "'")
        Return GetCompanyUrl(intId, userId, onlyDetail)
    End Function

    Public Shared Function GetCompanyUrl(ByVal companyId As Integer, ByVal userId As String, Optional ByVal onlyDetail As Boolean = False) As String
        ' The member's habitus is fetched through GetMemberHabitus, and the call goes on to the
        ' overload that chooses the URL.
        Return GetCompanyUrl(GetMemberHabitus(userId), companyId, userId, onlyDetail)
    End Function

    Public Shared Function GetCompanyUrl(ByVal intHabitus As Integer, ByVal companyId As Integer, ByVal userId As String, Optional ByVal onlyDetail As Boolean = False) As String
        If onlyDetail OrElse intHabitus <= 3 Then
            Return GetDetailUrl(companyId, "Company", Nothing, True)
        Else
            Dim strUrl
            If AppConst.SiteDnsTwo Then
                strUrl = "http://" & userId & AppConst.SiteDns
            Else
                strUrl = AppConst.SiteUrl & "/" & AppConst.MemberPath & "/" & userId
            End If
            Return strUrl
        End If
    End Function

    Public Shared Function GetCompanyHyperlink(ByVal intHabitus As Integer, ByVal companyId As Integer, ByVal userId As String, ByVal companyName As String, Optional ByVal textLength As Integer = 28, Optional ByVal onlyDetail As Boolean = False) As String
        ' The title attribute carries the full, attribute-encoded name, while the link text is
        ' shortened to textLength and then encoded. The result ends with CRLF.
        Return "<a href=""" & GetCompanyUrl(intHabitus, companyId, userId, onlyDetail) & """ title=""" & System.Web.HttpUtility.HtmlAttributeEncode(companyName) & """ target=""_blank"">" & System.Web.HttpUtility.HtmlEncode(FixedLenText(companyName, textLength, "…")) & "</a>" & vbCrLf
    End Function

    Public Shared Function GetCompanyHyperlink(ByVal companyId As Integer, ByVal userId As String, ByVal companyName As String, Optional ByVal textLength As Integer = 28, Optional ByVal onlyDetail As Boolean = False) As String
        ' This overload adds one GetMemberHabitus lookup per call. Callers that already have
        ' M_Habitus should use the overload above.
        Return GetCompanyHyperlink(GetMemberHabitus(userId), companyId, userId, companyName, textLength, onlyDetail)
    End Function

#End Region

End Class
