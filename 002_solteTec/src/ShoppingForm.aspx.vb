''' <summary>
''' Adds each non-empty comma-separated id from the request to the cart with quantity 1 and price 0,
''' then redirects to the cart page.
''' </summary>
Public Class shopping_ShoppingForm
    Inherits ChannelPage
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim idList
        Dim ids As String()
        idList = AppFun.IsNull(Request("id"), "")

        ids = Split(idList, ",")

        For Each id As String In ids
            If AppFun.NotNull(id) Then
                Cart.BuyProduct(CInt(id), 1, 0.0)

            End If
        Next
        Response.Redirect("ShoppingCart.aspx")
    End Sub

End Class
