Partial Public Class user_user_company_modi
    Inherits MemberLoginPage
    ''' <summary>
    ''' Rs holds the current user's company row loaded in Page_Load and read again by the
    ''' Write*Options methods, rs_power holds the member row left-joined to the company row, and sRs
    ''' holds the names of the product small classes the company has chosen.
    ''' </summary>
    Protected Rs, Strclass, sRs, rs_power
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Strclasss
        ' When the posted form carries send=mod, ModF saves the changes before the records below
        ' are loaded, so the page reads back the values just written.
        Select Case Request.Form("send")
            Case "mod"
                Call ModF()
        End Select

        ' A left join starts from Asean_Member, so the member columns come back even when the user
        ' has no company row; single quotes in the cookie user id are doubled before they go into
        ' the SQL text.
        rs_power = DBMS.Execute("select C.*,m.*,C.id as Cid from Asean_Member m left join Asean_Company c on(m.M_userid=c.C_userid) where m.M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 1, 1)


        Rs = DBMS.Execute("Select * from Asean_Company where C_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 1, 1)
        ' An error message is shown when the user has no company row.
        If Rs.eof Then
            AppFun.ShowErrorMessage("读取公司信息时出错！|请与管理员联系。|")
            Err.Clear()
        End If
        Dim BigC, SmallC, sclass
        Strclasss = Rs("C_info").Value
        sclass = Rs("C_ProductsSClas").Value
        ' C_ProductsSClas is stored wrapped in commas by ModF, e.g. ",5,8,"; Left drops the
        ' trailing comma (",5,8") and Right then drops the leading one, so BigC becomes "5,8".
        SmallC = Trim(Left(sclass, Len(sclass) - 1))
        BigC = Right(SmallC, Len(SmallC) - 1)


        ' Each small class is joined to its parent big class and sorted by PSC_reorder descending;
        ' the id list goes through ToIdList, so only integer text reaches the IN clause.
        sRs = DBMS.Execute("Select Asean_SmallClass.PSC_name,Asean_SmallClass.id as sid,Asean_BigClass.PBC_name,Asean_BigClass.id as bid from Asean_SmallClass left JOIN Asean_BigClass on(Asean_BigClass.id=Asean_SmallClass.PSC_bigid) Where Asean_SmallClass.id IN(" & ToIdList(Convert.ToString(BigC)) & ") order by PSC_reorder desc", 1, 1)
    End Sub
    ''' <summary>
    ''' Splits on commas and keeps only the parts that parse as integers under the invariant
    ''' culture, e.g. "5, x,8" gives "5,8"; when nothing parses it returns "0", so IN(...) is never
    ''' empty.
    ''' </summary>
    Private Function ToIdList(ByVal value As String) As String
        Dim ids As New System.Collections.Generic.List(Of String)
        For Each part As String In Split(value, ",")
            Dim n As Long
            If Long.TryParse(Trim(part), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, n) Then
                ids.Add(n.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        If ids.Count = 0 Then Return "0"
        Return String.Join(",", ids.ToArray())
    End Function
    ''' <summary>
    ''' Writes option tags for 1901 through the current year and marks the year of the stored
    ''' C_CreateTime as selected; a null creation time falls back to Now, so the current year is
    ''' selected. It reads Rs, so it must run after Page_Load.
    ''' </summary>
    Protected Sub WriteYearOptions()
        Dim i, iv, cur
        iv = Convert.ToDateTime(AppFun.IsNull(Rs("C_CreateTime").Value, Now())).Year
        cur = Year(Now)
        For i = 1901 To cur Step 1
            If i = iv Then
                Response.Write("<option label=""" & i & """ value=""" & i & """ selected>" & i & "</option>" & vbNewLine)
            Else
                Response.Write("<option label=""" & i & """ value=""" & i & """>" & i & "</option>" & vbNewLine)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes months 1 to 12 and selects the month of the stored creation time, or the current
    ''' month when it is null.
    ''' </summary>
    Protected Sub WriteMonthOptions()
        Dim i, iv, cur
        iv = Convert.ToDateTime(AppFun.IsNull(Rs("C_CreateTime").Value, Now())).Month
        cur = Month(Now)
        For i = 1 To 12 Step 1
            If i = iv Then
                Response.Write("<option label=""" & i & """ value=""" & i & """ selected>" & i & "</option>" & vbNewLine)
            Else
                Response.Write("<option label=""" & i & """ value=""" & i & """>" & i & "</option>" & vbNewLine)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Always offers days 1 to 31 whatever the month; ModF caps an impossible day such as 31 in
    ''' April when it saves.
    ''' </summary>
    Protected Sub WriteDayOptions()
        Dim i, iv, cur
        iv = Convert.ToDateTime(AppFun.IsNull(Rs("C_CreateTime").Value, Now())).Day
        cur = Day(Now)
        For i = 1 To 31 Step 1
            If i = iv Then
                Response.Write("<option label=""" & i & """ value=""" & i & """ selected>" & i & "</option>" & vbNewLine)
            Else
                Response.Write("<option label=""" & i & """ value=""" & i & """>" & i & "</option>" & vbNewLine)
            End If
        Next
    End Sub
    '修改帐户信息
    Sub ModF()
        ' Reads the posted form, writes the company row and then the member row for the cookie
        ' user, and finally shows an alert whose target page depends on Strpower.
        Dim Strpower, sArray, Clist, Strclass, Strsplit, Strs

        Strpower = Request.Form("Strpower")

        '//////////////////////////////////////////////////////////////////////
        '【个人信息】
        Dim M_Name, M_Email, M_Tel, M_Country, M_Province, M_City, M_Adder, M_Zipcode, M_Fax, M_Combined, M_SendToMe
        '【公司信息】
        Dim C_Name, C_Cy, C_Mode, C_PurveyProducts, C_BuyProducts, C_PeopleCount, C_Turnover, C_CEO, C_CreateTime, C_CreateTimeY, C_CreateTimeM, C_CreateTimeD, C_Certificate, C_RegFund, C_logo, C_Url, C_Info, C_jobs, C_ProductssClas1, C_ProductssClas2, C_ProductssClas3, C_oem, cxsdq, C_output, C_output1, C_area, C_mb
        Dim C_BigClass, C_SmallClass
        '//////////////////////////////////////////////////////////////////////

        '获取用户提交内容
        '【个人信息】
        M_Name = Request.Form("M_Name")
        M_Email = Request.Form("M_Email")
        M_Tel = Request.Form("M_Tel")
        ' The three phone parts are joined with dashes, e.g. "86", "10", "1234" gives
        ' "86-10-1234"; empty parts still leave their dashes.
        M_Tel = M_Tel & "-" & Request.Form("M_TelB")
        M_Tel = M_Tel & "-" & Request.Form("M_TelC")
        M_Country = Request.Form("country1")
        M_Province = Request.Form("province")
        M_City = Request.Form("city")
        M_Adder = Request.Form("M_Adder")
        M_Zipcode = Request.Form("M_Zipcode")
        M_Fax = Request.Form("M_Fax")
        M_Combined = Request.Form("M_Combined")
        M_SendToMe = Request.Form("M_SendToMe")
        ' Any non-empty value of the checkbox is stored as 1; when it is unchecked the empty
        ' string is stored.
        If M_SendToMe <> "" Then
            M_SendToMe = 1
        End If


        '【公司信息】
        C_Name = Request.Form("C_Name")
        C_Cy = Request.Form("C_Cy") '公司所在地区
        C_Mode = Request.Form("C_Mode")
        C_PurveyProducts = Trim(Request.Form("C_PurveyProducts"))
        C_BuyProducts = Trim(Request.Form("C_BuyProducts"))
        C_PeopleCount = Request.Form("C_PeopleCount")
        ' Empty optional fields get placeholder text here and in the block below, so those columns
        ' are never saved empty.
        If C_PeopleCount = "" Then C_PeopleCount = "--"
        C_Turnover = Request.Form("C_Turnover")
        C_CEO = Request.Form("C_CEO")
        C_CreateTimeY = Request.Form("C_CreateTimeY")
        C_CreateTimeM = Request.Form("C_CreateTimeM")
        C_CreateTimeD = Request.Form("C_CreateTimeD")
        ' Built as "Y-M-D" text, e.g. "2001-5-9", with the day capped at the length of the month.
        C_CreateTime = C_CreateTimeY & "-" & C_CreateTimeM & "-" & Math.Min(CInt(C_CreateTimeD), DateTime.DaysInMonth(CInt(C_CreateTimeY), CInt(C_CreateTimeM)))
        C_Certificate = Request.Form("C_Certificate")
        C_RegFund = Request.Form("C_RegFund")
        C_logo = Request.Form("C_logo")
        C_Url = Request.Form("C_Url")
        If C_Url <> "" AndAlso InStr(C_Url, "http://") = 0 AndAlso InStr(C_Url, "https://") = 0 Then
            C_Url = "http://" & C_Url
        Else
            C_Url = C_Url
        End If
        C_Info = Request.Form("C_Info")
        C_jobs = Request.Form("C_jobs")
        C_oem = Request.Form("C_oem")
        C_output = Request.Form("C_output")
        C_mb = Request.Form("C_mb")
        If C_mb = "" Then C_mb = "page1"
        If C_Turnover = "" Then C_Turnover = "--"
        If C_Certificate = "" Then C_Certificate = "没有填写"
        If C_RegFund = "" Then C_RegFund = "--"
        If C_Url = "" Then C_Url = "" & AppConst.SiteUrl & ""
        If C_oem = "" Then C_oem = "否"
        If C_output = "" Then C_output = "--"
        '去逗号
        '////////////////////////////////////////////////////////////////////

        Dim aa, bb, cc
        aa = ""
        bb = ""
        C_ProductssClas2 = Request.Form("C_ProductssClas2")
        sArray = Split(C_ProductssClas2, ",")
        ' Entries without the form "big|small" are skipped. For example,
        ' "2|5,2|8" builds aa = "2,2," and bb = "5,8,".
        For i As Integer = LBound(sArray) To UBound(sArray)
            Strclass = Split(sArray(i), "|")
            If UBound(Strclass) >= 1 Then
                aa = aa & Strclass(0) & ","
                bb = bb & Strclass(1) & ","
            End If

        Next

        ' Drops the trailing comma from each list; Math.Max keeps the length at 0 when no pair was
        ' collected, which yields "".
        C_BigClass = Left(aa, Math.Max(Len(aa) - 1, 0))
        C_SmallClass = Left(bb, Math.Max(Len(bb) - 1, 0))

        '////////////////////////////////////////////////////////////////////
        C_output1 = Request.Form("C_output1")
        C_area = Request.Form("C_area")
        '旧用户删除此步-------去掉公司ID，加入公司用户ID
        '////////////////////////////////////////////////////////////////////

        '操作数据库
        Rs = DBMS.Execute("Select * From Asean_Company Where C_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 1, 3)
        Rs("C_Name").Value = C_Name
        Rs("C_Cy").Value = C_Cy
        Rs("C_Mode").Value = C_Mode
        ' Full-width commas are turned into ASCII commas so the product lists use a single
        ' separator.
        Rs("C_PurveyProducts").Value = Replace(C_PurveyProducts, "，", ",")
        Rs("C_BuyProducts").Value = Replace(C_BuyProducts, "，", ",")
        Rs("C_PeopleCount").Value = C_PeopleCount
        Rs("C_Turnover").Value = C_Turnover
        Rs("C_CEO").Value = C_CEO
        Rs("C_CreateTime").Value = C_CreateTime
        Rs("C_Certificate").Value = C_Certificate
        Rs("C_RegFund").Value = C_RegFund
        Rs("C_Url").Value = C_Url
        Rs("C_logo").Value = C_logo
        Rs("C_Info").Value = C_Info

        ' Both id lists are stored wrapped in commas, e.g. ",2,2,", which is the form Page_Load
        ' strips; an empty selection is stored as ",,".
        Rs("C_ProductsBClas").Value = "," & C_BigClass & ","
        Rs("C_ProductsSClas").Value = "," & C_SmallClass & ","
        Rs("C_jobs").Value = C_jobs

        Rs("C_oem").Value = C_oem
        ' The output value and its second part are joined with a space into one column.
        Rs("C_output").Value = C_output & " " & C_output1
        Rs("C_area").Value = C_area
        Rs("C_unit").Value = 0
        Rs("C_workshop").Value = Request.Form("C_workshop")

        Rs.Update()
        Rs.Close()
        Rs = Nothing


        Dim am
        ' The member row is reopened for update in the same way and receives the personal fields
        ' gathered at the top of the method.
        am = DBMS.Execute("Select * From Asean_Member Where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", 1, 3)

        am("M_Name").Value = M_Name
        am("M_Email").Value = M_Email
        am("M_Tel").Value = M_Tel
        am("M_Country").Value = M_Country

        am("M_Province").Value = M_Province
        am("M_City").Value = M_City
        am("M_Adder").Value = M_Adder
        am("M_Zipcode").Value = M_Zipcode
        am("M_Fax").Value = M_Fax
        am("M_Combined").Value = M_Combined
        am("M_SendToMe").Value = M_SendToMe
        am.Update()
        am.Close()
        am = Nothing

        ' A posted Strpower above 3 sends the user to the site generation page, and anything else
        ' sends them back to the user center.
        If Strpower > 3 Then
            AppFun.ShowAlertMessage("信息修改成功，点击生成网站！", "User_company_html.aspx", True)
        Else
            AppFun.ShowAlertMessage("信息修改成功,点击返回用户中心！", "User_system_main.aspx", True)
        End If
    End Sub
    ''' <summary>
    ''' Closes the shared DBMS connection that the queries above use.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub


End Class
