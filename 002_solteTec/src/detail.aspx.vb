''' <summary>
''' Renders the detail page for one listing. Page_Load checks the requested id, counts the view and
''' opens four recordsets: the listing itself, the poster's member row, the poster's company row,
''' and a ten-per-page set of the poster's other listings. The tag-bound methods and properties then
''' build HTML fragments from those recordsets, so they assume Page_Load has run and has already
''' stopped the response on a bad id. RecordList, RecordCount and Pagination share Strs and its
''' current page position, while the picture, detail and logo tags read rslist, rsm and rsc.
''' Page_Loaded closes all four recordsets and the connection, so it must come after every tag has
''' read them.
''' </summary>
Public Class Info_detail
    Inherits TempletPage

	''' <summary>
	''' Untyped fields filled in Page_Load: the listing's type (0 when null), the poster id reused
	''' by the three poster queries, and the value returned by AppFun.GetMemberHabitus.
	''' </summary>
	Protected I_type, I_userid, Habitus
	Protected rslist As ADODB.Recordset	'基本信息记录集
	Protected rsm As ADODB.Recordset	'会员信息
	Protected rsc As ADODB.Recordset	'公司信息
	''' <summary>
	''' The poster's listings with I_unit 1 or 2, newest first, positioned on the requested page;
	''' read by RecordList, RecordCount and Pagination.
	''' </summary>
	Protected Strs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim infoId As Long
        ' DetailId must parse as a Long, otherwise an alert is shown and Response.End stops the
        ' request, so infoId is always numeric when it is concatenated into the query below.
        If Not Long.TryParse(CStr(DetailId), infoId) Then
            AppFun.ShowAlertMessage("无效的信息编号！")
            Response.End()
        End If
        rslist = DBMS.Execute("select * from SQL_Info where id=" & infoId, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        ' A numeric id with no matching row gets the same alert and stop, so every later read of
        ' rslist has a current row.
        If rslist.EOF Then
            AppFun.ShowAlertMessage("无效的信息编号！")
            Response.End()
        End If

        '记录点击
        Dim hits
        ' The count is read from the view and incremented here; a null count is treated as 0, so
        ' the first view writes 1.
        hits = AppFun.IsNull(rslist.Fields("I_hits").Value, 0) + 1
        ' SQL_Info is a view, which SQLite cannot write through, so the hit goes to Asean_info.
        DBMS.ExecCommand("update Asean_info set I_hits=? where id=?", hits, infoId)

        I_type = AppFun.IsNull(rslist.Fields("I_type").Value, 0)
        I_userid = rslist.Fields("I_userid").Value
        SetVariable("BigClassId", rslist.Fields("I_bigclassid").Value)
        SetVariable("SmallClassId", rslist.Fields("I_smallclassid").Value)

        ' Single quotes in the poster id are doubled so it stays inside the SQL string literal;
        ' the member and listing queries below escape it the same way.
        rsc = DBMS.Execute("select * from Asean_Company where C_userid='" & Replace(I_userid & "", "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rsm = DBMS.Execute("select * from Asean_Member where M_userid='" & Replace(I_userid & "", "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        Habitus = AppFun.GetMemberHabitus(Nothing)

        '读取最新的十个供应信息
        Dim sqlstr
        sqlstr = "select * from Asean_info where I_userid='" & Replace(I_userid & "", "'", "''") & "'"
        sqlstr = sqlstr & " and (I_unit=1 or I_unit=2)"
        sqlstr = sqlstr & " order by id desc"
        Strs = DBMS.Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Strs.PageSize = 10
        Dim page As Integer
        ' Missing, non-numeric or below-1 values fall back to page 1, and a page past the end is
        ' clamped to the last one: page=5 with 23 rows and PageSize 10 gives PageCount 3, so page
        ' 3 is shown.
        If Not Integer.TryParse(Request("page"), page) OrElse page < 1 Then page = 1
        ' On an empty result no page is selected, and RecordList's loop ends at once, leaving an
        ' empty table.
        If Not Strs.EOF Then
            If page > Strs.PageCount Then page = Strs.PageCount
            Strs.AbsolutePage = page
        End If

        ' Added to the page's Recordsets collection; Page_Loaded still closes each one itself.
        Me.Recordsets.Add(Strs)

        Me.Recordsets.Add(rslist)
        Me.Recordsets.Add(rsm)
        Me.Recordsets.Add(rsc)

    End Sub

    ''' <summary>
    ''' Emits at most PageSize listings from Strs' current position as a two-column grid, advancing
    ''' the cursor as it goes, so a second call in the same request would start where this one
    ''' stopped.
    ''' </summary>
    <PageTag("记录列表")> _
    Protected Function RecordList() As String
        Dim str As String = ""
        Dim i
        str = str & vbCrLf & "<table style=""width:98%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        str = str & vbCrLf & "<tr>"
        i = 1
        Do While Not Strs.EOF AndAlso i <= Strs.PageSize
            str = str & vbCrLf & "<td style=""width:50%"">"
            str = str & vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td align=""center"" valign=""top""><table style=""height:120; width:110"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td><table style=""background-color:#999999"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""background-color:#ffffff; height:100; width:100"" nowrap=""nowrap"" align=""middle"">"

            ' The test uses I_pic, but the image shown is I_smallpic; both are file names under
            ' /upload/info/.
            If AppFun.IsNull(Strs.Fields("I_pic").Value) Then
                str = str & vbCrLf & "<font color=""#666666"">无图</font>"
            Else
                str = str & vbCrLf & "<a href=""" & AppFun.GetDetailUrl(Strs.Fields("id").Value, Nothing, Nothing, True) & """><img src=""" & AppConst.SiteUrl & "/upload/info/" & Strs.Fields("I_smallpic").Value & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=64}else{this.width=64}""></a>"
            End If

            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table>"

            ' Titles are HTML-encoded, and appending an empty string turns a null title into an
            ' empty string before encoding.
            str = str & vbCrLf & "<a href=""" & AppFun.GetDetailUrl(Strs.Fields("id").Value, Nothing, Nothing, True) & """ style=""font:12px;color:#666666;"">" & Server.HtmlEncode(Strs.Fields("I_title").Value & "") & "</a>"
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table>"

            str = str & vbCrLf & "</td>"
            ' A row is closed after every second cell. With 3 listings, cells 1 and 2 are followed
            ' by "</tr><tr>", cell 3 sits alone, and the "</tr>" after the loop ends that row.
            If i Mod 2 = 0 Then
                str = str & vbCrLf & "</tr><tr>"
            End If
            i = i + 1
            Strs.MoveNext()
        Loop

        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"

        Return str
    End Function

	<PageTag("记录总数")> _
	Protected ReadOnly Property RecordCount() As Integer
		Get
			' Counts every matching listing, not just the rows on the current page.
			Return Strs.RecordCount
		End Get
	End Property

	<PageTag("分页")> _
	Protected Function Pagination() As String
		' The page count and total come from the whole query, so they stay the same whichever page
		' was requested.
		Return AppFun.ClientPagination(Strs.PageCount, Strs.RecordCount, Strs.PageSize, "共{0}页/{2}条", -1, False)
	End Function

	''' <summary>
	''' The main picture sits on the left and is capped at 420 pixels wide on the client. The
	''' right-hand thumbnail column appears only when I_pic_2 or I_pic_3 is set, and it then also
	''' includes the main picture's thumbnail if there is one.
	''' </summary>
	<PageTag("商机图片")> _
	Protected Function InfoPicture() As String
        Dim str As String = ""
        Dim tmps(), tmp1()
        str = str & vbCrLf & "<table style=""width:98%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:438"" align=""center""><table style=""background-color:#000000; width:420"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""background-color:#FFFFFF; height:350""><div align=""center"">"

        If AppFun.IsNull(rslist.Fields("I_pic").Value) Then
            str = str & vbCrLf & "无图"
        Else
            str = str & vbCrLf & "<a href='javascript:showpic();'><img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("I_pic").Value & """ name=""mainpic"" border=""0"" onload=""javascript:if(this.width>420){this.width=420}""></a>"
        End If

        str = str & vbCrLf & "</div></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table></td>"
        If Not AppFun.IsNull(rslist.Fields("I_pic_2").Value) _
            OrElse Not AppFun.IsNull(rslist.Fields("I_pic_3").Value) Then
            str = str & vbCrLf & "<td style=""width:28%"">"
            str = str & vbCrLf & "<table style=""width:69%"" border=""0"" cellspacing=""5"" cellpadding=""2"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td align=""center"">点此浏览大图</td>"
            str = str & vbCrLf & "</tr>"
            If Not AppFun.IsNull(rslist.Fields("I_pic").Value) Then
                str = str & vbCrLf & "<tr>"
                str = str & vbCrLf & "<td align=""center""><table style=""background-color:#999999; width:64"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
                str = str & vbCrLf & "<tr>"
                ' Clicking a thumbnail passes the full-size file name to the client-side showImg
                ' function, while src uses the small file.
                str = str & vbCrLf & "<td style=""background-color:#FFFFFF; height:64"" align=""center""><img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("I_smallpic").Value & """ style=""CURSOR: hand"" onclick=""javascript:showImg('" & rslist.Fields("I_pic").Value & "')"" onload=""javascript:if(this.height>this.width){this.height=64}else{this.width=64}""></td>"
                str = str & vbCrLf & "</tr>"
                str = str & vbCrLf & "</table></td>"
                str = str & vbCrLf & "</tr>"
            End If
            If Not AppFun.IsNull(rslist.Fields("I_pic_2").Value) Then
                ' I_pic_2 holds two names joined by "|": element 0 is the full image passed to
                ' showImg and element 1 is the thumbnail. A value with no "|" leaves only element
                ' 0, and reading tmps(1) then raises an error.
                tmps = Split(rslist.Fields("I_pic_2").Value, "|")
                str = str & vbCrLf & "<tr>"
                str = str & vbCrLf & "<td align=""center""><table style=""background-color:#999999; width:64"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
                str = str & vbCrLf & "<tr>"
                str = str & vbCrLf & "<td style=""background-color:#FFFFFF; height:64"" align=""center""><img src=""" & AppConst.SiteUrl & "/upload/info/" & tmps(1) & """ style=""CURSOR: hand"" onclick=""javascript:showImg('" & tmps(0) & "')"" onload=""javascript:if(this.height>this.width){this.height=64}else{this.width=64}""></td>"
                str = str & vbCrLf & "</tr>"
                str = str & vbCrLf & "</table></td>"
                str = str & vbCrLf & "</tr>"
            End If
            If Not AppFun.IsNull(rslist.Fields("I_pic_3").Value) Then
                ' Uses the same two-part format as I_pic_2.
                tmp1 = Split(rslist.Fields("I_pic_3").Value, "|")
                str = str & vbCrLf & "<tr>"
                str = str & vbCrLf & "<td align=""center""><table style=""background-color:#999999; width:64"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
                str = str & vbCrLf & "<tr>"
                str = str & vbCrLf & "<td style=""background-color:#FFFFFF; height:64"" align=""center""><img src=""" & AppConst.SiteUrl & "/upload/info/" & tmp1(1) & """ style=""CURSOR: hand"" onclick=""javascript:showImg('" & tmp1(0) & "')"" onload=""javascript:if(this.height>this.width){this.height=64}else{this.width=64}""></td>"
                str = str & vbCrLf & "</tr>"
                str = str & vbCrLf & "</table></td>"
                str = str & vbCrLf & "</tr>"
            End If
            str = str & vbCrLf & "</table>"

            str = str & vbCrLf & "</td>"
        End If
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"

        Return str
	End Function

	''' <summary>
	''' Renders I_explain through AppFun.OutputHtml, followed by a table of specification, quantity
	''' and packaging, each HTML-encoded with a null shown as blank.
	''' </summary>
	<PageTag("商机详细信息")> _
	Protected Function InfoDetail() As String
        Dim str As String = ""
        str = str & vbCrLf & "<table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:25; padding-left:15px;padding-top:10px;font:'宋体';font-size:12px"">" & AppFun.OutputHtml(rslist.Fields("I_explain").Value) & "</td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:12""></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"

        str = str & vbCrLf & "<table style=""background-color:#F3F3F3; width:98%""  border=""0"" cellpadding=""3"" cellspacing=""1"">"
        str = str & vbCrLf & "<tr style=""background-color:#FFFFFF"">"
        str = str & vbCrLf & "<td style=""background-color:#F6F6F6; width:15%""><div align=""center""><strong>规　　格</strong></div></td>"
        str = str & vbCrLf & "<td style=""width:85%"">" & Server.HtmlEncode(rslist.Fields("I_specification").Value & "") & "</td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr style=""background-color:#FFFFFF"">"
        str = str & vbCrLf & "<td style=""background-color:#F6F6F6; width:15%""><div align=""center""><strong>数　　量</strong></div></td>"
        str = str & vbCrLf & "<td style=""width:85%"">" & Server.HtmlEncode(rslist.Fields("I_CountNumber").Value & "") & "</td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr style=""background-color:#FFFFFF"">"
        str = str & vbCrLf & "<td style=""background-color:#F6F6F6""><div align=""center""><strong>包装说明</strong></div></td>"
        str = str & vbCrLf & "<td style=""width:85%"">" & Server.HtmlEncode(rslist.Fields("I_packageexplain").Value & "")
        str = str & vbCrLf & "<div align=""center""></div></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"

        Return str
	End Function

    <PageTag("缩略图")> _
    Protected Function SmallPicture() As String
        Dim str As String = ""

        str = str & vbCrLf & "<table style=""background-color:#CCCCCC; height:64; width:64"" border=""0"" cellpadding=""0"" cellspacing=""1"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""background-color:#FFFFFF"">"

        If AppFun.IsNull(rslist.Fields("I_pic").Value) Then
            str = str & vbCrLf & "无图"
        Else
            ' Links to the "#big" anchor on the same page; the client script scales the longer
            ' side to 150 pixels.
            str = str & vbCrLf & "<a href=""#big""><img src=""" & AppConst.SiteUrl & "/upload/info/" & rslist.Fields("I_smallpic").Value & """ border=""0"" onload=""javascript:if(this.height>this.width){this.height=150}else{this.width=150}""></a>"
        End If
        str = str & vbCrLf & "</td></tr>"
        str = str & vbCrLf & "</table>"

        Return str
    End Function

    ''' <summary>
    ''' Produces the banner only when the member's M_Habitus exceeds 3, and an empty string
    ''' otherwise. It reads rsm and rsc at their current row, so the poster needs a member row, and
    ''' also a company row whenever the banner is drawn.
    ''' </summary>
    <PageTag("公司LOGO")> _
    Protected Function CompanyLogo() As String
        Dim str As String = ""
        If rsm.Fields("M_Habitus").Value > 3 Then
            str = str & vbCrLf & "<table style=""background-color:" & AppConst.SkinColor & "; width:100%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/detail_banner.gif); background-color:" & AppConst.SkinColor & "; height:120""><table style=""width:98%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""height:91; width:25%"" align=""center"">"
            ' A null C_logo falls back to NoLogo.gif in the company logo folder.
            str = str & vbCrLf & "<img class='pic1' src=""" & AppConst.SiteUrl & "/company/Logo/" & AppFun.IsNull(rsc.Fields("C_logo").Value, "NoLogo.gif") & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 "" />"
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "<td style=""width:50%""><span class='BigTitle'>" & Server.HtmlEncode(rsc.Fields("C_name").Value & "") & "</span></td>"
            str = str & vbCrLf & "<td style=""width:25%"">&nbsp;</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table>"
        End If
        Return str
    End Function

	''' <summary>
	''' Same value as the I_type field set in Page_Load, with null read as 0.
	''' </summary>
	<PageTag()> Protected ReadOnly Property InfoType() As Integer
		Get
            Return AppFun.IsNull(rslist.Fields("I_type").Value, 0)
		End Get
	End Property

    <PageTag()> _
    Protected ReadOnly Property InfoTitle() As String
        Get
            Return rslist.Fields("I_title").Value
        End Get
    End Property
    
	''' <summary>
	''' Closes the four recordsets before the connection they came from. It must run after every tag
	''' above has been evaluated, since each of those tags reads these recordsets.
	''' </summary>
	Protected Sub Page_Loaded()
		rslist.Close()
		rslist = Nothing

		rsm.Close()
		rsm = Nothing

		rsc.Close()
		rsc = Nothing

		Strs.Close()
		Strs = Nothing

		DBMS.Close()
	End Sub

End Class
