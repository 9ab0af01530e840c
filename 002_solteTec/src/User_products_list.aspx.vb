Imports btBase.Data.ADOConfig
Imports btBase.Data
Imports btBase.String
Imports btBase.Cookies
Imports btBase.Math
Imports ADODB


''' <summary>
''' Lists the member's own products ten per page, after the same product-count redirect used on the
''' password page. The optional numeric C filters by P_MyClassID. Page_Load leaves Rs positioned on
''' the requested page. InitProductInfo reads the current row of Rs and sets the status and type
''' icon fields, so it has to be called for each row before those fields are used. CanReleaseProduct
''' returns the Infonum field that matches the member's M_Habitus value.
''' </summary>
Public Class user_User_products_list
    Inherits MemberLoginPage
    Protected Rs As Recordset
    Protected Hibit,HibitAlt,P_type,P_typeAlt As Object
    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Single quotes in the cookie user id are doubled before the id goes into the SQL string
        ' literal.
        Dim M_Habitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(CookieUserID, "'", "''") & "'")
        Dim productsnum = DBMS.ExecScalar("select count(1) from Asean_Productscn where P_userid='" & Replace(CookieUserID, "'", "''") & "'")
        Select Case M_Habitus
            Case 11
                ' Reaching the limit, not only going past it, sends the member to the error page.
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
        ' A missing C becomes 0, and Val turns non-numeric text into 0 too, so both cases list
        ' every class. Only a numeric value is concatenated into the SQL.
        Dim C= Val(IsNull(Request("C"), 0))
        Dim sql="Select P.id,P.P_Name,P.P_smallPic,P.P_price,P.P_danwei,P.P_type,P.P_Explain,P.P_Unit,p.p_safe,p.P_mb_tj,Mc.MC_Name From Asean_Productscn P Left Join Asean_MemberClass Mc On(P.P_MyClassID=Mc.id) Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' "
        If C<>0 Then sql=sql &"And P_MyClassID="& C &" "
        sql=sql &"Order By P.Id desc"
        ' A keyset cursor is used because PageSize, PageCount and AbsolutePage need a cursor that
        ' can be positioned.
        Rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs.PageSize = 10
        ' When the result is empty, AbsolutePage is left unset, because PageCount would give no
        ' valid page to move to.
        If Rs.EOF = False Then
            ' The page is clamped into 1..PageCount. For example, with 23 rows PageCount is 3, so
            ' page=7 becomes 3, and page=0 or page=abc becomes 1.
            Dim page = Int(Val(IsNull(Request("page"), "1")))
            If page < 1 Then page = 1
            If page > Rs.PageCount Then page = Rs.PageCount
            Rs.AbsolutePage = page
        End If
    End Sub

    ''' <summary>
    ''' Runs its own query on every call. Any M_Habitus value other than 3, 6 or 11 returns 0.
    ''' </summary>
    Protected Function CanReleaseProduct()
       Dim M_Habitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(CookieUserID, "'", "''") & "'")
        Select Case M_Habitus
            Case 3
                Return Infonum01
            Case 6
               Return Infonum02
            Case 11
                Return Infonum03
            Case Else
                Return 0
        End Select
    End Function
    Protected Sub InitProductInfo()
            ' A P_Unit outside 0 to 2 matches no case, so Hibit and HibitAlt keep whatever the
            ' previous row set.
            Select Case Rs.Fields("P_Unit").Value
            Case 0
                Hibit = "status_aud.gif"
                HibitAlt = "待审核"
            Case 1
                Hibit = "status_show.gif"
                HibitAlt = "已展示"
            Case 2
                Hibit = "status_none.gif"
                HibitAlt = "已撤下"
        End Select
        ' A P_type outside 0 to 3 gets the same icon and label as 0.
        Select Case Rs.Fields("P_type").Value
            Case 0
                P_type = "type_01.gif"
                P_typeAlt = "正常产品"
            Case 1
                P_type = "type_02.gif"
                P_typeAlt = "新品上市"
            Case 2
                P_type = "type_03.gif"
                P_typeAlt = "促销产品"
            Case 3
                P_type = "type_04.gif"
                P_typeAlt = "热卖产品"
            Case Else
                P_type = "type_01.gif"
                P_typeAlt = "正常产品"
        End Select
        End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
