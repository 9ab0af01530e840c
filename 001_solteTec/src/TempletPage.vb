' Renders a page by filling an HTML template file, chosen per channel and page class, and writing
' the result straight to the response. When loading completes, the page works out a template id
' from the request's file name and class ids. It maps that id to a file name through an XML
' settings file, falling back to the page name plus .html. AppFun.MakePageContext then replaces
' placeholders, taking values first from the open Recordsets, then from page properties, then from
' ReplacePropertyCallback. The accreditation markup goes in before </head>, and subclasses supply
' class ids, counts and company rows through overridable members whose base versions return 0 or
' Nothing.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web

Public MustInherit Class TempletPage
    Inherits ChannelPage

    Protected Overrides Sub OnPreLoad(e As EventArgs)
        MyBase.OnPreLoad(e)
    End Sub

    ''' <summary>
    ''' Group 1 of the match holds a name. The first open, non-EOF recordset with a field of that
    ''' name (compared case-insensitively) supplies its current-row value, or Nothing when the value
    ''' is DBNull.
    ''' </summary>
    Private Function ReplaceFieldValue(ByVal match As Match) As String
        For Each rs In Recordsets
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen AndAlso Not rs.EOF Then
                For i As Integer = 0 To rs.Fields.Count - 1
                    If String.Compare(rs.Fields(i).Name, match.Groups(1).Value, True) = 0 Then
                        If rs.Fields(i).Value Is DBNull.Value Then
                            Return Nothing
                        Else
                            Return CStr(rs.Fields(i).Value)
                        End If
                    End If
                Next
            End If
        Next
        ' With no matching field, a page property of that name is tried, then the callback. If
        ' both give Nothing, the match text is returned unchanged, so the placeholder stays in the
        ' output.
        Dim props As Object = AppFun.DynamicGetPropertyValue(Me.GetType(), Me, match.Groups(1).Value)
        If props IsNot Nothing Then
            Return props
        Else
            If ReplacePropertyCallback IsNot Nothing Then
                props = ReplacePropertyCallback(match)
                If props IsNot Nothing Then
                    Return props
                End If
            End If
            Return match.Value
        End If
    End Function

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Created on first access, so subclasses can add recordsets any time before OnLoadComplete.
    ''' Their order matters, because the first recordset holding a field wins.
    ''' </summary>
    Public ReadOnly Property Recordsets As IList(Of Adodb.Recordset)
        Get
            If rses Is Nothing Then
                rses = New List(Of Adodb.Recordset)
            End If
            Return rses
        End Get
    End Property
    Private rses As IList(Of Adodb.Recordset)

    Public ReplacePropertyCallback As MatchEvaluator
    Public ReplaceFunctionCallback As MatchEvaluator

    ''' <summary>
    ''' Runs after the load handlers, so recordsets filled during Load are available. When no
    ''' template file exists, it returns without writing anything itself.
    ''' </summary>
    Protected Overrides Sub OnLoadComplete(e As EventArgs)
        MyBase.OnLoadComplete(e)
        Dim rexp As Match
        Dim fileFullName = GetTempletFile()
        If AppFun.IsNull(fileFullName) Then
            Return
        End If
        ' The template is read in the system default encoding, so template files must be saved in
        ' that encoding.
        Dim cont As String = File.ReadAllText(fileFullName, System.Text.Encoding.Default)
        cont = AppFun.MakePageContext(Me, cont, True, AddressOf ReplaceFieldValue, ReplaceFunctionCallback, False)
        ' The first </head>, matched case-insensitively, becomes the accreditation output, a line
        ' break and </head>. Without a head close tag, the output is appended at the end.
        rexp = Regex.Match(cont, "</head>", RegexOptions.IgnoreCase)
        If rexp.Success Then
            cont = cont.Substring(0, rexp.Index) & rexp.Result(solteTec.Accredit.CheckAccredit() & "" & vbCrLf & "</head>") & cont.Substring(rexp.Index + rexp.Length)
        Else
            cont &= solteTec.Accredit.CheckAccredit()
        End If
        Response.Write(cont)
        ' Ending the response keeps the page's own markup from following the template.
        Response.End()
    End Sub

    ''' <summary>
    ''' 获取模板文件全称
    ''' </summary>
    Private Function GetTempletFile() As String
        ' A missing id shows an alert and ends the response, so the lookup below is not reached
        ' with a null id.
        Dim templetId As Object = GetTempletId()
        If AppFun.IsNull(templetId) Then
            AppFun.ShowAlertMessage("未指定行业分类代码！")
            Response.End()
        End If
        Dim templetFile As Object = GetClassTemplet(CType(templetId, String))
        ' A class without an entry in the settings file falls back to the page name, e.g. page
        ' index uses index.html in the channel folder.
        If AppFun.IsNull(templetFile) Then
            templetFile = PageName & ".html"
        End If
        templetFile = Path.Combine(TempletFolder, CStr(templetFile))
        ' Nothing means there is no template, both for OnLoadComplete and for CheckAccredit.
        If Not File.Exists(CStr(templetFile)) Then
            Return Nothing
        End If
        Return templetFile
    End Function

    Private ReadOnly Property TempletFolder As String
        Get
            ' Templates live under the site root in MBPath plus the channel name, e.g. MBPath\info
            ' for channel info.
            Return Path.Combine(AppConst.SiteRootPath, AppConst.MBPath & "\" & Channel)
        End Get
    End Property

    Private Shared ReadOnly Property TempletSettingFile As String
        Get
            Return System.Web.HttpContext.Current.Server.MapPath("~/App_Data/ClassTemplet.xml")
        End Get
    End Property

    Protected Overrides ReadOnly Property CheckAccredit() As Boolean
        Get
            ' True exactly when no template file is found. Each read calls GetTempletFile again,
            ' which reloads the settings file.
            Return AppFun.IsNull(GetTempletFile())
        End Get
    End Property

    ''' <summary>
    ''' 获取当前页面对应的模板ID
    ''' </summary>
    Private Function GetTempletId() As String
        ' The id starts as the requested file's name without extension, e.g. detail for
        ' detail.aspx.
        Dim id As Object = Path.GetFileNameWithoutExtension(Request.PhysicalPath)
        ' For the four catalogue channels, the id is the page name plus a class id, e.g. list with
        ' BigClassId 12 gives list.12. Other page names there give Nothing, which triggers the
        ' alert, and other channels use the bare name.
        Select Case Channel
            Case "info", "products", "shopping", "company"
                Select Case LCase(id)
                    Case "index"
                        Return "index"
                    Case "search"
                        Return "search"
                    Case "detail"
                        If ThreeClassId > -1 Then
                            Return id & "." & ThreeClassId
                        Else
                            ' The query id is parsed as an integer, giving 0 when absent or not
                            ' numeric. It is mapped through GetThreeClassId and stored as variable
                            ' ThreeClassId, e.g. ?id=abc gives 0, then 0 from the base method,
                            ' then detail.0.
                            Dim bid As Object = AppFun.IsNull(Request.QueryString("id"), 0)
                            Dim detailId As Integer
                            Integer.TryParse(CStr(bid), detailId)
                            bid = GetThreeClassId(detailId)
                            SetVariable("ThreeClassId", bid)
                            Return id & "." & bid
                        End If
                    Case "three"
                        Return id & "." & ThreeClassId
                    Case "sort"
                        Return id & "." & SmallClassId
                    Case "list"
                        Return id & "." & BigClassId
                    Case Else
                        Return Nothing
                End Select
            Case Else
                Return id
        End Select
    End Function

    ''' <summary>
    ''' 获取三级ID
    ''' </summary>
    Protected Overridable Function GetThreeClassId(ByVal detailId As Integer) As Integer
        ' The base returns 0; subclasses map a detail record id to its third-level class.
        Return 0
    End Function

    ''' <summary>
    ''' 获取行业使用的模板文件名
    ''' </summary>
    ''' <param name="classId">行业分类代码</param>
    Public Shared Function GetClassTemplet(ByVal classId As String) As String
        ' Gives Nothing when the settings file is missing, the class has no element, or the
        ' element's text is empty.
        If Not File.Exists(TempletSettingFile) Then
            Return Nothing
        End If
        Dim xml As New Xml.XmlDocument
        xml.Load(TempletSettingFile)
        ' Takes the first class element under a classes element whose id attribute equals classId.
        Dim node As Xml.XmlNode = xml.SelectSingleNode("//classes/class[@id='" & classId & "']")
        If node Is Nothing OrElse AppFun.IsNull(node.InnerText) Then
            Return Nothing
        End If
        Return node.InnerText
    End Function

    ''' <summary>
    ''' 设置行业使用的模板文件名
    ''' </summary>
    ''' <param name="classId">行业分类代码</param>
    ''' <param name="templetName">模板文件名</param>
    Public Shared Sub SetClassTemplet(ByVal classId As String, ByVal templetName As String)
        ' Starts from an empty classes root when no settings file exists yet, so the first save
        ' creates it.
        Dim xml As New Xml.XmlDocument
        If File.Exists(TempletSettingFile) Then
            xml.Load(TempletSettingFile)
        Else
            xml.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><classes></classes>")
        End If
        Dim node2 As Xml.XmlElement = xml.SelectSingleNode("classes")
        Dim node As Xml.XmlElement = xml.SelectSingleNode("classes/class[@id='" & classId & "']")

        ' An empty name with no existing entry changes nothing, so the file is not written.
        If AppFun.IsNull(templetName) AndAlso node Is Nothing Then
            Return
        End If

        ' An empty name removes the entry. Otherwise a new class element is appended or the
        ' existing text is replaced.
        If AppFun.IsNull(templetName) Then
            node2.RemoveChild(node)
        Else
            If node Is Nothing Then
                node = node2.AppendChild(xml.CreateElement("class"))
                node.SetAttribute("id", classId)
                node.InnerText = templetName
            Else
                node.InnerText = templetName
            End If
        End If

        If File.Exists(TempletSettingFile) Then
            ' Resets attributes such as read-only, so Save can overwrite the file.
            File.SetAttributes(TempletSettingFile, FileAttributes.Normal)
        End If
        xml.Save(TempletSettingFile)
    End Sub

    ''' <summary>
    ''' 获取二级行业表
    ''' </summary>
    <PageTag("获取二级行业表")>
    Protected Function GetSmallList(ByVal columnNum As Integer, Optional ByVal showCounts As Boolean = True) As String
        ' i counts cells from 1, and a row break follows every columnNum cells, e.g. columnNum 4
        ' lays the links out four per row.
        Dim i As Object = 1
        ' Lists the small classes of the current big class, ordered by PSC_reorder and then by
        ' descending id.
        Dim rs As Object = DBMS.Execute("select * from Asean_SmallClass where PSC_bigid=" & BigClassId & " order by PSC_reorder Asc,id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim html As Object = "<table width=""100%"" cellpadding=""0"" cellspacing=""0"" border=""0""><tr>"
        While Not rs.eof
            html = html & "<td width=""10%"" height=""23"" >·<a href=""" & AppFun.GetSortUrl(BigClassId, rs("id").Value) & """ class=""0008"">" & HttpUtility.HtmlEncode(rs("PSC_name").Value) & "</a>"
            If showCounts Then
                ' The count comes from GetSmallClassCount, which is 0 unless overridden.
                html = html & "(" & GetSmallClassCount(rs("id").Value) & ")"
            End If
            html = html & "</td>"
            If i Mod columnNum = 0 Then
                html = html & "</tr><tr>"
            End If
            i = i + 1
            rs.movenext()
        End While
        rs.close()
        rs = Nothing
        html = html & "</tr></table>"
        Return html
    End Function

    ''' <summary>
    ''' 获取指定二级ID下信息数
    ''' </summary>
    Protected Overridable Function GetSmallClassCount(ByVal smallClassId As Integer) As Integer
        ' The base returns 0; subclasses supply the number of entries in the small class.
        Return 0
    End Function

    Protected Function GetCompanyLink(ByVal intHabitus As Integer, ByVal companyId As Integer, ByVal userId As String, ByVal companyName As String, Optional ByVal textLength As Integer = 28, Optional ByVal highlightText As String = Nothing) As Object
        ' The visible text is shortened to textLength with an ellipsis, HTML-encoded and then
        ' highlighted. The title attribute carries the full encoded name.
        Dim url As Object = AppFun.GetCompanyUrl(intHabitus, companyId, userId, False)
        Dim text As Object = AppFun.FixedLenText(companyName, textLength, "…")
        text = Highlight(HttpUtility.HtmlEncode(CStr(text)), highlightText)
        Return String.Format("<a href=""{0}"" title=""{1}"" target=""_blank"">{2}</a>", HttpUtility.HtmlAttributeEncode(CStr(url)), HttpUtility.HtmlEncode(companyName), text) & vbCrLf
    End Function

    <PageTag>
    Protected Function GetTopCompany(Optional ByVal rowcount As Integer = 10, Optional ByVal highlightText As String = Nothing) As String
        Dim noData As Boolean
        Dim rs As Adodb.Recordset = GetTopCompanyRecordset(rowcount)
        ' With no recordset or no rows, one block linking to the site stands in for the company
        ' list.
        noData = rs Is Nothing OrElse rs.EOF
        Dim html As Object = ""
        Do
            html = html & "        <table style='background-color:#E4E4E4; width:98%; margin-top:10px'  border='0' cellpadding='3' cellspacing='1'>" & vbCrLf
            html = html & "          <tr>" & vbCrLf
            html = html & "            <td style='background-color:#FFFFFF' valign='top'><table style='width:98%'  border='0' cellspacing='0' cellpadding='0'>" & vbCrLf
            html = html & "                <tr>" & vbCrLf
            html = html & "                  <td style='height:26; width:5%'>&nbsp;</td>" & vbCrLf
            html = html & "                  <td style='width:95%' class='Font14b'>" & vbCrLf
            If noData Then
                html = html & "<a href=""" & AppConst.SiteUrl & """ title=""" & AppConst.SiteTitle & """ target=""_blank"">" & AppConst.SiteName & "</a>"
            Else
                html = html & GetCompanyLink(CInt(rs.Fields("M_Habitus").Value), CInt(rs.Fields("id").Value), CStr(rs.Fields("C_userid").Value), CStr(rs.Fields("C_Name").Value), 24, highlightText) & vbCrLf
            End If
            html = html & "            </td>" & vbCrLf
            html = html & "                </tr>" & vbCrLf
            html = html & "                <tr>" & vbCrLf
            html = html & "                  <td>&nbsp;</td>" & vbCrLf
            If noData Then
                html = html & "                  <td><font color='#666666'>" & AppConst.SiteTitle & "</font></td>" & vbCrLf
            Else
                html = html & "                  <td><font color='#666666'>" & HttpUtility.HtmlEncode(rs.Fields("C_PurveyProducts").Value) & "</font></td>" & vbCrLf
            End If
            html = html & "                </tr>" & vbCrLf
            html = html & "            </table></td>" & vbCrLf
            html = html & "          </tr>" & vbCrLf
            html = html & "        </table>" & vbCrLf
            If noData Then
                Exit Do
            End If
            rs.MoveNext()
            If rs.EOF Then
                Exit Do
            End If
        Loop While Not rs.EOF
        ' A spacer table is always appended after the blocks.
        html = html & "<table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td style=""height:10""></td></tr></table>"
        If rs IsNot Nothing Then
            rs.Close()
            rs = Nothing
        End If
        Return html
    End Function

    ''' <summary>
    ''' The base returns Nothing, so only the site block shows. Overrides return a recordset with
    ''' M_Habitus, id, C_userid, C_Name and C_PurveyProducts columns.
    ''' </summary>
    Protected Overridable Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Return Nothing
    End Function

End Class
