Imports System.Data.SqlClient
Imports System.Web
Imports ADODB
Public Class Admin_Company_action
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Company"
        End Get
    End Property

    ''' <summary>
    ''' Chooses the work by the "action" request value: "esc" clears a company's recommendation
    ''' flag, and "tjpass" sets it after charging the owner's points. Any other value writes
    ''' nothing. Both success paths redirect to the company list with the same page and tj values.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Tj, pageNo, roptjnum, Rs, RsJF, rs2, rsjfset
        Tj = Request("tj")
        ' pageNo falls back to 1 when no page value is sent, so the redirect back to the list
        ' lands on its first page.
        pageNo = AppFun.IsNull(Request("page"), 1)
        If Request("action") = "esc" Then
            ' Val then CLng turn the id text into a whole number before it goes into the SQL, so
            ' non-numeric input becomes 0.
            Rs = DBMS.Execute("select * from Asean_Company where id=" & CLng(Val(Request("id"))) & "", 1, 3)
            ' When no row matches, nothing is written and no redirect happens.
            If Not (Rs.bof And Rs.eof) Then
                Rs("C_tjunit").Value = 0
                Rs.update
                Rs.close
                Rs = Nothing
                ' The page and tj values are JavaScript-encoded because they sit inside a
                ' single-quoted script string.
                Response.Write("<script language=javascript>" & vbCrLf & "alert('取消推荐成功！');" & vbCrLf & "location='Company_list.aspx?page=" & HttpUtility.JavaScriptStringEncode(pageNo & "") & "&tj=" & HttpUtility.JavaScriptStringEncode(Tj & "") & "';" & vbCrLf & "</script>")
            End If

        ElseIf Request("action") = "tjpass" Then '广告推荐
            roptjnum = 0
            Dim ID
            ID = Request.QueryString("id")
            rs2 = DBMS.Execute("select * from Asean_Company where id=" & CLng(Val(ID)), 1, 2)
            Dim roptjunit, surplusdate
            roptjunit = rs2("C_Unit").Value
            ' surplusdate multiplies each unit's rate: a missing value becomes 0, negatives are
            ' raised to 0, and values above 12 become 1.
            surplusdate = AppFun.IsNull(rs2("c_dqtime").Value, 0)
            If surplusdate < 0 Then surplusdate = 0
            If surplusdate > 12 Then surplusdate = 1
            rsjfset = DBMS.Execute("select * from Asean_jifengset", 1, 1)
            ' C_Unit is a comma-separated list of unit codes, and each listed code adds
            ' surplusdate times its rate from the settings row. For example, "1,5" with
            ' surplusdate 3, company_tj 10 and company_products 4 costs 3*10 + 3*4 = 42.
            If AppFun.ContainStr(roptjunit, "1", ","c) Then
                roptjnum = roptjnum + surplusdate * rsjfset("company_tj").Value
            End If
            If AppFun.ContainStr(roptjunit, "2", ","c) Then
                roptjnum = roptjnum + surplusdate * rsjfset("company_job").Value
            End If
            If AppFun.ContainStr(roptjunit, "4", ","c) Then
                roptjnum = roptjnum + surplusdate * rsjfset("company_info").Value
            End If
            If AppFun.ContainStr(roptjunit, "5", ","c) Then
                roptjnum = roptjnum + surplusdate * rsjfset("company_products").Value
            End If
            If AppFun.ContainStr(roptjunit, "6", ","c) Then
                roptjnum = roptjnum + surplusdate * rsjfset("company_company").Value
            End If
            If AppFun.ContainStr(roptjunit, "7", ","c) Then
                roptjnum = roptjnum + surplusdate * rsjfset("company_hot").Value
            End If
            rsjfset.close
            rsjfset = Nothing
            ' The member's points row is found by the company's user id, with single quotes
            ' doubled for the string literal.
            RsJF = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(rs2("c_userid").Value & "", "'", "''") & "'", 1, 2)
            ' A missing points row or a balance below the cost both alert and go back without
            ' changing either record. Response.End stops the page there.
            If RsJF.eof Then
                Response.Write("<script language=javascript>alert('此会员的还没有产生积分!');history.go(-1);</script>")
                RsJF.close
                rs2.close
                Response.End
            ElseIf RsJF("D_num").Value < roptjnum Then
                Response.Write("<script language=javascript>alert('此会员的积分不够提交本次广告!');history.go(-1);</script>")
                RsJF.close
                rs2.close
                Response.End
            Else
                ' The points balance is saved first, and then the company's C_tjunit is set to 1
                ' to mark it recommended.
                RsJF("D_num").Value = RsJF("D_num").Value - roptjnum
                RsJF.update
                RsJF.close
                RsJF = Nothing
                rs2("C_tjunit").Value = 1
                rs2.update
                rs2.close
                rs2 = Nothing
                Response.Write("<script language=javascript>" & vbCrLf & "alert('审核推荐成功！');" & vbCrLf & "location='Company_list.aspx?page=" & HttpUtility.JavaScriptStringEncode(pageNo & "") & "&tj=" & HttpUtility.JavaScriptStringEncode(Tj & "") & "';" & vbCrLf & "</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the shared database connection once the page's work is done.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
