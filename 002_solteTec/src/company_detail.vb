Imports b2b.Web.PageTemplate
''' <summary>
''' Shows a company profile page: company and member data, credit ratings, and a paged list of that
''' member's info posts. Page_Load first saves a rating when action=add, then loads the company by
''' Id (or returns 404), then loads the posts of the company's member into Rsp. The same member id
''' drives the AppraiseEntity, so all three parts describe one user. Tag members read Rs, Rsp and
''' Appraise, and Page_Loaded closes both recordsets and the page.
''' </summary>
Public Class company_detail : Inherits TempletPage

    Protected Rs, Rsp As ADODB.Recordset
    Protected cid, userid As Object
    Protected Appraise As AppraiseEntity

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The rating is saved before the page data is loaded.
        If Request("action") = "add" Then add()
        cid = IsNull(Request("Id"), 0)
        ' Val turns a non-numeric Id into 0. The left join provides both the member and company
        ' columns, with aliases to tell the two id columns apart.
        Rs = Execute("select Asean_Company.id as c_id, Asean_Member.id As m_id, * from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where Asean_Company.id=" & Val(cid), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If Rs.EOF Then
            Rs.Close()
            Close()
            Response.StatusCode = 404
            ' Response.End stops the request here, so the code below never runs with an empty Rs.
            Response.End()
        End If
        userid = Trim(Rs.Fields("m_userid").value)

        ' The trimmed member id links the posts to the company. Only posts with a non-zero I_Unit
        ' are listed.
        Dim sqlstr = "select I_title,id,I_smallpic,I_FbTime from Asean_info where I_Unit<>0 and I_userid='" & Replace(userid, "'", "''") & "' "
        If Not AppConst.InfoDQTime Then
            ' Unless AppConst.InfoDQTime is set, posts whose I_JzTime is before today are left
            ' out.
            sqlstr = sqlstr & " and I_JzTime>='" & Date.Today & "'"
        End If
        sqlstr = sqlstr & " order by id desc"
        Rsp = Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rsp.PageSize = 10
        ' Moves to the requested page of 10 posts; page 1 is used when none is given.
        If Not Rsp.EOF Then Rsp.AbsolutePage = IsNull(Request("page"), 1)

        '全局信用评价
        Appraise = New AppraiseEntity(userid)

        Recordsets.add(Rs)
        Recordsets.add(Rsp)
    End Sub

    <PageTagAttribute()> _
    Protected ReadOnly Property CompanyLogo() As String
        Get
            ' The path is relative, and NoLogo.gif is used when the company has no logo.
            Return "Logo/" & IsNull(Rs.Fields("C_logo").value, "NoLogo.gif")
        End Get
    End Property

    <PageTagAttribute("评价信息")> _
    Protected Function AppraiseInfo() As String
        ' Any failing Appraise member is skipped, and the table is still returned.
        On Error Resume Next
        Dim str As String = ""
        str = str & vbCrLf & "<table style=""width:75%"" border=""0"" align=""center"" cellpadding=""2"" cellspacing=""2"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:29"" class=""Uline""><span class=""font14b"">好评率:<font face=""Verdana, Arial, Helvetica, sans-serif""><b>" & Appraise.GoodRate & "</b></font></span></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:29"" class=""Uline""><span class=""font14b"">好评：<font color=""#009900""><b>" & Appraise.Good & "</b></font> 条</span></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:29"" class=""Uline""><span class=""font14b"">中评：<b>" & Appraise.General & "</b> 条</span></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:29"" class=""Uline""><span class=""font14b"">批评：<font color=""#ff0000""><strong>" & Appraise.Bad & "</strong></font> 条</span></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:29"" class=""Uline"">评价仅代表网友观点，与本站立场无关！</td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function

    <PageTagAttribute("公司详细信息")> _
    Protected Function CompanyInfo() As String
        ' Returns an empty string for a null C_info; otherwise the stored text goes through
        ' OutputHtml.
        If IsNull(Rs.Fields("C_info").value) Then Return ""
        Return OutputHtml(Rs.Fields("C_info").value)
    End Function

    <PageTagAttribute("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            Return Rsp.RecordCount
        End Get
    End Property

    <PageTagAttribute("分页")> _
    Protected Function Pagination() As String
        ' Passes -1 as the current page, where classad_type passes the requested page number.
        Return ClientPagination(Rsp.PageCount, Rsp.RecordCount, Rsp.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    Sub add()
        ' The rating defaults to 1. The rated user comes from the posted struserid field, not from
        ' the company loaded by Id.
        Dim A_appraise = IsNull(Request("A_appraise"), 1)
        Dim A_content = Request("A_content")
        Dim A_man = Request("A_man")
        Dim struserid = Request("struserid")
        ' The whole table is opened with an optimistic lock only so that AddNew and Update can
        ' append one row.
        Dim appraiseRs As Object = Execute("select * from Asean_appraise", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        appraiseRs.addnew()
        appraiseRs("A_appraise") = A_appraise
        appraiseRs("A_content") = A_content
        appraiseRs("A_man") = A_man
        appraiseRs("A_userid") = struserid
        appraiseRs.update()
        appraiseRs.close()
        appraiseRs = Nothing
        ShowAlertMessage("评论发布成功！")
    End Sub

    <PageTagAttribute()> _
    Function GetInfo(Optional ByVal P_num As Integer = 10, Optional ByVal P_line As Integer = 2)
        Dim i, str
        i = 1
        str = "<table width=""100%""  border=""0"" cellspacing=""10"" cellpadding=""10""><tr>"
        While Not Rsp.EOF AndAlso i <= P_num
            str = str & "<td height=""90"">"
            str = str & "<table width=""100%""  border=""0"" cellpadding=""0"" cellspacing=""0""><tr>"
            str = str & "<td width=""28%""><table width=""110"" height=""110"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            str = str & "<tr><td><TABLE border=0 align=""center"" cellPadding=""0"" cellSpacing=1 bgColor=#999999>"
            str = str & "<TR><TD noWrap align=middle width=100 bgColor=#ffffff height=100><div align=""center"">"
            If IsNull(Rsp.Fields("I_smallpic").value) Then
                str = str & "<FONT color=#666666>无图</FONT>"
            Else
                ' Thumbnails are loaded as absolute URLs under AppConst.SiteUrl/upload/info/, and
                ' they link to the same detail page as the title.
                str = str & "<a href=""" & GetDetailUrl(Rsp.Fields("id").value, "info", Nothing, True) & """><img src=""" & AppConst.SiteUrl & "/upload/info/" & HtmlText(Rsp.Fields("I_smallpic").value) & """ border=0></a>"
            End If
            str = str & "</div></TD></TR></TABLE></td></tr></table></td><td width=""75%"" align=""left"">"
            str = str & "<a href=""" & GetDetailUrl(Rsp.Fields("id").value, "info", Nothing, True) & """ style=""font:14px;font-weight: bold;"">" & HtmlText(Rsp.Fields("I_title").value) & ""
            ' "(图)" marks posts that have a picture. Convert.ToString lets a null value compare as
            ' empty.
            If Convert.ToString(Rsp.Fields("I_smallpic").value) <> "" Then
                str = str & "(图)"
            End If
            str = str & "</a><br>"
            str = str & "<font color=""#999999"">" & String.Format("{0:yyyy年M月d日}", Rsp.Fields("I_FBtime").value) & "</font>"
            str = str & "</tr></table></td>"
            Rsp.MoveNext()
            ' A new row starts only when more posts remain. With P_line=2 and 3 posts, a break
            ' follows post 2, but none follows post 3, so no empty row is left at the end.
            If Not Rsp.EOF AndAlso i Mod P_line = 0 Then
                str = str & "</tr><tr>"
            End If
            i = i + 1
        End While
        str = str & "</tr></table>"
        Return str
    End Function

    Protected Sub Page_Loaded()
        ' Both recordsets are closed before the base Close runs.
        Rs.Close()
        Rs = Nothing
        Rsp.Close()
        Rsp = Nothing
        Close()
    End Sub

    Private Function HtmlText(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

End Class
