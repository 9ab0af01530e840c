Imports System.Web.HttpContext
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

Public Class Article_detail
    Inherits TempletPage
    ''' <summary>
    ''' Rs holds the single article row, kept open after Page_Load so that ArticleContent and
    ''' GetRelevance can read it.
    ''' </summary>
    Protected Rs As ADODB.Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        Dim Sql
        ' {0} becomes ChannelType, so one query serves every channel's article, bigclass and
        ' smlclass tables. The LEFT JOINs keep the article even when no class row matches, leaving
        ' ClassName and Smallname null.
        Sql = "SELECT a.*, b.ClassName, s.Smallname FROM Aldano_{0} a LEFT JOIN Aldano_{0}bigclass b ON a.BigClassID = b.ID LEFT JOIN Aldano_{0}smlclass s ON a.SmlClassid = s.ID"
        Sql = Sql & " WHERE a.passed=1 AND a.deled=0 AND a.id={1}"
        ' A missing id becomes 0, and Val reads "12abc" as 12. Only passed, undeleted rows match.
        Sql = String.Format(Sql, ChannelType, Val(IsNull(Request("id"), 0)))
        ' A keyset cursor with a pessimistic lock lets the hits column be written back below.
        Rs = DBMS.Execute(Sql, adOpenKeyset, adLockPessimistic)
        ' Response.End stops the page here, so no row means no further rendering.
        If Rs.EOF Then
            Response.Write("<span class=font14b>对不起，没有找到符合条件的记录！也有可能是该记录没有被审核或已经被删除！</span>")
            Response.End()
        Else
            '更新点击率
            Rs("hits").Value = IsNull(Rs("hits").Value, 0) + 1
            ' A null hits value counts as 0, so the first view stores 1.
            Rs.Update()
        End If
        Recordsets.Add(Rs)
    End Sub

    <PageTag("文章内容", Nothing)> _
    Protected Function ArticleContent() As String
        ' With Resume Next, any failing step is skipped and S returns whatever was built up to
        ' that point.
        On Error Resume Next
        Dim S As String
        S = ""
        If Rs.EOF Then
            S = S & vbCrLf & "<span class=font14b>对不起，没有找到符合条件的记录！也有可能是该记录没有被审核或已经被删除！</span>"
        Else
            Dim CheckPurview
            Dim MemberHabitus
            MemberHabitus = getMemberHabitus()
            ' Rate null or 0 means any visitor may read. Otherwise the member habitus must be at
            ' least Rate: for example, Rate 3 with habitus 2 gives CheckPurview 0 and the notice
            ' below. The first test already rules out null, so the -1 default is never used.
            If IsNull(rs("Rate").value, 0) <> 0 AND MemberHabitus < IsNull(rs("Rate").value, -1) Then
                CheckPurview = 0
            Else
                CheckPurview = 1
            End If

            If CheckPurview <> 0 Then
                S = S & vbCrLf & "<table style=""width:776; border:1px #e0e0e0 solid"" border=""0"" align=""center"" cellpadding=""2"" cellspacing=""0"">"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""height:60"" class=""ftitle""><div align=""center""><strong>" & rs("Title").value & "</strong></div></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""background-color:#CCCCCC; height:1""></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""background-color:#F2F2F2; height:22"" align=""right""><div align=""center"">" & ChannelSortName & "作者：" & rs("Author").value & "&nbsp" & ChannelSortName & "来源：" & rs("Source").value & "&nbsp责任编辑：" & rs("EditAuthor").value & "&nbsp点击次数："
                ' The hit count is not written inline. The script from ClickCount.aspx writes it
                ' when the browser loads it.
                S = S & vbCrLf & "<script language=""JavaScript"" src=""ClickCount.aspx?id=" & rs("id").value & """ type=""text/javascript""></script>"
                S = S & vbCrLf & "</div></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""background-color:#CCCCCC; height:1""></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td><div align=""center""></div></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                ' Content is inserted as stored HTML. The zoom id is what the doZoom(16/14/12)
                ' links below refer to.
                S = S & vbCrLf & "<td><font class=""f14"" id=""zoom"">" & rs("Content").value & "</font></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""background-color:#CCCCCC; height:1""></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""background-color:#F2F2F2; height:22"" align=""right"">更新时间：" & rs("inputtime").value & "&nbsp【<a href=""javascript:doZoom(16)"">大</a> <a href=""javascript:doZoom(14)"">中</a> <a href=""javascript:doZoom(12)"">小</a>】【<a href=""javascript:window.close();"">关闭窗口</a>】</td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""background-color:#CCCCCC; height:1""></td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "</table>"
            Else
                S = S & vbCrLf & "<table style=""width:100%"" border=""0"" cellspacing=""2"" cellpadding=""2"">"
                S = S & vbCrLf & "<tr>"
                S = S & vbCrLf & "<td style=""height:200; width:50%""><div align=""center""><img src=""../images/error01.jpg"" width=""329"" height=""211"" /></div></td>"
                ' The notice names both the visitor's member type and the type required by rate,
                ' and links to the registration page under UserPath.
                S = S & vbCrLf & "<td style=""height:200; width:50%"" class=""ftitle"">　　您是本站的：&#8220;" & getMemberTypeName(getMemberHabitus()) & "&#8221;，本文仅供&#8220;" & getMemberTypeName(IsNull(rs("rate").value, 0)) & "&#8221;以上级别的会员阅读，如果你想要阅读此文，你可以<a href=""../" & UserPath & "/rega.aspx""><strong><u>注册</u></strong></a>成为本站会员并升级为" & getMemberTypeName(IsNull(rs("rate").value, 0)) & "。</td>"
                S = S & vbCrLf & "</tr>"
                S = S & vbCrLf & "</table>"
            End If

        End If

        Return S
    End Function

    ''' <summary>
    ''' Lists up to 10 newest items whose keyword column contains every comma-separated term of this
    ''' article. For example, "a,b" gives keyword like '%a%' AND keyword like '%b%'. The current
    ''' article matches its own terms, so it can appear in the list.
    ''' </summary>
    <PageTag()> _
    Protected Function GetRelevance()
        Dim i, rs1, SearchKeyword, Sql, KeywordArray
        GetRelevance = ""
        On Error Resume Next
        SearchKeyword = IsNull(Rs("keyword").value, "")
        If SearchKeyword = "" Then Return "没有相关" & ChannelSortName & "！<br>"
        Sql = "Select top 10 id,Title,inputtime from Aldano_" & ChannelType & " where ("
        ' Only the whole string is trimmed, so spaces around commas stay part of each term.
        KeywordArray = Split(Trim(SearchKeyword), ",")
        For i = 0 To UBound(KeywordArray)
            If i > 0 Then Sql = Sql & " AND "
            Sql = Sql & " keyword like '%" & Replace(KeywordArray(i), "'", "''") & "%'"
        Next
        Sql = Sql & ") and deled=0 and passed=1 order by id desc"

        rs1 = DBMS.Execute(Sql, adOpenKeyset, adLockReadOnly)
        ' With no rows the loop does not run, so only the "none" message is returned.
        If rs1.eof Then GetRelevance = "没有相关" & ChannelSortName & "！<br>"
        Do While Not rs1.eof
            ' The date is shown as year, month and day with Chinese unit characters.
            GetRelevance = GetRelevance & "·<a href=" & GetDetailUrl(rs1("id").value, Nothing, Nothing, True) & ">" & rs1("Title").value & "</a>&nbsp" & String.Format("{0:yyyy年M月d日}", rs1("inputtime").value) & "<br>" & vbCrLf
            rs1.movenext()
        Loop
        rs1.close()
        rs1 = Nothing
        Return GetRelevance
    End Function


    ''' <summary>
    ''' Only the connection is closed here. Rs was handed to Recordsets in Page_Load.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
