''' <summary>
''' Shows a paged list of products in SQL_products with Isprice 0 and P_unit 1, after deleting any
''' products named in the comma-separated id query value. When id is set, del runs first and its
''' redirect back to this page ends the request, so the list loads afterward.
''' </summary>
Public Class Admin_products_manage_passed
    Inherits AdminPurviewPage

    Protected rs
    Protected LngPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Products"
        End Get
    End Property
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim i As Object
        i = Request.QueryString("id")
        If i <> "" Then
            del()
        End If

        Dim strSql As Object
        strSql = "select * from SQL_products where Isprice=0 and P_unit=1 order by id desc"
        ' SiteListnum sets the rows per page; the page number comes from the page request value.
        rs = SqlRecordset.Get(strSql, SiteListnum, IsNull(Request("page"), 1))
    End Sub
    Sub del()
        Dim num, nums
        Dim i
        num = Request.QueryString("id")
        nums = Split(num, ",")

        For i = 0 To UBound(nums)
            Execute("delete from Asean_Productscn where id=" & CLng(nums(i)), 1, 1)
            Call DeleteHtmlPage("Products", "detail", CLng(nums(i)), Nothing)
        Next
        Response.Redirect("products_manage_passed.aspx")
    End Sub
    Function GetCompanyUrl()
        Return AppFun.GetCompanyUrl(rs("M_Habitus").Value, rs("coid").Value, rs("P_Userid").Value)
    End Function
    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        Close()
    End Sub
End Class
