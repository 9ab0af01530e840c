''' <summary>
''' Edits or creates one of the logged-in member's products in Asean_Productscn, always filtered by
''' the member's own P_Userid. Page_Load loads the product and the member's habitus, email and name.
''' It applies the product-count limit only when no matching product exists, then calls Add on a
''' send=isok post. Add writes the form into the row, checks the recommendation limit, marks the
''' picture through UpPic and rebuilds the member's product XML.
''' </summary>
Public Class user_User_products_edit
    Inherits MemberLoginPage
    '声明变量
    Protected pRs, StrM_Name, StrM_email, P_M_Habitus

    '-----主程式--------- 
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, P_Classnum
        ' A missing or non-numeric Id becomes 0, so a number is always spliced into the query.
        ' When no row of this member has that Id, pRs is empty and the limit below applies as for
        ' a new product.
        Dim ID: ID = AppFun.IsNull(Request.QueryString("Id"), 0)
        If Not IsNumeric(ID) Then ID = 0
        '开始查询
        pRs = DBMS.Execute("Select * From Asean_Productscn Where P_Userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "' And Id=" & ID, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim myRs: myRs = DBMS.Execute("select M_Habitus,M_email,M_name from Asean_Member where M_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        P_Classnum = DBMS.ExecScalar("select count(1) from Asean_Productscn where P_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'")
        ' These reads assume the member row exists. Add reads P_M_Habitus back through Me, so
        ' Page_Load must fill it before Add runs.
        StrM_email = myRs("M_email").Value
        StrM_Name = myRs("M_name").value
        P_M_Habitus = myRs("M_Habitus").Value
        i = P_M_Habitus
        ' The quota only stops a new product; an existing one stays editable.
        If pRs.EOF Then
        Select Case i
            Case 11
                If P_Classnum >= AppConst.Productsnum03 Then
                    Response.Redirect("User_system_error.aspx?Action=Products")
                    Response.End()
                End If
            Case 6
                If P_Classnum >= AppConst.Productsnum02 Then
                    Response.Redirect("User_system_error.aspx?Action=Products")
                    Response.End()
                End If
            Case 3
                If P_Classnum >= AppConst.Productsnum01 Then
                    Response.Redirect("User_system_error.aspx?Action=Products")
                    Response.End()
                End If
        End Select
        End If
        If Request.Form("send") = "isok" Then Add() '添加产品
    End Sub


    Sub Add()
        ' Errors in the field assignments do not stop the method. Err is cleared before the
        ' recordset work so the check after Update sees only errors from that block.
        On Error Resume Next
        '获取表单
        Dim ID, P_classname, P_pattern, P_from, P_class, P_class2, P_Keyword, P_Explain
        Dim P_Pic, P_MyClassID, P_Unit, P_Userid, P_smallPic, P_mb_tj, P_M_Habitus, P_safe, P_price, P_danwei, P_type, Isprice
        ID = AppFun.IsNull(Request.Form("ID"), 0)
        If Not IsNumeric(ID) Then ID = 0
        P_classname = Request.Form("P_name")
        P_pattern = Request.Form("P_pattern")
        P_from = Request.Form("P_from")
        P_class = Request.Form("s1")
        P_class2 = Request.Form("s2")
        ' The three keyword inputs are always joined with commas, so empty inputs leave bare
        ' separators; for example 'a', '' and 'c' give 'a,,c'.
        P_Keyword = Request.Form("P_Keyword") & "," & Request.Form("P_KeywordB") & "," & Request.Form("P_KeywordC")
        P_Explain = Request.Form("P_Explain")
        P_Pic = Request.Form("P_Pic")
        P_smallPic = Request.Form("P_smallPic")
        P_MyClassID = Request.Form("P_MyClassID")
        P_Unit = Request.Form("P_Unit")
        P_Userid = AppConst.CookieUserID
        StrM_email = Request("StrM_email")
        P_M_Habitus = Me.P_M_Habitus
        P_safe = Request.Form("P_safe")
        P_mb_tj = Request.Form("P_mb_tj") '企业推荐
        P_price = Request.Form("P_price") '价格
        P_danwei = Request.Form("P_danwei") '单位
        P_type = Request.Form("P_type") '价格类别
        Isprice = AppFun.IsNull(Request.Form("Isprice"), 0)
        '效验输入产品否
        If P_mb_tj = "" Or P_mb_tj = 0 Then
            P_mb_tj = 0
        Else
            Call P_mb_tj_sum(P_M_Habitus)
        End If
        If P_safe = "" Then P_safe = 0

        Err.Clear()
        Dim Rs: Rs = DBMS.Execute("Select * From Asean_Productscn Where P_Userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "' And Id=" & ID, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' A matching Id updates the member's existing row; otherwise a new row is added, so one
        ' method serves both edit and create.
        If Rs.EOF Then Rs.AddNew()
        Rs.Fields("P_name").Value = P_classname
        Rs.Fields("P_pattern").Value = P_pattern
        Rs.Fields("P_from").Value = P_from
        Rs.Fields("P_BigClassID").Value = P_class
        Rs.Fields("P_SmallClassID").Value = P_class2
        Rs.Fields("P_Keyword").Value = P_Keyword
        Rs.Fields("P_Explain").Value = P_Explain
        Rs.Fields("P_Pic").Value = P_Pic
        Rs.Fields("P_smallPic").Value = P_smallPic
        Rs.Fields("P_MyClassID").Value = P_MyClassID
        Rs.Fields("P_Userid").Value = P_Userid
		Rs.Fields("P_member").Value = P_M_Habitus
        Rs.Fields("P_safe").Value = P_safe
        Rs.Fields("P_price").Value = P_price '价格
        Rs.Fields("P_danwei").Value = P_danwei '单位
        Rs.Fields("P_type").Value = P_type '价格类别
        Rs.Fields("P_Unitb").Value = 0
        ' Each save resets the dates and the hit count, edits included.
        Rs.Fields("datatime").Value = Now()
        Rs.Fields("P_tjtime").Value = Now()
        Rs.Fields("P_dqtime").Value = Now()
        Rs.Fields("P_hits").Value = 0
        Rs.Fields("Isprice").Value = Isprice
        ' Habitus 6 and above sets P_Unit to 1. Lower values leave it unset on a new row and
        ' unchanged on an edit.
        If P_M_Habitus >= 6 Then
            Rs.Fields("P_Unit").Value = 1
        End If
		Rs.Fields("P_mb_tj").Value = P_mb_tj
        Rs.Update()
        ' Any error since Err.Clear, including from Update, shows a failure alert and stops before
        ' the picture and XML updates.
        If Err.Number <> 0 Then
            Response.Write("<script language='javascript'>alert(""对不起，产品修改失败."");history.go(-1);</script>")
            Response.End()
        End If
        Call UpPic(P_Pic) 'P_Pic 产品图片使用
        Rs.Close()
        Rs = Nothing
        AppFun.CreateMemberProductXML(AppConst.CookieUserID)
        AppFun.ShowAlertMessage("您的产品修改成功!", "User_products_list.aspx?page=" & Request("page") & "",true)
    End Sub
    Sub UpPic(ByVal FileName)
        ' Nothing happens when AppFun.IsNull treats the name as empty. Otherwise, Asean_memberpic
        ' rows with this file name and P_LikeTo 0 change to 2, and rows with other values are left
        ' as they are.
        If AppFun.IsNull(FileName) Then '要更新Asean_FilePic中的图片状态
        Else
            DBMS.ExecNonQuery("Update Asean_memberpic Set P_LikeTo=2 Where P_Filename='" & Replace(CStr(FileName), "'", "''") & "' And P_LikeTo=0", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        End If
    End Sub
    '有关产品推荐参数设置										  '*************************************************************************************************	
    Sub P_mb_tj_sum(ByVal Strsum)
        Dim ProductTJnum
        ProductTJnum = DBMS.ExecScalar("select count(id) as tid from Asean_Productscn Where P_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "' and P_mb_tj=1")
        ' The count covers the member's products already flagged P_mb_tj=1, including the one
        ' being edited if it is flagged. Habitus 11 stops at 16 and habitus 6 at 8, so with 8
        ' flagged a habitus 6 request alerts and ends the response. Other habitus values have no
        ' limit here.
        Select Case Strsum
            Case 11
                If ProductTJnum >= 16 Then
                    Response.Write("<script language='javascript'>alert(""对不起，您推荐的产品数量已经超过16个了."");history.go(-1);</script>")
                    Response.End()
                End If
            Case 6
                If ProductTJnum >= 8 Then
                    Response.Write("<script language='javascript'>alert(""对不起，您推荐的产品数量已经超过8个了."");history.go(-1);</script>")
                    Response.End()
                End If
        End Select
    End Sub
    '有关产品推荐参数设置										  '*************************************************************************************************
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
