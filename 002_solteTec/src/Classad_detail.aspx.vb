''' <summary>
''' Shows one classified ad, looked up by the numeric "id" parameter among rows with mark=1.
''' Page_Load opens rs once, and the tag functions InfoTitle, InfoPicture and InfoPeriod each format
''' fields from its current row. Page_Loaded closes rs and then the connection.
''' </summary>
Public Class classad_detail
    Inherits TempletPage
    Protected rs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim adId As Long = 0
        ' TryParse leaves adId at 0 when id is missing or not numeric, so the query always
        ' receives a number.
        Long.TryParse(Request("id"), adId)
        rs = DBMS.Execute("select * from Asean_classad where mark=1 and adid=" & adId, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Recordsets.Add(rs)
    End Sub

    <PageTag()> _
Protected Function GetListType()
        Dim ltype As New classad_index.ClassListType()
        Return ltype.GetListType()
    End Function

    <PageTag("信息标题")> _
Protected Function InfoTitle() As String
        On Error Resume Next
        Dim str As String = ""
        If rs.EOF Then
            str &= vbCrLf & "<font color=#ff0000>对不起，没有找到符合条件的信息内容！</font>"
        Else
            str &= vbCrLf & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            str &= vbCrLf & "<tr>"
            str &= vbCrLf & "<td style=""background-color:#FFFFFF; height:24"">&nbsp;标题："
            If rs.Fields("cu").Value = "yes" Then
                str &= vbCrLf & "<b><font style=""font-size:14px"""
                If rs.Fields("color").Value <> "" Then str &= vbCrLf & "color=""" & rs.Fields("color").Value & """"
                str &= vbCrLf & ">" & rs.Fields("title").Value & "</font></b>"
            Else
                str &= vbCrLf & "<font style=""font-size:14px"""
                If rs.Fields("color").Value <> "" Then str &= vbCrLf & "color=""" & rs.Fields("color").Value & """"
                str &= vbCrLf & ">" & rs.Fields("title").Value & "</font>"
            End If
            str &= vbCrLf & "<font color=""#FF0000"">&nbsp;(点击：" & rs.Fields("hits").Value & ")</font></td>"
            ' The category link targets type.html or type.aspx depending on AppConst.JtHtml. The
            ' type name is URL-encoded in the query string but shown as-is in the link text.
            str &= vbCrLf & "<td align=""right"">类别：<font color=""#FF0000"">[<a href=""type." & IIf(AppConst.JtHtml, "html", "aspx") & "?name=" & Server.UrlEncode(rs.Fields("type").Value) & """>" & rs.Fields("type").Value & "</a>]</font></td>"
            str &= vbCrLf & "</tr>"
            str &= vbCrLf & "</table>"
        End If
        Return str
    End Function

    <PageTag("视图链接")> _
    Protected Function InfoPicture() As String
        On Error Resume Next
        Dim str As String = ""
        If AppFun.IsNull(rs.Fields("pic").Value) Then
            str &= vbCrLf & "暂无图片"
        Else
            ' A pic value containing "://" is used unchanged. Anything else is treated as a file
            ' name, so "x.jpg" becomes "/upload/classad/x.jpg" in both the link and the image.
            str &= vbCrLf & "<a href=""" & IIf(InStr(rs.Fields("pic").Value, "://") > 0, rs.Fields("pic").Value, "/upload/classad/" & rs.Fields("pic").Value) & """ target=""_blank""><img src=""" & IIf(InStr(rs.Fields("pic").Value, "://") > 0, rs.Fields("pic").Value, "/upload/classad/" & rs.Fields("pic").Value) & """ border=""0"" width=""180"" height=""123"" style=""float:right;"" /></a>"
        End If
        Return str
    End Function

    <PageTag("信息有效期")> _
Protected Function InfoPeriod() As String
        On Error Resume Next
        Dim str As String = ""
        If AppFun.IsTrue(rs.Fields("ontop").Value) Then
            str &= vbCrLf & "<font color=""#FF0000"">　固顶信息：</font> <font color=""#008000"">有效期还有" & DateDiff("d", Today, rs.Fields("stop").Value) & "天</font>"
        ElseIf AppFun.IsTrue(rs.Fields("money").Value) Then
            str &= vbCrLf & "<img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/gojump01.gif"" width=""16"" height=""16"" /> <font color=""" & AppConst.SkinColor & """>　竞价信息：</font> <font color=""#008000"">有效期还有" & DateDiff("d", Today, rs.Fields("stop").Value) & "天</font>"
        Else
            str &= vbCrLf & "<font color=""#008000"">↑有效期还有" & DateDiff("d", Today, rs.Fields("stop").Value) & "天↑</font>"
        End If
        Return str
    End Function


    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
