Imports System.Web.HttpContext
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Public Class User_User_Order_Detail
    Inherits MemberLoginPage

    Protected rse As Object
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CLng forces the id to a number, and doubling single quotes keeps the cookie user name
        ' inside its SQL string literal, so only an order of the logged-in user is loaded.
        rse = execute("select * from Sql_OrderFrom where id=" & CLng(IsNull(Request("id"), 0)) & " And UserName='" & Replace(CookieUserID, "'", "''") & "'", adOpenKeyset, adLockReadOnly)
        ' Only a form post with send=isok changes the order; any other request just loads it for
        ' display.
        If Request.Form("send") = "isok" Then
            Edit()
        End If
       
    End Sub

    Sub Edit()
        Dim Ordertype, Id
        Ordertype = Request.Form("Ordertype")
        Id = IsNull(Request.Form("Id"), 0)
        ' A dynamic cursor with a pessimistic lock lets this one row be updated in place; the
        ' UserName filter makes another member's id match nothing and fall into the EOF branch.
        Dim rs As Object = execute("Select * From Asean_OrderForm Where UserName='" & Replace(CookieUserID, "'", "''") & "' And Id=" & CLng(Id), adOpenDynamic, adLockPessimistic)
        If rs.EOF Then
            rs.Close()
            rs = Nothing
            ShowAlertMessage("订单不存在！", "User_products_order.aspx", True)
            Exit Sub
        End If
        rs("Ordertype").Value = Ordertype
        ' Begintime is reset to the server's current time on every type change.
        rs("Begintime").Value = DateTime.Now
        rs.Update()
        rs.Close()
        rs = Nothing
        ShowAlertMessage("订单修改成功！", "User_products_order.aspx", True)
    End Sub

    Protected Overloads Sub Page_Loaded()
        ' rse is opened on every request in Page_Load, so it is closed here before the shared DBMS
        ' connection.
        rse.Close
        rse = Nothing
        DBMS.close()
    End Sub

End Class
