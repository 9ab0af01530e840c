Imports System.Web.UI

''' <summary>
''' Admin page that creates a member and its company from one posted form; PurviewLevel hands the
''' value "Member" to AdminPurviewPage.
''' </summary>
Public Class Admin_Member_add
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    ''' <summary>
    ''' Closes the shared DBMS connection that reg reads from and writes to.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The admin login check runs before any form handling, so reg can only run after that call
        ' returns.
        AppFun.CheckAdminLogin("", True)
        ' reg runs only when the post carries send=isok, so a plain request just renders the page.
        If Request.Form("send") = "isok" Then
            reg()
        End If
    End Sub

    Sub reg()
        Dim m_userid, m_password, m_name, m_email, m_tel, m_Country, m_Province, m_City, m_Adder, m_Zipcode, m_fax, m_combined
        Dim c_name, c_cy, c_ProductsBclas, c_ProductsSclas, c_mode, c_purveyproducts, c_buyproducts, c_peoplecount, c_turnover, c_ceo, c_createtime, c_certificate, c_regfund, c_companyurl, c_info, c_oem
        m_userid = Request.Form("M_Userid")
        m_password = Request.Form("M_Password")
        m_name = Request.Form("M_Name")
        m_email = Request.Form("M_Email")
        m_tel = Request.Form("M_Tel")
        ' The phone parts are joined with hyphens, so "010", "1234" and "5678" become
        ' "010-1234-5678"; empty parts still leave their hyphens, as in "010--".
        m_tel = m_tel & "-" & Request.Form("M_TelB")
        m_tel = m_tel & "-" & Request.Form("M_TelC")
        m_Country = Request.Form("country1")
        m_Province = Request.Form("province")
        m_City = Request.Form("city")
        m_Adder = Request.Form("M_Adder")
        m_Zipcode = Request.Form("M_Zipcode")
        m_fax = Request.Form("M_Fax")
        m_combined = Request.Form("M_Combined")
        Dim checkuser
        ' Single quotes in the id are doubled before going into the SQL literal; the recordset is
        ' dynamic with optimistic locking so the same object can append the row when no match is
        ' found.
        checkuser = DBMS.Execute("SELECT * from Asean_Member where M_userid='" & Replace(m_userid, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' EOF means no member has this id, so a row is added; otherwise the page shows an alert
        ' that the user is registered, steps back a page, and Response.End stops the request.
        If (checkuser.EOF) Then
            checkuser.addnew()
            checkuser("M_Userid").Value = m_userid
            ' The stored password is whatever AppFun.MD5Encrypt returns for the password and user
            ' id, not the plain text.
            checkuser("M_Password").Value = AppFun.MD5Encrypt(CType(m_password, String), CType(m_userid, String))
            checkuser("M_Name").Value = m_name
            checkuser("M_Email").Value = m_email
            checkuser("M_Tel").Value = m_tel
            checkuser("M_Country").Value = m_Country
            checkuser("M_Province").Value = m_Province
            checkuser("M_City").Value = m_City
            checkuser("M_Adder").Value = m_Adder
            checkuser("M_Zipcode").Value = m_Zipcode
            checkuser("M_Fax").Value = m_fax
            checkuser("M_Combined").Value = m_combined
            checkuser("M_Habitus").Value = 3
            checkuser("M_Time").Value = Now()
            checkuser("M_user").Value = 3
            ' The member row is committed here, before the company check, so a duplicate-company
            ' exit below leaves this member saved.
            checkuser.update()
            checkuser.close()
            checkuser = Nothing
        Else
            Response.Write("<script>alert('该用户被注册');history.go(-1);</script>")
            Response.end()
        End If

        c_name = Request.Form("C_Name")
        c_cy = Request.Form("C_Cy")
        Dim bclasList, sclasList, wlp, arr2
        bclasList = ""
        sclasList = ""
        ' Each comma-separated entry is "big|small". For example "A|x,B" splits into "A|x" and
        ' "B", which builds "A,B," and "x,,".
        wlp = Request.Form("C_ProductssClas2")
        arr2 = Split(wlp, ",")
        ' Split on an empty string still yields one empty element, so the loop always runs and
        ' each list gets at least one trailing comma for Left to remove.
        For j As Integer = lbound(arr2) To ubound(arr2)
            Dim aaa
            aaa = Split(arr2(j), "|")
            bclasList = bclasList & aaa(0) & ","
            ' An entry without "|" adds an empty small class, so both lists keep the same number
            ' of slots.
            sclasList = sclasList & If(UBound(aaa) >= 1, aaa(1), "") & ","
        Next
        c_ProductsBclas = Left(bclasList, Len(bclasList) - 1)
        c_ProductsSclas = Left(sclasList, Len(sclasList) - 1)
        c_mode = Request.Form("C_Mode")
        c_purveyproducts = Request.Form("C_PurveyProducts")
        c_buyproducts = Request.Form("C_BuyProducts")
        c_peoplecount = Request.Form("C_PeopleCount")
        c_turnover = Request.Form("C_Turnover")
        c_ceo = Request.Form("C_CEO")
        c_createtime = Request.Form("C_CreateTime")
        c_certificate = Request.Form("C_Certificate")
        c_regfund = Request.Form("C_RegFund")
        c_companyurl = Request.Form("C_Url")
        if instr(c_companyurl, "http://") = 0 then
            c_companyurl = "http://" & c_companyurl
        end if
        c_info = Request.Form("C_Info")
        c_oem = Request.Form("C_oem")
        Dim checkcompany
        ' A company counts as a duplicate only when both the user id and the company name match.
        checkcompany = DBMS.Execute("SELECT * from Asean_Company where C_userid='" & Replace(m_userid, "'", "''") & "' and C_Name='" & Replace(c_name, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If (checkcompany.eof) Then

            checkcompany.addnew()
            checkcompany("C_Name").Value = c_name
            checkcompany("C_Cy").Value = c_cy
            ' Wrapping in commas gives ",A,B,", so every class code sits between two commas.
            checkcompany("C_ProductsBClas").Value = "," & c_ProductsBclas & ","
            checkcompany("C_ProductsSClas").Value = "," & c_ProductsSclas & ","
            checkcompany("C_Mode").value = c_mode
            ' Full-width commas in the product lists are turned into ASCII commas.
            checkcompany("C_PurveyProducts").Value = Replace(c_purveyproducts, "，", ",")
            checkcompany("C_BuyProducts").Value = Replace(c_buyproducts, "，", ",")
            checkcompany("C_PeopleCount").Value = c_peoplecount
            checkcompany("C_Turnover").Value = c_turnover
            checkcompany("C_CEO").Value = c_ceo
            checkcompany("C_CreateTime").Value = c_createtime
            checkcompany("C_Certificate").Value = c_certificate
            checkcompany("C_RegFund").Value = c_regfund
            checkcompany("C_Url").Value = c_companyurl
            checkcompany("C_Info").Value = c_info
            checkcompany("C_Userid").Value = m_userid
            checkcompany("C_Time").Value = DateTime.Now
            checkcompany("C_Unit").value = 0
            checkcompany("C_oem").Value = c_oem
            checkcompany.Update()
            checkcompany.close()
            checkcompany = Nothing
        Else
            Response.Write("<script>alert('该公司名称已被注册');history.go(-1);</script>")
            Response.end()
            Exit Sub
        End If
        ' This is reached only after both rows are saved; it passes the success text and the
        ' member list URL to AppFun.ShowAlertMessage.
        AppFun.ShowAlertMessage("添加网站会员成功", "Member_manage.aspx?usertype=3", True)


    End Sub

End Class
