Imports System.Text.RegularExpressions
Partial Public Class AppFun
    ''' <summary>
    ''' 页面静态化核心类（另一半在 AppFun.MakeProcess.vb）：处理结果，以及 [Products_n]、[Company_n]、
    ''' [Info_n]、[Classad_n] 列表标签。
    ''' </summary>
    ''' <remarks>
    ''' 四种标签与 [Shopping_n] 一样：按 id 从各自的设置表（Asean_tagproducts、Asean_tagcompany、
    ''' Asean_taginfo、Asean_tagclassad，列与 Asean_tagshopping 相同）读一行，再调用对应的
    ''' Create 函数。id 不存在时标签原样留在页面里。
    ''' </remarks>
    Partial Private Class MakeCore
        '---------------------属性-----------------------------
        ''' <summary>
        ''' 处理后的页面内容（Process 之后读取）
        ''' </summary>
        Public ReadOnly Property Content() As String
            Get
                ' Process rewrites _pageContent pass by pass, so reading Content before Process
                ' returns the text given to the constructor unchanged.
                Return _pageContent
            End Get
        End Property
        '---------------------其他-----------------------------
        Private Function ReplaceProductsTag(ByVal match As Match) As String
            ' The id comes from the regex group, which the [Products_n] pattern limits to digits,
            ' and it is handed to ExecCommand to fill the ? placeholder.
            Dim rs = DBMS.ExecCommand("SELECT * from Asean_tagproducts WHERE id=?", match.Groups(1).Value)
            Dim val As Object
            If rs.EOF Then
                ' This handler is called straight from Regex.Replace, not through InvalidFilter,
                ' so returning the match text keeps the tag in the page as it is.
                val = match.Value
            Else
                ' tagtype 2 为图片样式，其余（含空值）为文本样式。
                val = CreateProducts(pictureStyle:=IsNull(rs("tagtype").Value, 1) = 2, classes:=Nothing, rowCount:=IsNull(rs("Num").Value, 10), columnCount:=1, _
                                     textLength:=IsNull(rs("Text").Value, 30), intNavPic:=IsNull(rs("NavPic").Value, 1), isTuiJian:=IsTrue(rs("tjinfo").Value), isHot:=IsTrue(rs("hotinfo").Value), _
                                     showDate:=IsTrue(rs("TDate").Value), dateColor:=IsNull(rs("DateColor").Value, "#999999"), _
                                     picWidth:=IsNull(rs("Picwidth").Value, 130), picHeight:=IsNull(rs("Picheight").Value, 90))
            End If
            ' val is declared as Object, so the Create result is converted to String when it is
            ' returned.
            rs.Close()
            rs = Nothing
            Return val
        End Function

        Private Function ReplaceCompanyTag(ByVal match As Match) As String
            Dim rs = DBMS.ExecCommand("SELECT * from Asean_tagcompany WHERE id=?", match.Groups(1).Value)
            Dim val As Object
            If rs.EOF Then
                val = match.Value
            Else
                ' Each IsNull(column, default) pair falls back to the default when the column is
                ' null. For example, a null Num gives 10 listings and a null Picwidth gives 130.
                ' The row's Num goes into infoNum. columnCount is fixed at 1, so each listing gets
                ' its own table row, and classes is Nothing.
                val = CreateCompany(pictureStyle:=IsNull(rs("tagtype").Value, 1) = 2, classes:=Nothing, infoNum:=IsNull(rs("Num").Value, 10), columnCount:=1, _
                                    textLength:=IsNull(rs("Text").Value, 30), intNavPic:=IsNull(rs("NavPic").Value, 1), isTuiJian:=IsTrue(rs("tjinfo").Value), isHot:=IsTrue(rs("hotinfo").Value), _
                                    showDate:=IsTrue(rs("TDate").Value), dateColor:=IsNull(rs("DateColor").Value, "#999999"), _
                                    picWidth:=IsNull(rs("Picwidth").Value, 130), picHeight:=IsNull(rs("Picheight").Value, 90))
            End If
            rs.Close()
            rs = Nothing
            Return val
        End Function

        ''' <summary>
        ''' The settings row has no date format, text position or CSS classes, so CreateInfo keeps
        ''' its defaults for them. Dates print as M/d, text sits to the right of pictures, and the
        ''' class attributes are empty.
        ''' </summary>
        Private Function ReplaceInfoTag(ByVal match As Match) As String
            Dim rs = DBMS.ExecCommand("SELECT * from Asean_taginfo WHERE id=?", match.Groups(1).Value)
            Dim val As Object
            If rs.EOF Then
                val = match.Value
            Else
                ' 信息类别取默认值（所有）。
                val = CreateInfo(pictureStyle:=IsNull(rs("tagtype").Value, 1) = 2, classes:=Nothing, rowCount:=IsNull(rs("Num").Value, 10), columnCount:=1, _
                                 textLength:=IsNull(rs("Text").Value, 30), intNavPic:=IsNull(rs("NavPic").Value, 1), isTuiJian:=IsTrue(rs("tjinfo").Value), isHot:=IsTrue(rs("hotinfo").Value), _
                                 showDate:=IsTrue(rs("TDate").Value), dateColor:=IsNull(rs("DateColor").Value, "#999999"), _
                                 picWidth:=IsNull(rs("Picwidth").Value, 130), picHeight:=IsNull(rs("Picheight").Value, 90))
            End If
            rs.Close()
            rs = Nothing
            Return val
        End Function

        ''' <summary>
        ''' Process calls this once for each [Classad_n] match in a single replace pass, so any tag
        ''' text in the HTML it returns is not scanned again.
        ''' </summary>
        Private Function ReplaceClassAdTag(ByVal match As Match) As String
            Dim rs = DBMS.ExecCommand("SELECT * from Asean_tagclassad WHERE id=?", match.Groups(1).Value)
            Dim val As Object
            If rs.EOF Then
                val = match.Value
            Else
                ' 分类信息类别取默认值（不限）。
                val = CreateClassAd(pictureStyle:=IsNull(rs("tagtype").Value, 1) = 2, rowCount:=IsNull(rs("Num").Value, 10), columnCount:=1, _
                                    textLength:=IsNull(rs("Text").Value, 30), intNavPic:=IsNull(rs("NavPic").Value, 1), isTuiJian:=IsTrue(rs("tjinfo").Value), isHot:=IsTrue(rs("hotinfo").Value), _
                                    showDate:=IsTrue(rs("TDate").Value), dateColor:=IsNull(rs("DateColor").Value, "#999999"), _
                                    picWidth:=IsNull(rs("Picwidth").Value, 130), picHeight:=IsNull(rs("Picheight").Value, 90))
            End If
            ' The recordset is closed and released after a missing id too, because both branches
            ' reach this point.
            rs.Close()
            rs = Nothing
            Return val
        End Function
    End Class
End Class
