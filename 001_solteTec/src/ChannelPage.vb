''' <summary>
''' Base for channel pages that exposes request- and database-derived values as properties, each
''' computed on first read and cached in lstVariable under its own key so later reads in the same
''' page reuse it. Channel comes from AppFun.GetChannel and feeds ChannelName and the channel-table
''' lookups in GetProperty. The category ids form a chain: ThreeClassId takes the "id" query value
''' only on the page named "three", SmallClassId takes it on "sort" or else looks up the small class
''' of ThreeClassId, and BigClassId takes it on "list" or else looks up the big class of
''' SmallClassId. The class names are then fetched by those ids. Helpers for highlighting search
''' terms and member logos complete the class.
''' </summary>
Public MustInherit Class ChannelPage
    Inherits VariablePage

    ''' <summary>频道名称</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property Channel() As String
        Get
            ' The first read stores the value, so later reads in the same page return the cached
            ' value without calling AppFun again.
            If Not lstVariable.Keys.Contains("Channel") Then
                lstVariable.Add("Channel", AppFun.GetChannel(Nothing))
            End If

            Return lstVariable.Item("Channel")
        End Get
    End Property

    ''' <summary>所属频道支持的交易类型</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property ChannelType() As String
        Get
            If Not lstVariable.Keys.Contains("ChannelType") Then
                lstVariable.Add("ChannelType", GetProperty("ChannelType"))
            End If

            Return lstVariable.Item("ChannelType")
        End Get
    End Property

    ''' <summary>
    ''' Reads the channel's "ID" column through GetProperty and caches it, and the cached value is
    ''' returned as an Integer.
    ''' </summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property ChannelId() As Integer
        Get
            If Not lstVariable.Keys.Contains("ChannelId") Then
                lstVariable.Add("ChannelId", GetProperty("ID"))
            End If

            Return lstVariable.Item("ChannelId")
        End Get
    End Property

    ''' <summary>频道中文名</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property ChannelName() As String
        Get
            If Not lstVariable.Keys.Contains("ChannelName") Then
                lstVariable.Add("ChannelName", AppFun.GetChannelName(Channel))
            End If

            Return lstVariable.Item("ChannelName")
        End Get
    End Property

    ''' <summary>
    ''' 本网站列表页面上方显示的菜单（topcontent）的标题
    ''' </summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property ChannelSortName() As String
        Get
            If Not lstVariable.Keys.Contains("ChannelSortName") Then
                lstVariable.Add("ChannelSortName", GetProperty("C_sortname"))
            End If

            Return lstVariable.Item("ChannelSortName")
        End Get
    End Property

    ''' <summary>加亮显示的格式</summary>
    Protected ReadOnly Property HighlightFormat()
        Get
            ' $1 is the first capture group of the pattern Highlight builds, so each match is
            ' wrapped as it appears in the text, in its original case.
            Return "<font color='ff0000'><b>$1</b></font>"
        End Get
    End Property

    ''' <summary>获取指定频道的属性（来自System_Channel）</summary>
    ''' <param name="column">所需获取的字段名</param>
    <PageTagAttribute()> _
    Protected Function GetProperty(ByVal column As String) As String
        ' Each call goes to AppFun.GetChannelProperty with the current Channel, so the cached
        ' properties above store their own results rather than relying on this function.
        Return AppFun.GetChannelProperty(Channel, column, "C_dir")
    End Function

    ''' <summary>指定字符加亮显示指定内容</summary>
    ''' <param name="strText">要加亮的字符串</param>
    ''' <param name="strFind">要加亮的内容</param>
    Protected Function Highlight(ByVal strText As String, ByVal strFind As String) As String
        If AppFun.IsNull(strText) OrElse AppFun.IsNull(strFind) Then Return strText

        ' Each run of spaces, commas, % _ and the listed regex metacharacters becomes one "|", so
        ' the search text turns into an alternation of plain words, for example "led, lamp*"
        ' becomes "led|lamp|".
        strFind = Text.RegularExpressions.Regex.Replace(strFind, "[ ,%_\[\]\(\)\{\}\^\$\\\+\*\.\?]+", "|")
        ' Collapses pipes that were already in the input or were left next to each other, for
        ' example "a||b" becomes "a|b".
        strFind = Text.RegularExpressions.Regex.Replace(strFind, "\|+", "|")
        strFind = strFind.Trim("|"c)
        ' Input made only of separators, such as "%%", leaves nothing, and an empty group would
        ' match at every position, so the text is returned unchanged.
        If strFind.Length = 0 Then Return strText
        strFind = "(" + strFind + ")"

        strText = Text.RegularExpressions.Regex.Replace(strText, strFind, HighlightFormat, Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return strText
    End Function

    ''' <summary>根据STRM_Habitus获取会员的身份标识</summary>
    Protected Function GetMemberTypeLogo(ByVal STRM_Habitus As Integer)
        ' Only 6 and 11 produce an image tag built from AppConst.SiteUrl; 3 and any other value
        ' give an empty string.
        Select Case STRM_Habitus
            Case 3 '基本会员
                Return ""
            Case 6 '正式会员
                Return "&nbsp;<img src='" & AppConst.SiteUrl & "/images/smalllogo.gif' alt='" & AppConst.SiteNameFW & "会员'>"

            Case 11 '金牌供应商
                Return "&nbsp;<img src='" & AppConst.SiteUrl & "/images/goldlogo.gif' alt='金牌供应商'>"

            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>大栏目ID</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property BigClassId() As Integer
        Get
            If Not lstVariable.Keys.Contains("BigClassId") Then
                Dim value = AppFun.IsNull(Request("id"), 0)
                ' Only on the "list" page is a positive id taken as the big class itself;
                ' elsewhere it comes from SmallClassId, which may come from ThreeClassId. For
                ' example, on three.aspx?id=5 one read runs two queries: Asean_ThreeClass row 5,
                ' then that row's small class in Asean_SmallClass.
                If value <= 0 OrElse PageName <> "list" Then
                    value = DBMS.ExecScalar("SELECT PSC_BigId FROM Asean_SmallClass WHERE ID=" & SmallClassId)
                End If

                ' AppFun.IsNull with a default of 0 is applied so that an empty lookup result is
                ' stored as 0.
                lstVariable.Add("BigClassId", AppFun.IsNull(value, 0))
            End If

            Return lstVariable.Item("BigClassId")
        End Get
    End Property

    ''' <summary>小栏目ID</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property SmallClassId() As Integer
        Get
            If Not lstVariable.Keys.Contains("SmallClassId") Then
                Dim value = AppFun.IsNull(Request("id"), 0)
                If value <= 0 OrElse PageName <> "sort" Then
                    value = DBMS.ExecScalar("SELECT SmallClassId FROM Asean_ThreeClass WHERE ID=" & ThreeClassId)
                End If
                lstVariable.Add("SmallClassId", AppFun.IsNull(value, 0))
            End If

            Return lstVariable.Item("SmallClassId")
        End Get
    End Property

    ''' <summary>细栏目ID</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property ThreeClassId() As Integer
        Get
            If Not lstVariable.Keys.Contains("ThreeClassId") Then
                ' The default is -1 rather than 0, and on any page other than "three" the value is
                ' forced to -1, so SmallClassId's lookup there uses ID=-1.
                Dim value = AppFun.IsNull(Request("id"), -1)
                If PageName <> "three" Then value = -1
                lstVariable.Add("ThreeClassId", value)
            End If

            Return lstVariable.Item("ThreeClassId")
        End Get
    End Property

    ''' <summary>具体信息ID</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property DetailId() As Integer
        Get
            If Not lstVariable.Keys.Contains("DetailId") Then
                ' Like ThreeClassId, this is -1 except on the "detail" page.
                Dim value = AppFun.IsNull(Request("id"), -1)
                If PageName <> "detail" Then value = -1
                lstVariable.Add("DetailId", value)
            End If

            Return lstVariable.Item("DetailId")
        End Get
    End Property

    ''' <summary>大类名称</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property BigClassName() As String
        Get
            If Not lstVariable.Keys.Contains("BigClassName") Then
                Dim value = DBMS.ExecScalar("select PBC_name from Asean_BigClass where ID=" & BigClassId)
                ' Replace strips every space from the stored name, not only leading and trailing
                ' ones.
                lstVariable.Add("BigClassName", Replace(value, " ", ""))
            End If

            Return lstVariable.Item("BigClassName")
        End Get
    End Property

    ''' <summary>小类名称</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property SmallClassName() As String
        Get
            If Not lstVariable.Keys.Contains("SmallClassName") Then
                Dim value = DBMS.ExecScalar("select PSC_name from Asean_SmallClass where ID=" & SmallClassId)
                lstVariable.Add("SmallClassName", Replace(value, " ", ""))
            End If

            Return lstVariable.Item("SmallClassName")
        End Get
    End Property

    ''' <summary>当前浏览视图</summary>
    Protected ReadOnly Property ViewType() As String
        Get
            Return AppFun.IsNull(Request("view"), "default")
        End Get
    End Property

    <PageTagAttribute()> _
    Protected ReadOnly Property PageName() As String
        Get
            ' The physical file name is lower-cased and has no extension, for example
            ' ".../List.aspx" gives "list", and the id properties compare against this value.
            Return IO.Path.GetFileNameWithoutExtension(Request.PhysicalPath).ToLower
        End Get
    End Property

    ''' <summary>行业名称</summary>
    Protected ReadOnly Property ThreeClassName() As String
        Get
            If Not lstVariable.Keys.Contains("ThreeClassName") Then
                Dim value = DBMS.ExecScalar("select ClassName from Asean_ThreeClass where ID=" & ThreeClassId)
                lstVariable.Add("ThreeClassName", Replace(value, " ", ""))
            End If

            Return lstVariable.Item("ThreeClassName")
        End Get
    End Property

    ''' <summary>获取当前页码数</summary>
    <PageTagAttribute()> _
    Protected ReadOnly Property PageNum() As Integer
        Get
            ' Val reads leading digits and gives 0 for non-numeric text, so "3x" gives 3 and "abc"
            ' gives 0.
            Return Val(AppFun.IsNull(Request("page"), "1"))
        End Get
    End Property
End Class
