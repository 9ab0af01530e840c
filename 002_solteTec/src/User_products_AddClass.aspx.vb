''' <summary>
''' Saves a new product series for the logged-in member as a row in Asean_MemberClass, then applies
''' a per-member limit. When the form posts send=isok, Page_Load calls Add first, so the row is
''' written before any limit is checked. It then reads the member's M_Habitus and counts the
''' member's Asean_Productscn rows. If that count reaches the limit for habitus 11, 6 or 3, it
''' redirects to the error page; other habitus values have no limit.
''' </summary>
Public Class user_User_products_AddClass
    Inherits MemberLoginPage


    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Form("send") = "isok" Then Add() '添加产品分类
        Dim myhabitus, i, P_Classnum
        myhabitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'")
        P_Classnum = DBMS.ExecScalar("select count(1) from Asean_Productscn where P_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'")
        i = myhabitus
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
    End Sub
    Sub Add()
        Dim MC_Name, MC_Explain
        MC_Name = Request.Form("MC_Name")
        MC_Explain = Request.Form("MC_Explain")

        ' The keyset cursor with optimistic locking lets AddNew and Update write through the
        ' recordset. Every new series starts with MC_OrderBy 1.
        Dim Rs: Rs = DBMS.Execute("Asean_MemberClass", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        Rs.AddNew()
        Rs.Fields("MC_Name").Value = MC_Name
        Rs.Fields("MC_Explain").Value = MC_Explain
        Rs.Fields("MC_OrderBy").Value = 1
        Rs.Fields("MC_Userid").Value = AppConst.CookieUserID
        Rs.Update()
        Rs.Close()
        Rs = Nothing
        Response.Write("<script language=javascript>" & vbCrLf & "if (confirm('产品系列添加成功！\n继续添加吗？')){" & vbCrLf & "location='User_products_AddClass.aspx';" & vbCrLf & "}else{" & vbCrLf & "location='User_products_Class.aspx';" & vbCrLf & "}</script>")
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
