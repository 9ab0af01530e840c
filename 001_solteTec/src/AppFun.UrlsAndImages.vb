Imports System.Drawing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Web

Partial Public Class AppFun

#Region "数组"
    ''' <summary>
    ''' Builds JavaScript source with one "arrayName[i]=new Array(...);" statement per small class,
    ''' each ending in CRLF, with i counting from 0 in PSC_reorder descending order. Default items
    ''' are big class id, small class name and small class id, so a row with big id 3, id 12 and
    ''' name "Pumps" gives selectclass[0]=new Array("3","Pumps","12");. includeBigClassName is
    ''' checked first and wins over includeJifeng. It makes the label "big/small" and the value
    ''' "bigid|id". includeJifeng gives five items instead.
    ''' </summary>
    Public Shared Function GetSmallClassArray(Optional ByVal arrayName As String = "selectclass", Optional ByVal includeBigClassName As Boolean = False, Optional ByVal includeJifeng As Boolean = False) As String
        Dim connString, iiu2
        ' The LEFT JOIN keeps small classes that have no matching big class row, so the PBC_
        ' columns can be empty for them.
        connString = DBMS.Execute("SELECT b.PSC_bigid,b.id,a.PBC_name,b.PSC_Name,a.PBC_jifeng,b.PSC_jifeng FROM Asean_SmallClass b LEFT join Asean_BigClass a on(a.id=b.PSC_bigid) ORDER BY PSC_reorder DESC", 1, 1)
        iiu2 = 0
        Dim rcolor As Object = ""
        Do Until connString.eof

            If includeBigClassName Then
                rcolor = rcolor & arrayName & "[" & iiu2 & "]=new Array(""" & connString("PSC_bigid").Value & """,""" & connString("PBC_name").Value & "/" & connString("PSC_name").Value & """,""" & connString("PSC_bigid").Value & "|" & connString("id").Value & """);" & vbCrLf
            ElseIf includeJifeng Then
                rcolor = rcolor & arrayName & "[" & iiu2 & "]=new Array(""" & connString("PSC_bigid").Value & """,""" & connString("PSC_name").Value & """,""" & connString("PSC_name").Value & "," & connString("PSC_jifeng").Value & """,""" & connString("PBC_jifeng").Value & """,""" & connString("PBC_name").Value & """);" & vbCrLf
            Else
                rcolor = rcolor & arrayName & "[" & iiu2 & "]=new Array(""" & connString("PSC_bigid").Value & """,""" & connString("PSC_name").Value & """,""" & connString("id").Value & """);" & vbCrLf
            End If

            ' The row advances before the index grows, so index i always matches the i-th row
            ' read.
            connString.movenext()
            iiu2 = iiu2 + 1
        Loop
        ' Only the recordset is closed here; the connection it came from stays with the request or
        ' thread in DBMS.
        connString.close()
        connString = Nothing
        Return rcolor
    End Function

    ''' <summary>
    ''' Returns one option per small class, newest id first. valueColumn chooses which column fills
    ''' the value attribute, and the text is always PSC_name. An empty table gives "", from the
    ''' initial assignment that doubles as the return value.
    ''' </summary>
    Public Shared Function GetSmallClassOptions(Optional valueColumn As String = "id") As String
        GetSmallClassOptions = ""
        Dim rs = DBMS.Execute("Select * from Asean_SmallClass order by id desc", 1, 1)
        Do Until rs.eof
            GetSmallClassOptions = GetSmallClassOptions & "<option value=""" & rs(valueColumn).Value & """>" & rs("PSC_name").Value & "</option>" & vbCrLf
            rs.Movenext()
        Loop
        rs.Close()
        rs = Nothing
    End Function

    ''' <summary>
    ''' Uses the same JavaScript array format as GetSmallClassArray, but for three-level classes:
    ''' parent SmallClassID, ClassName, ID, ordered by id descending.
    ''' </summary>
    Public Shared Function GetThreeClassArray(Optional ByVal arrayName = "selectclass")
        Dim rs = DBMS.Execute("Select * from Asean_ThreeClass order by id desc", 1, 1)
        Dim gpcolor, iiu2
        iiu2 = 0
        gpcolor = ""
        Do Until rs.eof
            gpcolor = gpcolor & arrayName & "[" & iiu2 & "]=new Array(""" & rs("SmallClassID").Value & """,""" & rs("ClassName").Value & """,""" & rs("ID").Value & """);" & vbCrLf
            rs.movenext()
            iiu2 = iiu2 + 1
        Loop
        rs.close()
        rs = Nothing
        Return gpcolor
    End Function

    ''' <summary>
    ''' Lists the member classes owned by the user id from the cookie. Options are joined with no
    ''' separator, and the value attribute is written unquoted.
    ''' </summary>
    Public Shared Function GetMemberClassOptions()
        Dim options As Object
        options = ""
        ' Single quotes in the user id are doubled so the value stays inside the SQL string
        ' literal.
        Dim ws = DBMS.Execute("Select * From Asean_MemberClass Where MC_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' Order By id Desc", 1, 1)
        Do Until ws.Eof
            options = options & "<OPTION value=" & ws("id").Value & ">" & ws("MC_Name").Value & "</OPTION>"
            ws.MoveNext()
        Loop
        ws.Close()
        ws = Nothing
        Return options
    End Function
#End Region

    ''' <summary>
    ''' Returns the static page name from MakeHtml when static output applies, otherwise
    ''' pageName.aspx?id=…. A channel turns the result into an absolute URL. For example, id 25 in
    ''' channel "trade" with static output off gives SiteUrl/trade/detail.aspx?id=25; without a
    ''' channel the result is relative.
    ''' </summary>
    <PageTag("获取信息页链接地址")>
    Public Shared Function GetDetailUrl(detailId As Integer, Optional channel As String = Nothing, Optional pageName As String = Nothing, Optional checkMakeHtml As Boolean = True) As String

        Dim ret As String = ""
        If pageName Is Nothing Then
            pageName = "detail"
        End If

        ' JtHtml forces the static form even when checkMakeHtml is False; checkMakeHtml only
        ' controls whether MakeHtml.IsUsable is consulted.
        If AppConst.JtHtml OrElse (checkMakeHtml AndAlso MakeHtml.IsUsable) Then
            ret = MakeHtml.GetDetailHtml(detailId, pageName)
        Else
            ret = pageName & ".aspx?id=" & detailId
        End If
        If Not channel Is Nothing Then
            ret = String.Concat(AppConst.SiteUrl, "/", channel, "/", ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Unlike GetDetailUrl, the static form is used whenever MakeHtml.IsUsable is true, with no
    ''' flag to skip it.
    ''' </summary>
    <PageTag("获取小类链接地址")>
    Public Shared Function GetSortUrl(bigClassId As Integer, smallClassId As Integer, Optional channel As String = Nothing, Optional view As String = Nothing, Optional page As String = Nothing, Optional iType As String = Nothing) As String
        Dim ret As String = ""

        If AppConst.JtHtml OrElse MakeHtml.IsUsable Then
            ret = MakeHtml.GetSortHtml(smallClassId, iType, view, page)
        Else
            Dim extArg As String = "{0}.aspx?id={1}{2}{3}{4}"
            ' Query parts are appended in the order I_type, view, page, each only when it is not
            ' Nothing. For example, smallClassId 7 with view "2" gives sort.aspx?id=7&view=2.
            ret = String.Format(extArg, "sort", smallClassId, IIf(IsNothing(iType), "", "&I_type=" & iType), IIf(IsNothing(view), "", "&view=" & view), IIf(IsNothing(page), "", "&page=" & page))
        End If
        If Not channel Is Nothing Then
            ret = String.Concat(AppConst.SiteUrl, "/", channel, "/", ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Same scheme as GetSortUrl, keyed on the big class id and the list page. For example,
    ''' bigClassId 4 with page "3" gives list.aspx?id=4&amp;page=3.
    ''' </summary>
    <PageTag("获取大类链接地址")>
    Public Shared Function GetListUrl(bigClassId As Integer, Optional channel As String = Nothing, Optional view As String = Nothing, Optional page As String = Nothing, Optional iType As String = Nothing) As String
        Dim ret As String = ""

        If AppConst.JtHtml OrElse MakeHtml.IsUsable Then
            ret = MakeHtml.GetListHtml(bigClassId, iType, view, page)
        Else
            ret = String.Format("{0}.aspx?id={1}{2}{3}{4}", "list", bigClassId, IIf(IsNothing(iType), "", "&I_type=" & iType), IIf(IsNothing(view), "", "&view=" & view), IIf(IsNothing(page), "", "&page=" & page))
        End If
        If Not channel Is Nothing Then
            ret = String.Concat(AppConst.SiteUrl, "/", channel, "/", ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Fits the source image into imgWidth×imgHeight with its aspect ratio kept, saves the result
    ''' to saveFile, then hands sourceFile to CreateWaterMark.
    ''' </summary>
    Public Shared Sub CreateThumbnailImage(ByVal sourceFile As String, ByVal saveFile As String, ByVal imgWidth As Single, ByVal imgHeight As Single, ByVal watermark As String)
        Dim sourceImage As Image
        Dim scale
        Dim thumbImage As Image
        Dim callbackData As IntPtr
        ' A path is taken as virtual and mapped only when it has no ":" and contains "/" and does
        ' not already start with the application's physical root. So "/upload/a.jpg" is mapped and
        ' "C:\site\a.jpg" is kept. MapPath needs a current HttpContext.
        If InStr(sourceFile, ":") = 0 AndAlso InStr(sourceFile, "/") > 0 AndAlso Not sourceFile.StartsWith(HttpRuntime.AppDomainAppPath) Then
            sourceFile = HttpContext.Current.Server.MapPath(sourceFile)
        End If
        If InStr(saveFile, ":") = 0 AndAlso InStr(saveFile, "/") > 0 AndAlso Not saveFile.StartsWith(HttpRuntime.AppDomainAppPath) Then
            saveFile = HttpContext.Current.Server.MapPath(saveFile)
        End If
        sourceImage = Image.FromFile(sourceFile)
        Try
        ' The smaller ratio makes both sides fit. For example, 800×600 into 200×200 gives
        ' min(0.25, 0.333) = 0.25, so 200×150. A source smaller than the box gets a ratio above 1
        ' and is enlarged.
        scale = Math.Min(imgWidth / sourceImage.Width, imgHeight / sourceImage.Height)
        thumbImage = sourceImage.GetThumbnailImage(CInt(sourceImage.Width * scale), CInt(sourceImage.Height * scale), Nothing, callbackData)
        ' Creates the target folder when it does not exist yet, so Save can write into it.
        If Not Directory.Exists(Path.GetDirectoryName(saveFile)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(saveFile))
        End If
        thumbImage.Save(saveFile)
        Finally
            ' thumbImage is still Nothing when an exception is thrown before GetThumbnailImage
            ' returns, hence the check.
            If thumbImage IsNot Nothing Then thumbImage.Dispose()
            sourceImage.Dispose()
        End Try
        thumbImage = Nothing
        sourceImage = Nothing
        ' Must come after both Dispose calls: Image.FromFile keeps sourceFile locked until its
        ' image is disposed, and CreateWaterMark reopens, deletes and replaces that file.
        CreateWaterMark(sourceFile, watermark)
    End Sub

    ''' <summary>
    ''' Draws the watermark text centred in 24pt bold, then "SiteName  SiteUrl" in 16pt at the
    ''' bottom-right, 20 px in from both edges. The colour is any string ColorConverter accepts for
    ''' WaterMarkColor, such as "Red" or "#FF0000".
    ''' </summary>
    Public Shared Sub CreateWaterMark(ByVal sourceFile As String, ByVal watermark As String)
        Dim bakFile As String
        Dim markColor As Color
        Dim markBrush As Brush
        Dim markFont As Font
        Dim g As Graphics
        Dim img As Image = Image.FromFile(sourceFile)
        g = Graphics.FromImage(img)
        markFont = New Font("宋体", 24, FontStyle.Bold)
        Dim textSize As SizeF = g.MeasureString(watermark, markFont)
        markColor = CType(New ColorConverter().ConvertFromString(AppConst.WaterMarkColor), Color)
        markBrush = New SolidBrush(markColor)
        ' The image is written to a .bak sibling because the open Image holds sourceFile locked;
        ' the swap happens after disposal.
        bakFile = Path.ChangeExtension(sourceFile, ".bak")
        Try
            ' Clears attributes such as read-only so the File.Delete below can succeed.
            File.SetAttributes(sourceFile, FileAttributes.Normal)
            ' For example, a 400×300 image with text measuring 200×40 is drawn at (100, 130).
            g.DrawString(watermark, markFont, markBrush, (img.Width - textSize.Width) / 2, (img.Height - textSize.Height) / 2)
            watermark = AppConst.SiteName & "  " & AppConst.SiteUrl
            ' The first font is disposed before the variable is replaced, so the Finally block
            ' disposes only the second one.
            markFont.Dispose()
            markFont = New Font("宋体", 16, FontStyle.Bold)
            textSize = g.MeasureString(watermark, markFont)
            ' For example, a 400×300 image with text measuring 180×25 is drawn at (200, 255).
            g.DrawString(watermark, markFont, markBrush, img.Width - 20 - textSize.Width, img.Height - 20 - textSize.Height)
            ' RawFormat keeps the original encoding, so a JPEG stays a JPEG despite the .bak
            ' extension.
            img.Save(bakFile, img.RawFormat)
        Finally
            markBrush.Dispose()
            markFont.Dispose()
            g.Dispose()
            img.Dispose()
        End Try
        ' Runs only when the Try block succeeded, after img is disposed and the lock is released.
        File.Delete(sourceFile)
        File.Move(bakFile, sourceFile)
    End Sub

    ''' <summary>
    ''' The {n} placeholders are filled by DBMS's String.Format step. The untyped arguments are
    ''' turned into strings with CStr, and the owner is the cookie user id.
    ''' </summary>
    Public Shared Sub SaveFilenameToUserPic(ByVal StrFileName, ByVal Strfilename_small, ByVal FileSize)
        Dim sql As String = "Insert into Asean_memberpic (P_Filename,P_Filename_small,P_FileSize,P_Userid) values('{0}','{1}','{2}','{3}')"
        DBMS.ExecNonQuery(sql, New String() {CStr(StrFileName), CStr(Strfilename_small), CStr(FileSize), AppConst.CookieUserID})
    End Sub

    ''' <summary>
    ''' Counts worksbox rows whose reid is the current cookie user. The result is the untyped
    ''' ExecScalar value.
    ''' </summary>
    Public Shared Function GetWorkResumeCount()
        Return DBMS.ExecScalar("Select Count(ID) As InfoCount From Asean_worksbox Where reid='" & Replace(AppConst.CookieUserID, "'", "''") & "'")
    End Function

    ''' <summary>
    ''' Short form with no page object, no callbacks and processOther False.
    ''' </summary>
    Public Shared Function MakePageContext(ByVal sfso As String, ByVal isHtml As Boolean) As String
        Return MakePageContext(Nothing, sfso, isHtml, Nothing, Nothing, False)
    End Function

    ''' <summary>
    ''' Both callbacks are assigned before Process is called, and Content is read only after Process
    ''' returns.
    ''' </summary>
    Public Shared Function MakePageContext(ByVal page As Object, ByVal sfso As String, Optional ByVal isHtml As Boolean = True, Optional ByVal replacePropertyCallback As MatchEvaluator = Nothing, Optional ByVal replaceFunctionCallback As MatchEvaluator = Nothing, Optional ByVal processOther As Boolean = False) As String
        Dim core As New MakeCore(page, sfso, isHtml, processOther)
        core.ReplacePropertyCallback = replacePropertyCallback
        core.ReplaceFunctionCallback = replaceFunctionCallback
        core.Process()
        Return core.Content
    End Function

End Class
