''' <summary>
''' Shows a paged list of products in SQL_products with Isprice and P_unit both 0, after deleting
''' any products named in the id query value. Page_Load calls del when id is set, and del's redirect
''' ends that request, so the listing happens on the next one.
''' </summary>
Public Class Admin_products_manage_nopass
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
        rs = SqlRecordset.Get("select * from SQL_products where Isprice=0 and P_unit=0 order by id desc", SiteListnum, IsNull(Request("page"), 1))
    End Sub


    Sub del()
        Dim num, nums
        Dim i
        num = Request.QueryString("id")
        nums = Split(num, ",")

        ' For id "3,7" this deletes rows 3 and 7 and each one's generated detail page.
        For i = 0 To UBound(nums)
            Execute("delete from Asean_Productscn where id=" & CLng(nums(i)), 1, 1)
            Call DeleteHtmlPage("Products", "detail", CLng(nums(i)), Nothing)
        Next
        Response.Redirect("products_manage_nopass.aspx")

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
