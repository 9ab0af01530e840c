Imports System.data
Imports System
Imports System.Web

Public Class user_User_products_Class
    Inherits MemberLoginPage


#Region "声明变量"
    Protected Rs As ADODB.Recordset
    Protected errmsg As String

#End Region
#Region "主程式"
    '**************************************************
    '函数名：Page_Load
    '作  用：主程序
    '参  数：
    '返回值：
    '**************************************************
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myhabitus, i, P_Classnum
        myhabitus = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'")
        P_Classnum = DBMS.ExecScalar("select count(1) from Asean_Productscn where P_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'")
        i = myhabitus
        ' Habitus 11, 6 and 3 use Productsnum03, Productsnum02 and Productsnum01 as limits. A
        ' product count at or above the limit redirects before the list is queried. For example,
        ' habitus 6 with 10 products and a Productsnum02 of 10 is sent to the error page.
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
        '*************************开始查询信息*************************************
        Rs = DBMS.Execute("Select * From Asean_MemberClass Where MC_Userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "' Order By MC_OrderBy Desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly) ''查询出当前会员的产品
        Rs.PageSize = AppConst.SiteListnum
        ' The page number comes from the page request value and falls back to 1 through
        ' AppFun.IsNull. PageSize must be set before AbsolutePage so the page boundaries follow
        ' SiteListnum. With no rows, no page is chosen and errmsg carries the notice instead.
        If Not Rs.EOF Then Rs.AbsolutePage = CInt(AppFun.IsNull(Request("page"), 1)) Else errmsg = "<center><font color='#FF0000'>您还没有发布商业机会！</font></center>"
    End Sub
    '**************************************************
    '函数名：Page_Loaded
    '作  用：关闭页面事件
    '参  数：
    '返回值：
    '**************************************************
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
#End Region

End Class
