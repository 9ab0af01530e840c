' Adds one product-info record for a member's company from an admin form. Page_Load calls AddInfo
' when the posted "send" field equals "isok", then stops with a message if the "u" query value is
' empty. AddInfo checks that the posted user id has a row in Asean_Company, appends the posted
' fields to Asean_info through an updatable recordset, and writes a script that either reopens
' this page or returns to Member_manage.aspx, passing usertype, page and keyword through
' QueryValue.
Imports System
Imports System.Web

Public Class Admin_Info_manage_add
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The insert runs before the "u" check, so a posted form is saved even when the query
        ' string lacks u.
        If Request.Form("send")="isok" Then AddInfo()
        Dim u=Request.QueryString("u")
        If u = "" Then
            Response.Write("会员不存在")
            Response.End
        End If
    End Sub

    Sub AddInfo()
        Dim CCompanyid = Request.Form("I_userid")
        ' Single quotes are doubled so the id stays inside the SQL string literal.
        Dim r2=DBMS.Execute("select C_userid from Asean_Company where C_userid='" & Replace(CStr(CCompanyid), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' A user without a company row gets an alert and back-navigation, and Response.End stops
        ' the request before anything is inserted.
        if r2.eof Then
            Response.Write("<script>alert('该用户还没有创建公司库');history.go(-1);</script>")
            r2.close
            Response.End
        end if
        r2.close
        r2 = nothing

        Dim page=Request.Form("page")
        Dim keyword=Request.Form("keyword")
        Dim usertype=Request.Form("usertype")

        Dim p1=Request.Form("I_Type")
        Dim p2=Request.Form("I_title")
        ' CLng throws on an empty or non-numeric s1, so the category must be posted.
        Dim p3=CLng(Request.Form("s1"))
        Dim p4=AppFun.IsNull(Request.Form("s2"),0)
        ' Empty keyword boxes still leave their commas; for example "a", "" and "c" give "a,,c".
        Dim p5=trim(Request.Form("I_Keyword")) & "," & trim(Request.Form("I_KeywordB")) & "," & trim(Request.Form("I_KeywordC"))
        Dim p6 As Object=CLng(Request.Form("I_JzTime"))
        ' The posted value is a day count; for example, 30 sets I_JzTime 30 days after the current
        ' time.
        p6=DateAdd("d",p6,Now)
        Dim p7=Request.Form("I_explain")
        Dim p8=Request.Form("I_specification")
        Dim p9=Request.Form("I_CountNumber")
        Dim p10=Request.Form("I_packageexplain")
        Dim p11=Request.Form("I_price")
        Dim p12=Request.Form("I_Pic")
        Dim p13=Request.Form("I_smallPic")
        ' The table is opened with a pessimistic lock only so AddNew and update can append one
        ' row.
        Dim r=DBMS.Execute("SELECT * from Asean_info",ADODB.CursorTypeEnum.adOpenDynamic,ADODB.LockTypeEnum.adLockPessimistic)

            r.AddNew
            r("I_Type").Value=p1
            r("I_title").Value=p2
            r("I_BigClassId").Value = p3
            r("I_SmallClassId").Value = p4
            r("I_Keyword").Value =  p5
            r("I_JzTime").Value =  p6
            r("I_explain").Value =  p7
            r("I_specification").Value =  p8
            r("I_CountNumber").Value =  p9
            r("I_packageexplain").Value =  p10
            r("I_price").Value =  p11
            r("I_Pic").Value =  p12
            r("I_smallPic").Value =  p13
            r("I_userid").Value =  CCompanyid
            r("I_Unit").Value =  1
            r("I_FbTime").Value =  now
            r.update
            r.close
            r=nothing
        Response.Write("<script language=javascript>" & vbCrLf & _
        "if (confirm('添加成功！\n继续添加吗？')){" & vbCrLf & _
        "location='Info_manage_add.aspx?u=" & QueryValue(CCompanyid) & "&usertype=" & QueryValue(usertype) & "&page=" & QueryValue(page) & "&keyword=" & QueryValue(keyword) & "';" & vbCrLf & _
        "}else{" & vbCrLf & _
        "location='Member_manage.aspx?usertype=" & QueryValue(usertype) & "&page=" & QueryValue(page) & "&keyword=" & QueryValue(keyword) & "';" & vbCrLf & _
        "}</script>")
    End Sub

    Private Function QueryValue(ByVal v As Object) As String
        ' Apostrophes become %27 so an encoded value cannot end the single-quoted JavaScript
        ' string it is written into.
        Return Replace(Server.UrlEncode(CStr(v) & ""), "'", "%27")
    End Function

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
