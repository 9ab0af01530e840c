Imports System.Web
Imports System.Collections.Generic
''' <summary>
''' Keeps a per-user shopping cart in session state under the key "onlineBuy". Buy creates and
''' stores an empty cart the first time it is read, and the shared methods then work on that one
''' list. GetIndex does a linear search by ProductId, and the lookup, add/update and remove methods
''' all rely on it. As a result, BuyProduct never puts the same ProductId into the cart twice. Every
''' call needs a current HttpContext with session state enabled.
''' </summary>
Public Class Cart
    Inherits List(Of solteTec.Product)

    Public Shared Function GetIndex(ByVal pid As Int32) As Integer
        For i = 0 To Buy.Count - 1
            If Buy(i).ProductId = pid Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Shared Function GetProduct(ByVal pid As Int32) As Product
        Dim idx As Integer = Cart.GetIndex(pid)
        If idx >= 0 Then
            Return Buy(idx)
        Else
            ' An unknown id gives a throwaway Product with qty 1 and price 0, and it is not added
            ' to the cart.
            Return New Product(pid, 1, 0)
        End If
    End Function

    Public Shared Sub BuyProduct(ByVal p As Product)
        Cart.BuyProduct(p.ProductId, p.QTY, p.Price)
    End Sub

    Public Shared Sub BuyProduct(ByVal pid As Int32, Optional ByVal qty As Int32 = 1, Optional ByVal price As Double = 0)
        Dim idx As Integer = Cart.GetIndex(pid)
        If idx >= 0 Then
            ' An existing entry is overwritten, not added to: buying id 5 with qty 2 and then with
            ' qty 3 leaves QTY at 3.
            Buy(idx).QTY = qty
            Buy(idx).Price = price
        Else
            Dim p As New Product(pid, qty, price)
            Buy.Add(p)
        End If
    End Sub


    Public Shared Sub RemoveProduct(ByVal pid As Int32)
        Dim idx As Integer = Cart.GetIndex(pid)
        If idx >= 0 Then
            Buy.RemoveAt(idx)
        End If
    End Sub

    Public Shared Function GetSumPrice() As Double
        Dim sumprice As Double = 0
        For Each p As Product In Buy
            sumprice += p.SumPrice
        Next
        Return sumprice
    End Function

    Public Shared Function GetProductsId() As String
        Dim pids As String = ""
        For Each p As Product In Buy
            pids &= p.ProductId & ","
        Next
        ' Trim drops the trailing comma, so ids 3 and 7 give "3,7", and an empty cart gives an
        ' empty string.
        Return pids.Trim(","c)
    End Function

    Public Shared ReadOnly Property Buy() As Cart
        Get
            Dim current As Cart = DirectCast(HttpContext.Current.Session("onlineBuy"), Cart)
            If current Is Nothing Then
                current = New Cart
                HttpContext.Current.Session("onlineBuy") = current
            End If
            Return current
        End Get
    End Property

End Class
