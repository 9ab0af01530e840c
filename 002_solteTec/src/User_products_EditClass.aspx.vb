Imports btBase.Data.ADOConfig
Imports btBase.Data
Imports btBase.String
Imports btBase.Cookies
Imports btBase.Math
Imports ADODB


Public Class user_User_products_EditClass
    Inherits MemberLoginPage
    ''' <summary>
    ''' Record shown by the edit form and closed in Page_Loaded; Edit works on its own local Rs,
    ''' which shadows this field.
    ''' </summary>
    Protected Rs As Recordset
    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A post with send=isok is saved first, before the record is loaded for display.
        If Request.Form("send")="isok" Then
            Call Edit()
        End If
        ' A missing or non-numeric Id becomes 0 and is rejected.
        Dim theId = Val(IsNull(Request.QueryString("Id"), 0))
        If theId = 0 Then
            ShowAlertMessage("找不到相应记录！", "User_products_Class.aspx", True)
        End If
        ' The Mc_Userid condition limits the lookup to categories owned by the logged-in member,
        ' so another member's Id finds no row.
        Rs = DBMS.Execute("Select * From Asean_MemberClass Where Mc_Userid='" & CStr(CookieUserID).Replace("'", "''") & "' And Id=" & theId, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Rs.EOF Then
            ShowAlertMessage("找不到相应记录！", "User_products_Class.aspx", True)
        End If
        Dim M_Habitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(CookieUserID, "'", "''") & "'")
        Dim productsnum = DBMS.ExecScalar("select count(1) from Asean_Productscn where P_userid='" & Replace(CookieUserID, "'", "''") & "'")
        ' Levels 11, 6 and 3 are capped at productsnum03, productsnum02 and productsnum01
        ' products; reaching the cap redirects to the error page. Other levels are not checked.
        Select Case M_Habitus
            Case 11
                If productsnum >= productsnum03 Then
                    Response.Redirect("User_system_error.aspx?Action=Products")
                    Response.End()
                End If
            Case 6
                If productsnum >= productsnum02 Then
                    Response.Redirect("User_system_error.aspx?Action=Products")
                    Response.End()
                End If
            Case 3
                If productsnum >= productsnum01 Then
                    Response.Redirect("User_system_error.aspx?Action=Products")
                    Response.End()
                End If
        End Select
    End Sub
    Sub Edit()
        Dim Mc_Name = Request.Form("MC_Name")
        Dim Mc_Explain = Request.Form("MC_Explain")
        ' The id comes from the posted theId field, not from the query string.
        Dim theId = IsNull(Request.Form("theId"), 0)
        ' A dynamic cursor with pessimistic locking lets the row be changed and saved through
        ' Update.
        Dim Rs As Object = DBMS.Execute("Select * From Asean_MemberClass Where MC_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & Val(theId), CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        If Rs.EOF Then
            Rs.Close()
            Rs = Nothing
            Call ShowAlertMessage("找不到相应记录！", "User_products_Class.aspx", True)
            Exit Sub
        End If
        Rs("MC_Name").Value = Mc_Name
        Rs("MC_Explain").Value = Mc_Explain
        Rs.Update()
        Rs.Close()
        Rs = Nothing
        Call ShowAlertMessage("产品系列修改成功！", "User_products_Class.aspx", True)
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
