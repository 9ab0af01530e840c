Imports ADODB
Public Class Sitemb_add_link
	Inherits SafePage
	#Region " Web 窗体设计器生成的代码 "
		Protected userid As [String]
		''' <summary>
		''' Runs Add first whenever the posted field "send" equals "isok", and only then checks that
		''' the user id from the request has a row in Asean_Company.
		''' </summary>
		Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			Me.userid = Trim(Me.Request("userid"))
			Dim act As Object = Me.Request.Form("send")
			If act = "isok" Then
				Me.Add()
				End If
			Dim ex As Object = DBMS.ExecScalar("select count(1) from Asean_Company where C_userid='" & Replace(Me.userid, "'", "''") & "'")
			' A count of zero means no company row matches the user id, so the error message is
			' shown and the response ends, which stops the rest of the page from rendering.
			If ex <= 0 Then
				AppFun.ShowErrorMessage("该企业不存在或还未创建企业大全.|请稍候再访问！|")
				Response.[End]()
				End If
			End Sub
		Public Sub Add()
			'获取表单数据
			Dim L_title = Me.Request.Form("L_title")
			Dim L_type = Me.Request.Form("L_type")
			Dim L_logo = Me.Request.Form("L_logo")
			Dim L_comment = Me.Request.Form("L_comment")
			Dim L_unit = Me.Request.Form("L_unit")
			'保存数据
			Dim rs = DBMS.Execute("Asean_Userfriendlink", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
			rs.Addnew()
			rs("L_title").Value = L_title
			rs("L_type").Value = L_type
			rs("L_logo").Value = L_logo
			rs("L_comment").Value = L_comment
			' L_unit is always written as 0, and the success message tells the user the link
			' appears only after administrator review.
			rs("L_unit").Value = 0
			rs("L_userID").Value = Me.userid
			rs.Update()
			rs.Close()
			rs = Nothing
			AppFun.ShowAlertMessage("友情链接添加成功,请等待网站管理员审核之后显示出来!", "index.html", True)
			End Sub
		'页面结束事件
		Protected Sub Page_Loaded()
			' Closes the shared DBMS connection once the page no longer needs it.
			DBMS.Close()
			End Sub
		#End Region
	End Class

''' <summary>
''' Lists the appraisals received by a company user, ordered by A_appraise descending, and builds
''' three AppraiseEntity summaries: one from the user id alone and two with extra arguments of 30
''' and 180 (30 * 6).
''' </summary>
Public Class Sitemb_Appraise
    Inherits SafePage
    Protected rsj As Recordset
    Protected ApprAll As AppraiseEntity, Appr1m As AppraiseEntity, Appr6m As AppraiseEntity
    Protected userid
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        userid = Me.Request.QueryString("userid")
        ApprAll = New AppraiseEntity(userid)
        Appr1m = New AppraiseEntity(Me.userid, 30)
        Appr6m = New AppraiseEntity(Me.userid, 30 * 6)

        ' The keyset, read-only cursor stays open for the page markup and must still be open when
        ' Page_Loaded closes it.
        rsj = DBMS.Execute("select * from Asean_appraise where A_userid='" & Replace(Me.userid, "'", "''") & "' order by A_appraise desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub
    '页面结束事件
    Protected Sub Page_Loaded()
        rsj.Close()
        rsj = Nothing
        DBMS.Close()
    End Sub

End Class
''' <summary>
''' Same layout as Sitemb_Appraise, but rsj holds appraisals whose A_man is the user, while the
''' summaries and GetAppraise still match on A_userid.
''' </summary>
Public Class Sitemb_Appraise_F
	Inherits SafePage
    Protected rsj As Recordset
    Protected ApprAll As AppraiseEntity, Appr1m As AppraiseEntity, Appr6m As AppraiseEntity
    Protected userid
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        userid = Me.Request.QueryString("userid")
        rsj = DBMS.Execute("select * from Asean_appraise where A_man='" & Replace(Me.userid, "'", "''") & "' order by A_appraise desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ApprAll = New AppraiseEntity(userid)
        Appr1m = New AppraiseEntity(Me.userid, 30)
        Appr6m = New AppraiseEntity(Me.userid, 30 * 6)

    End Sub
    ''' <summary>
    ''' Counts the user's appraisals whose A_appraise is in the type list and whose A_time is on or
    ''' after today plus dayDiff days. For example, dayDiff -30 sets the cutoff 30 days before
    ''' today, and the default of -50000 reaches back about 137 years, so it applies no practical
    ''' limit.
    ''' </summary>
    Protected Function GetAppraise(ByVal type As String, Optional ByVal dayDiff As Integer = -50000)
        ' type is placed as written inside IN (...), so callers pass a comma-separated list of
        ' values. The cutoff date is formatted yyyy.MM.dd for the comparison with A_time.
        Return DBMS.ExecScalar("select count(id) from Asean_appraise where A_userid='{0}' and A_appraise IN ({1}) and A_time>='{2:yyyy.MM.dd}'", Replace(Me.userid, "'", "''"), type, Date.Today.AddDays(dayDiff))
    End Function
    '页面结束事件
    Protected Sub Page_Loaded()
        rsj.Close()
        rsj = Nothing
        DBMS.Close()
    End Sub
End Class
Public Class Sitemb_Buy
    Inherits SafePage
    ''' <summary>
    ''' Builds a three-column HTML grid of the user's Asean_info rows with I_type 2 and nonzero
    ''' I_Unit, newest id first, 18 per page, with the page number taken from the "page" request
    ''' value (default 1).
    ''' </summary>
    Protected Function GetProductHtml()
        Dim fd = Me.Request.QueryString("userid")
        Dim Html = ""
        rsp = DBMS.Execute("select I_title,id,I_smallpic,I_FbTime from Asean_info where I_Unit<>0 AND I_type=2 and I_userid='" & Replace(fd, "'", "''") & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Html = "			<table style=""width:96%"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        Html = Html & vbCrLf & "      <tr>"
        Html = Html & vbCrLf & "        <td style=""height:10"" colspan=""3""></td>"
        Html = Html & vbCrLf & "      </tr>"
        Html = Html & vbCrLf & "      <tr>"
        Html = Html & vbCrLf & "        <td style=""width:32%"" valign=""center"" align=""center"">"
        ' With no rows, the grid holds only a single "no information" item in its first cell.
        If rsp.EOF Then
            Html = Html & vbCrLf & "<li>暂无相关信息!</li>"
        Else
            rsp.PageSize = 18
            rsp.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
            Dim j, k As Integer
            For j = 1 To rsp.PageSize
                If rsp.EOF Then Exit For
                Html = Html & vbCrLf & "		<table style='background-color:#D9D9D9; height:100; width:100' border='0' align='center' cellpadding='2' cellspacing='1'>"
                Html = Html & vbCrLf & "          <tr>"
                Html = Html & vbCrLf & "            <td style='background-color:#FFFFFF'><div align='center'>"
                ' A null small picture gives the text placeholder. Otherwise, JtHtml chooses
                ' between static Info_detail.<id>.html links and Info_detail.aspx?id= links.
                If AppFun.IsNull(rsp.Fields("I_smallpic").Value) Then
                    Html = Html & vbCrLf & "                <font color='#666666'>无图</font>"
                ElseIf AppConst.JtHtml = True Then
                    Html = Html & vbCrLf & "                <a href='Info_detail." & rsp.Fields("id").Value & ".html'><img src='" & AppConst.SiteUrl & "/upload/info/" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rsp.Fields("I_smallpic").Value)) & "' width='80' height='80' border='0' /></a>"
                Else
                    Html = Html & vbCrLf & "                <a href='Info_detail.aspx?id=" & rsp.Fields("id").Value & "'><img src='" & AppConst.SiteUrl & "/upload/info/" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rsp.Fields("I_smallpic").Value)) & "' width='80' height='80' border='0' /></a>"
                End If
                Html = Html & vbCrLf & "            </div></td>"
                Html = Html & vbCrLf & "          </tr>"
                Html = Html & vbCrLf & "        </table>"
                Html = Html & vbCrLf & "		<table style='width:166' border='0' align='center' cellpadding='0' cellspacing='0'>"
                Html = Html & vbCrLf & "            <tr>"
                If AppConst.JtHtml = True Then
                    Html = Html & vbCrLf & "              <td style='height:22'><div align='center'><a href='Info_detail." & rsp.Fields("id").Value & ".html'><font color='#666666'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rsp.Fields("I_title").Value)) & "</font></a></div></td>"
                Else
                    Html = Html & vbCrLf & "              <td style='height:22'><div align='center'><a href='Info_detail.aspx?id=" & rsp.Fields("id").Value & "'><font color='#666666'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rsp.Fields("I_title").Value)) & "</font></a></div></td>"
                End If
                Html = Html & vbCrLf & "            </tr>"
                Html = Html & vbCrLf & "            <tr>"
                Html = Html & vbCrLf & "              <td style='height:22'><div align='center'><font color='#999999'>" & String.Format("{0:yyyy年M月d日}", rsp.Fields("I_FbTime").Value) & "</font></div></td>"
                Html = Html & vbCrLf & "            </tr>"
                Html = Html & vbCrLf & "          </table>"
                rsp.MoveNext()
                ' Leaving right after the last record avoids opening an empty trailing cell.
                If rsp.EOF Then Exit For
                ' Every third item closes the row and starts a new one, so items 1, 2 and 3 share
                ' the first row and item 4 begins the second.
                If j Mod 3 = 0 Then
                    Html = Html & vbCrLf & "    </td></tr>"
                    Html = Html & vbCrLf & "    <tr><td style=""width:32%"" valign=""top"">"
                Else
                    Html = Html & vbCrLf & "    </td>"
                    Html = Html & vbCrLf & "    <td style=""width:32%"" valign=""top"">"
                End If
            Next
            ' Pads with empty cells when there are fewer than three records in total, so the row
            ' keeps three columns. For example, a RecordCount of 1 adds cells for k = 2 and 3.
            For k = rsp.RecordCount + 1 To 3
                Html = Html & vbCrLf & "    </td><td style=""width:32%"" valign=""top"">"
            Next
        End If
        Html = Html & vbCrLf & "</td></tr></table>"
        Return Html
    End Function
#Region " Web 窗体设计器生成的代码 "
    ''' <summary>
    ''' Filled by GetProductHtml, which must run before Page_Loaded closes it.
    ''' </summary>
    Protected rsp As Recordset
    '页面结束事件
    Protected Sub Page_Loaded()
        rsp.Close()
        rsp = Nothing
        DBMS.Close()
    End Sub
#End Region
End Class
