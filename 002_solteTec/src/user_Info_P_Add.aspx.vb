''' <summary>
''' Publishes a supply-and-demand entry from a posted form and checks that a product belongs to the
''' logged-in member. When the form field send equals "isok", Exhale runs first: it reads the fields
''' and adds a row to Asean_info for the cookie user, then shows the success alert. After that,
''' Page_Load needs a numeric Id in the query string. It loads that row from Asean_Productscn only
''' if P_Userid matches the cookie user, and it loads the member's contact fields and company name
''' into Rs. Page_Loaded closes both recordsets and then the connection, so it depends on Page_Load
''' having opened them.
''' </summary>
Public Class user_Info_P_Add
    Inherits MemberLoginPage
    Protected Rs, iRs As Adodb.Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Form("send") = "isok" Then
            Call Exhale()
        End If

        ' Val turns the Id text into a number, so "12abc" gives 12 and "abc" gives 0, which the
        ' check below rejects.
        Dim InfoId: InfoId = Val(IsNull(Request.QueryString("Id"), 0))
        If InfoId = 0 Then Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx", True)
        ' Single quotes in the user id are doubled so that it stays inside one SQL string literal;
        ' Id is not quoted because Val has already made it numeric.
        iRs = Execute("Select * From Asean_Productscn Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & InfoId, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If iRs.EOF Then Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx", True)

        ' The left join keeps the member row even when no company row exists; C_name is then null.
        Rs = Execute("Select M_Name,M_Email,M_Tel,M_Fax,M_Combined,M_Adder,C_name From Asean_Member m Left Join Asean_Company c on (m.M_userid=c.c_userid) Where M.M_userid='" & Replace(CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    '-----------------------------数据提交处理开始-----------------------------
    Sub Exhale()
        Dim I_Type, I_title, I_BigClassId, keyword, Jztime, I_explain, I_price, I_specification
        Dim I_Pic, I_smallPic, I_CountNumber, I_packageexplain, I_SmallClassId, I_ThreeClassId, i_ip, UpdatabaseRS

        I_Type = Request.Form("I_Type") '加入类型
        I_title = Request.Form("I_title") '标题
        I_BigClassId = Request.Form("I_BigClassId") '类别-大类
        I_SmallClassId = Request.Form("I_SmallClassId") '类别-小类
        ' 0 is passed to IsNull as the value to use when the third category is not posted.
        I_ThreeClassId = IsNull(Request.Form("I_ThreeClassId"), 0) '类别-第3个分类

        ' All three keyword fields are joined with commas even when some are empty, so "tea", ""
        ' and "rice" become "tea,,rice".
        keyword = Trim(Request.Form("I_Keyword")) & "," & Trim(Request.Form("I_KeywordB")) & "," & Trim(Request.Form("I_KeywordC"))

        ' The posted field holds a number of days and CLng throws if it is not numeric; for
        ' example, "30" puts the deadline 30 days after today at midnight.
        Jztime = CLng(Request.Form("I_JzTime")) '截止时间
        Jztime = DateAdd("d", Jztime, System.DateTime.Today) '截止日期为当前日期加天数
        I_explain = Request.Form("I_explain") '简单说明
        I_specification = Request.Form("I_specification") '规格 英文名称
        I_CountNumber = Request.Form("I_CountNumber") '可供数量
        I_packageexplain = Request.Form("I_packageexplain") '包装方式
        I_price = Request.Form("I_price") '价格
        I_Pic = Request.Form("I_Pic") '图片
        I_smallPic = Request.Form("I_smallPic") '小图 
        ' The picture's gallery record is marked as used before the new entry is saved.
        Call ModAsean_memberpic(I_Pic)
        ' The forwarded-for header is preferred, and the remote address is used only when that
        ' header is empty.
        i_ip = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
        If i_ip = "" Then i_ip = Request.ServerVariables("REMOTE_ADDR")

        ' A bare table name is opened with a dynamic cursor and a pessimistic lock so that AddNew
        ' and Update can write to it.
        UpdatabaseRS = Execute("Asean_info", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        UpdatabaseRS.AddNew()
        UpdatabaseRS("I_Type").Value = I_Type
        UpdatabaseRS("I_title").Value = I_title
        UpdatabaseRS("I_BigClassId").Value = I_BigClassId
        UpdatabaseRS("I_SmallClassId").Value = I_SmallClassId
        UpdatabaseRS("I_ThreeClassId").Value = I_ThreeClassId
        UpdatabaseRS("I_Keyword").Value = keyword '关键字
        UpdatabaseRS("I_fbtime").Value = System.DateTime.Today '发布时间
        UpdatabaseRS("I_JzTime").Value = Jztime '截止时间
        UpdatabaseRS("I_explain").Value = I_explain '简单说明
        UpdatabaseRS("I_specification").Value = I_specification '规格 英文名
        UpdatabaseRS("I_CountNumber").Value = I_CountNumber '可供数量
        UpdatabaseRS("I_packageexplain").Value = I_packageexplain '包装方式
        UpdatabaseRS("I_price").Value = I_price '价格
        UpdatabaseRS("I_Pic").Value = I_Pic '图片1
        UpdatabaseRS("I_smallPic").Value = I_smallPic '图片小图
        UpdatabaseRS("I_company").Value = GetCompanyInfo("C_name", Nothing) '公司名称
        UpdatabaseRS("I_member").Value = 0 '会员
        UpdatabaseRS("I_paixu").Value = 0 '排序
        UpdatabaseRS("I_hits").Value = 0 '点击率
        UpdatabaseRS("I_ip").Value = i_ip 'IP地址
        UpdatabaseRS("I_Unit").Value = 0 '计量单位
        UpdatabaseRS("I_Userid").Value = CookieUserID '登录用户

        ' I_fbtime holds today's date without a time, I_company comes from the member's C_name,
        ' and the counters start at 0.
        UpdatabaseRS.Update()
        UpdatabaseRS.Close() : UpdatabaseRS = Nothing

        Call ShowAlertMessage("您的供求商机已成功发布，经过我们的审核后您的信息将正式对外公布，请稍等!", "User_info_list.aspx", True)

    End Sub

    Sub ModAsean_memberpic(ByVal FileName)
        ' Every Asean_memberpic row with this file name gets P_LikeTo=1, not just the member's own
        ' row.
        If Not IsNull(FileName) Then ExecNonQuery("Update Asean_memberpic Set P_LikeTo=1 Where P_Filename='" & Replace(FileName, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close() : Rs = Nothing
        iRs.Close() : iRs = Nothing
        Close()
    End Sub
End Class
