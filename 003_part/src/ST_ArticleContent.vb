' Renders a single article record as an HTML block. SQLSelect builds the query from the tag
' inputs: Input(0) is the model name and Input(1) is the record id. GetTagHtml reads the resulting
' row through List and Field from SQLTagBase. It then emits one of three outputs: a not-found
' notice, the full article table, or a membership-level notice when the reader ranks below the
' article's Rate.
Imports System.Text.RegularExpressions
Imports System.Web
Imports solteTec

Public Class ST_ArticleContent
    Inherits SQLTagBase

    ' {$Input!:Modelid}
    ' {$Input!:id}
    Public Overrides Function GetTagHtml() As String
        Dim htmlcode As String = ""
        ' An EOF list means no row matched, for example an unapproved, deleted or nonexistent id,
        ' so only the notice is returned.
        If List.EOF Then
            htmlcode &= vbNewLine & "<span class=font14b>对不起，没有找到符合条件的记录！也有可能是该记录没有被审核或已经被删除！</span>"
        Else
            ' A null or zero Rate opens the article to everyone; otherwise the member level must
            ' be at least Rate. With Rate 3 and member level 2, 2 >= 3 fails and the refusal
            ' branch runs. The -1 fallback never matters, because a null Rate already passes the
            ' first test.
            If AppFun.IsNull(Field("Rate"), 0) = 0 OrElse AppFun.GetMemberHabitus(Nothing) >= AppFun.IsNull(Field("Rate"), -1) Then
                htmlcode &= vbNewLine & "<table style=""width:776; border:1px #e0e0e0 solid"" border=""0"" align=""center"" cellpadding=""2"" cellspacing=""0"">"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""height:60"" class=""ftitle""><div align=""center""><strong>" & HttpUtility.HtmlEncode(Convert.ToString(Field("Title"))) & "</strong></div></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""background-color:#CCCCCC; height:1""></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                ' Input(2) is inserted unchanged before both the author and source labels, while
                ' the title, author, source and editor values are HTML-encoded.
                htmlcode &= vbNewLine & "<td style=""background-color:#F2F2F2; height:22"" align=""right""><div align=""center"">" & Input(2) & "作者：" & HttpUtility.HtmlEncode(Convert.ToString(Field("Author"))) & "　" & Input(2) & "来源：" & HttpUtility.HtmlEncode(Convert.ToString(Field("Source"))) & "　责任编辑：" & HttpUtility.HtmlEncode(Convert.ToString(Field("EditAuthor"))) & "　点击次数："
                ' The click count is not read from the row; this script from ClickCount.aspx,
                ' keyed by the record id, supplies it in the page.
                htmlcode &= vbNewLine & "<script language=""JavaScript"" src=""ClickCount.aspx?id=" & Field("id") & """ type=""text/javascript""></script>"
                htmlcode &= vbNewLine & "</div></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""background-color:#CCCCCC; height:1""></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td><div align=""center""></div></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                ' Content is inserted without encoding, so stored markup renders as HTML. The
                ' element id zoom sits alongside the size links below, which call doZoom with 16,
                ' 14 or 12.
                htmlcode &= vbNewLine & "<td><font class=""f14"" id=""zoom"">" & Field("Content") & "</font></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""background-color:#CCCCCC; height:1""></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""background-color:#F2F2F2; height:22"" align=""right"">更新时间：" & Field("inputtime") & "　【<a href=""javascript:doZoom(16)"">大</a> <a href=""javascript:doZoom(14)"">中</a> <a href=""javascript:doZoom(12)"">小</a>】【<a href=""javascript:window.close();"">关闭窗口</a>】</td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""background-color:#CCCCCC; height:1""></td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "</table>"
            Else
                htmlcode &= vbNewLine & "<table style=""width:100%"" border=""0"" cellspacing=""2"" cellpadding=""2"">"
                htmlcode &= vbNewLine & "<tr>"
                htmlcode &= vbNewLine & "<td style=""height:200; width:50%""><div align=""center""><img src=""../images/error01.jpg"" width=""329"" height=""211"" /></div></td>"
                ' Both member types come from GetMemberTypeName: the reader's current level and
                ' the article's Rate, where a null Rate is treated as 0. The text links to the
                ' registration page under AppConst.UserPath.
                htmlcode &= vbNewLine & "<td style=""height:200; width:50%"" class=""ftitle"">　　您是本站的：" & ChrW(8220) & AppFun.GetMemberTypeName(AppFun.GetMemberHabitus(Nothing)) & ChrW(8220) & "，本文仅供" & ChrW(8220) & AppFun.GetMemberTypeName(AppFun.IsNull(Field("rate"), 0)) & ChrW(8220) & "以上级别的会员阅读，如果你想要阅读此文，你可以<a href=""../" & AppConst.UserPath & "/rega.aspx""><strong><u>注册</u></strong></a>成为本站会员并升级为" & AppFun.GetMemberTypeName(AppFun.IsNull(Field("rate"), 0)) & "。</td>"
                htmlcode &= vbNewLine & "</tr>"
                htmlcode &= vbNewLine & "</table>"
            End If

        End If
        Return htmlcode
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ArticleContent"
        End Get
    End Property

    Public Overrides ReadOnly Property Language() As solteTec.CodeLanguage
        Get
            Return solteTec.CodeLanguage.文章内容
        End Get
    End Property

    Public Overrides ReadOnly Property SQLSelect() As String
        Get
            Dim sql As String = ""
            ' Stripping \W leaves only letters, digits and underscores, which then form three
            ' table names. For example, "news" gives Asean_news, Asean_newsbigclass and
            ' Asean_newssmlclass.
            Dim model As String = Regex.Replace(CStr(Input(0)), "\W", "")
            ' Val turns Input(1) into a number, giving 0 for non-numeric text. The passed and
            ' deled filters are why hidden records reach GetTagHtml as EOF. The LEFT JOINs keep
            ' the article even when no class row matches, leaving ClassName or Smallname null.
            sql &= vbNewLine & "SELECT a.*, b.ClassName, s.Smallname FROM Asean_" & model & " a LEFT JOIN Asean_" & model & "bigclass b ON a.BigClassID = b.ID LEFT JOIN Asean_" & model & "smlclass s ON a.SmlClassid = s.ID WHERE a.passed=1 AND a.deled=0 AND a.id=" & Val(CStr(Input(1))) & ""
            Return sql
        End Get
    End Property
End Class
