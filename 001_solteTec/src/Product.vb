''' <summary>购物车中的一件商品。</summary>
<Serializable()> _
Public Class Product
    ''' <summary>
    ''' Public mutable fields; SumPrice reads them on each access.
    ''' </summary>
    Public ProductId As Integer
    Public QTY As Integer
    Public Price As Double

    Public Sub New(ByVal pid As Integer, ByVal qty As Integer, ByVal price As Double)
        Me.ProductId = pid
        Me.QTY = qty
        Me.Price = price
    End Sub

    ''' <summary>小计：数量 × 单价。</summary>
    Public ReadOnly Property SumPrice() As Double
        Get
            ' Integer times Double gives a Double; for example, QTY 3 at Price 2.5 gives 7.5.
            Return QTY * Price
        End Get
    End Property
End Class
