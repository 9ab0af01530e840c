Imports btBase.Data.ADOConfig
Imports btBase.Data
Imports btBase.String
Imports btBase.Cookies
Imports btBase.Math
Imports ADODB


''' <summary>
''' Lets a logged-in member set the M_safepwd column on their own Asean_Member row. Page_Load first
''' checks the member's product count against the limit for their M_Habitus value and redirects to
''' the error page when that limit is reached. On a post with send=isok it calls Adds to save the
''' posted value. It then reads the stored value into safepwd for the markup. Page_Loaded closes the
''' shared DBMS connection.
''' </summary>
Public Class user_User_products_Password
    Inherits MemberLoginPage
    ''' <summary>
    ''' Filled at the end of Page_Load, after any save, so the markup sees the value that was just
    ''' written.
    ''' </summary>
    Protected safepwd As Object
    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim M_Habitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & CookieUserID & "'")
        Dim productsnum = DBMS.ExecScalar("select count(1) from Asean_Productscn where P_userid='" & CookieUserID & "'")
        ' An M_Habitus value other than 11, 6 or 3 skips the count check. A count equal to the
        ' limit already redirects.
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
        If Request.Form("send")="isok" Then
            Call Adds()
        End If
        safepwd = DBMS.ExecScalar("Select M_safepwd from Asean_Member where M_userid='" & CookieUserID & "'")
    End Sub
    Sub Adds()
        Dim M_safepwd = Request.Form("M_safepwd")
        If IsNull(CookieUserID) Then
            Response.Redirect("login.aspx")
        End If
        ' The new value is assigned to the field of the returned recordset and saved with
        ' Rs.Update, not with an UPDATE statement.
        Dim Rs As Object = DBMS.ExecCommand("Select M_safepwd from Asean_Member where M_userid=?", CookieUserID)
        Rs("M_safepwd").Value = M_safepwd
        Rs.Update()
        Rs.Close()
        Rs = Nothing
        ' After the alert, the script reloads the page with a plain request, so refreshing the
        ' browser does not post the form again.
        Response.Write("<script language=javascript>" & vbCrLf & "alert('密码设置成功!');" & vbCrLf & "location='User_products_Password.aspx';" & vbCrLf & "</script>")
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
