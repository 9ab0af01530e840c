''' <summary>
''' Lists the approved, non-deleted records of one channel type that match a keyword. Results are
''' filtered by big class, small class and, for articles, ChannelId, and are paged with
''' AppConst.SiteListnum rows per page. Page_Load builds the SQL, opens rs and, when a big class is
''' given, opens ssrs with that class's small classes. It also stores class names through
''' SetVariable. The tag functions read rs and ssrs afterwards: SortList renders the small-class
''' menu, RecordList the current page, and Pagination the page bar. Page_Loaded closes the
''' connection.
''' </summary>
Public Class Article_list
    Inherits TempletPage
    Protected rs, ssrs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a "news" parameter, news is 0 and the keyword is matched against Title.
        Dim news As Object = AppFun.IsNull(Request("news"), 0), keyword As Object = Request("keyword")
        SetVariable("SmallClassId", AppFun.IsNull(Request("view"), 0))
        Dim sql As Object = "select * from Asean_" & ChannelType
        ' A news value of 1 searches Content instead of Title, and any value other than 0 or 1
        ' falls back to Title. Doubling single quotes keeps a keyword such as O'Neil inside the
        ' quoted LIKE pattern.
        If news = 0 Then
            sql &= "" & " where Title like '%" & Replace(keyword, "'", "''") & "%'"
        ElseIf news = 1 Then
            sql &= "" & " where Content like '%" & Replace(keyword, "'", "''") & "%'"
        Else
            sql &= "" & " where Title like '%" & Replace(keyword, "'", "''") & "%'"
        End If
        ' Class filters are added only for positive IDs, so the default of 0 leaves that filter
        ' off.
        If BigClassId > 0 Then
            sql &= " and BigClassID='" & BigClassId & "'"
        End If
        sql &= " and Passed='1' and deled=0 "
        If SmallClassId > 0 Then
            sql &= " and SmlClassid='" & SmallClassId & "'"
        End If
        If LCase(ChannelType) = "article" Then sql &= " and ChannelId=" & ChannelId
        ' Fixed, recommended, ranked and headline flags sort first, and newer IDs come first
        ' within each group.
        sql &= " order by Guding desc,Tuijian desc,Binpai desc,Toutiao desc,id desc"
        rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rs.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only when rows exist. Otherwise rs stays at EOF and RecordList
        ' prints the not-found message.
        If rs.EOF = False Then rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        If BigClassId > 0 Then
            SetVariable("BigClassName", DBMS.ExecScalar("SELECT ClassName FROM Asean_" & ChannelType & "bigclass where id=" & BigClassId))
            ' ssrs is opened only in this branch, so SortList has small-class rows to read only
            ' when BigClassId > 0.
            ssrs = DBMS.Execute("select * from Asean_" & ChannelType & "smlclass where Bigclassid=" & BigClassId & "order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        End If
        If SmallClassId > 0 Then
            SetVariable("SmallClassName", DBMS.ExecScalar("SELECT SmallName FROM Asean_" & ChannelType & "smlclass where id=" & SmallClassId))
        End If
        Recordsets.Add(rs)
    End Sub

    <PageTag("记录列表")> _
    Protected Function SortList() As String
        On Error Resume Next
        Dim str As String = ""
        If SmallClassId = "" Then
            str &= vbCrLf & "<table style=""width:100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            str &= vbCrLf & "<tr>"
            str &= vbCrLf & "<td style=""background-color:" & AppConst.SkinColor & "; height:2"" colspan=""2""></td>"
            str &= vbCrLf & "</tr>"
            str &= vbCrLf & "<tr>"
            str &= vbCrLf & "<td style=""background-color:#e7e7e7; height:24"" colspan=""2""><table style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/tdbg1.gif); height:32; width:100%"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            str &= vbCrLf & "<tr>"
            str &= vbCrLf & "<td style=""width:5"">&nbsp;</td>"
            str &= vbCrLf & "<td style=""width:30""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/allicon01.gif"" width=""12"" height=""23"" /></td>"
            str &= vbCrLf & "<td class=""font14b"">" & BigClassName & "</td>"
            str &= vbCrLf & "<td style=""width:45""></td>"
            str &= vbCrLf & "<td style=""width:6"">&nbsp;</td>"
            str &= vbCrLf & "</tr>"
            str &= vbCrLf & "</table></td>"
            str &= vbCrLf & "</tr>"
            ' The EOF check picks between the message row and the loop, so the table always has at
            ' least one body row.
            If ssrs.EOF Then
                str &= vbCrLf & "<tr><td>·此栏目下暂无二级分类...</td></tr>"
            Else
                Do Until ssrs.EOF
                    str &= vbCrLf & "<tr>"
                    str &= vbCrLf & "<td style=""height:24; width:13%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></div></td>"
                    str &= vbCrLf & "<td style=""width:87%""><a href=""" & AppFun.GetListUrl(BigClassId, Nothing, ssrs.Fields("id").Value, Nothing, Nothing) & """>" & ssrs.Fields("Smallname").Value & "</a></td>"
                    str &= vbCrLf & "</tr>"
                    ssrs.MoveNext()
                Loop
            End If
            str &= vbCrLf & "</table>"
        End If
        Return str
    End Function

    <PageTag("记录列表")> _
    Protected Function RecordList() As String
        On Error Resume Next
        Dim i As Object
        Dim str As String = ""
        str &= vbCrLf & "<table style=""width:570""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
        If rs.EOF Then
            str &= vbCrLf & "<span>对不起，您查找的资讯暂时没有找到！</span>"
        End If
        i = 1
        Do While Not (rs.EOF Or i > rs.PageSize)
            str &= vbCrLf & "<tr>"
            ' Biaoticolor sets the title's font color, and the full title is repeated in the
            ' link's tooltip.
            str &= vbCrLf & "<td style=""height:22"">·<a href=""" & AppFun.GetDetailUrl(rs.Fields("id").Value, Nothing, Nothing, True) & """ target=""_blank"" style=""font:新宋体;font-size:14px"" title=""" & rs.Fields("Title").Value & """><font color=""" & rs.Fields("Biaoticolor").Value & """>" & rs.Fields("Title").Value & "</font></a></td>"
            str &= vbCrLf & "<td><div align=""right""><font color=""#999999"">[" & FormatDateTime(rs.Fields("inputtime").Value, DateFormat.ShortDate) & "]</font></div></td>"
            str &= vbCrLf & "</tr>"
            str &= vbCrLf & "<tr>"
            str &= vbCrLf & "<td style=""height:8"" colspan=""2""></td>"
            str &= vbCrLf & "</tr>"
            i += 1
            rs.MoveNext()
        Loop
        str &= vbCrLf & "</table>"
        Return str
    End Function

    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            Return rs.RecordCount
        End Get
    End Property

    <PageTag("分页")> _
    Protected Function Pagination() As String
        ' The format placeholders take the arguments in order: {0} is PageCount, {1} the current
        ' page, {2} RecordCount and {3} PageSize. For example, 45 records with PageSize 20 give
        ' PageCount 3.
        Return AppFun.ClientPagination(rs.PageCount, rs.RecordCount, rs.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
