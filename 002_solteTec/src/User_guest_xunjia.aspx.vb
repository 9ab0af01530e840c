''' <summary>
''' Lists the logged-in user's Asean_xunjia rows whose s_type equals the "type" request value, which
''' defaults to 0 here, sorted newest first and paged by SiteListnum, moving to the requested page
''' only when rows exist. cplytj counts the same user's rows for one type, but it defaults "type" to
''' 1 and builds a query only for values 1, 2 and 3. Page_Loaded closes Rs and then the DBMS
''' connection, so Page_Load must already have opened Rs.
''' </summary>
Public Class user_User_guest_xunjia
    Inherits MemberLoginPage
	 Protected Rs As ADODB.Recordset
	
   Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim Types=AppFun.IsNull(Request("type"),0)
		Rs = DBMS.Execute("SELECT * FROM Asean_xunjia  Where Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' and s_type=" & CLng(Types) & "  Order By id Desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
			Rs.AbsolutePage = AppFun.IsNull(Request("page"),1)
        End If
    End Sub
	
	Protected Function cplytj()
		Dim counttj,lytype	
		counttj=""
		lytype = AppFun.IsNull(Request("type"),1)
		If lytype = 1 Then counttj = "Select Count(Id) As InfoCount From Asean_xunjia Where Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' And S_type=1" 
		If lytype = 2 Then counttj = "Select Count(Id) As InfoCount From Asean_xunjia Where Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' And S_type=2" 
		If lytype = 3 Then counttj = "Select Count(Id) As InfoCount From Asean_xunjia Where Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' And S_type=3" 
		cplytj = DBMS.ExecScalar(counttj)
    End Function
	
	Protected Sub Page_Loaded()	    
		Rs.Close()
		Rs = Nothing
        DBMS.Close()
    End Sub
	
End Class
