Imports btBase.Data.ADOConfig
Imports btBase.Data
Imports btBase.String
Imports btBase.Cookies
Imports btBase.Math
Imports ADODB


''' <summary>
''' Shows the member's Sql_OrderFrom rows, newest ID first, twenty per page. Page_Load clamps the
''' requested page into 1..PageCount and keeps it in lngPage. Page_Loaded closes the recordset and
''' then the connection.
''' </summary>
Public Class user_User_products_order
    Inherits MemberLoginPage
    Protected rs As Recordset
    Protected lngPage As Int32
    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Rs = DBMS.Execute("select * from Sql_OrderFrom where UserName='" & CStr(CookieUserID).Replace("'", "''") & "' order by ID desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim page = Int(Val(IsNull(Request("page"), "1")))
        Rs.PageSize = 20
        If Rs.EOF = False Then
            If page < 1 Then page = 1
            If page > Rs.PageCount Then page = Rs.PageCount
            ' lngPage stays 0 when no rows match.
            lngPage = page
            Rs.AbsolutePage = lngPage
        End If
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
