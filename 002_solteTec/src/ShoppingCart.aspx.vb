' Builds the shopping-cart page. Page_Load may first remove posted items, then turns the cart's
' product ids into a comma list. It queries product rows, seller names and seller emails for those
' ids, plus the current member's contact record. The page calls InitProductInfo once per product
' row in rs; it reads each posted quantity by cart index and writes quantity and price back into
' the cart, and Amount and SumPrice expose the product it last set. Page_Loaded closes both
' recordsets and the connection.
Imports System.Collections.Generic

Public Class shopping_ShoppingCart
    Inherits ChannelPage

    Protected rs, rs_date As ADODB.Recordset
    Protected receiver, receiverMail
    Private currProduct As Product
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim strSql
        ' Del ends with a redirect, so a delete post never reaches the queries below.
        If Request.Form("ID") <> "" AndAlso Request("action") = "del" Then Del()
        Dim shoppingID
        shoppingID = ToIdList(Cart.GetProductsId)
        ' With an empty cart rs stays Nothing, which Page_Loaded checks for, and receiver and
        ' receiverMail stay empty.
        If AppFun.NotNull(shoppingID) Then
            strSql = "select P_name,P_from,P_pattern,P_pic,P_price, Asean_Productscn.id,Asean_Company.C_name,Asean_Company.C_ceo from Asean_Productscn left join Asean_Company on(Asean_Company.C_userid=Asean_Productscn.P_userid) where Asean_Productscn.id In(" & shoppingID & ") "
            rs = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

            strSql = "select Asean_Productscn.P_name,Asean_Productscn.P_from,Asean_Productscn.P_pattern,Asean_Productscn.P_pic,Asean_Productscn.id,Asean_Company.C_name,Asean_Company.C_ceo from Asean_Productscn left join Asean_Company on(Asean_Company.C_userid=Asean_Productscn.P_userid) where Asean_Productscn.id In(" & shoppingID & ")"
            Dim rs1 As Object = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs1.EOF
                ' Each matching product row appends "ceo(company)<br>", so one seller can appear
                ' several times.
                receiver = receiver & String.Format("{0}({1})<br>", rs1("C_ceo").Value, rs1("C_name").Value)
                rs1.MoveNext()
            Loop
            rs1.Close()
            rs1 = Nothing
            strSql = "select m_email,Asean_Productscn.P_userid from Asean_Member left join Asean_Productscn on(Asean_Member.M_userid=Asean_Productscn.P_userid) where Asean_Productscn.id In(" & shoppingID & ")"
            Dim rs2 As Object = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs2.EOF
                ' Addresses are joined with a trailing comma, for example "a@x,b@y,".
                receiverMail = receiverMail & rs2("M_email").Value & ","
                rs2.MoveNext()
            Loop
            rs2.Close()
            rs2 = Nothing
        End If
        rs_date = DBMS.Execute("select Asean_Member.M_Combined,Asean_Member.M_name,Asean_Member.M_Adder,Asean_Member.M_Tel,Asean_Member.M_Email,Asean_Company.C_Name,Asean_Company.C_CEO , Asean_Member.M_Zipcode from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    ''' <summary>
    ''' Keeps only parts that parse as integers and rewrites them in invariant form, so " 3, x,07"
    ''' gives "3,7"; input with no valid part gives an empty string.
    ''' </summary>
    Private Shared Function ToIdList(ByVal value As Object) As String
        Dim ids As New List(Of String)
        For Each part As String In CStr(value).Split(","c)
            Dim n As Integer
            If Integer.TryParse(part.Trim(), n) Then ids.Add(n.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", ids.ToArray())
    End Function
    Public Sub InitProductInfo()
        Dim index = Cart.GetIndex(rs("id").Value)
        currProduct = Cart.GetProduct(rs("id").Value)
        Dim strAmount = AppFun.IsNull(Request.Form("amount"), "")
        Dim arr = strAmount.Split(",")
        ' A negative index, or fewer posted amounts than the index needs, keeps the quantity
        ' already stored in the cart.
        If arr.Length > index AndAlso index >= 0 Then
            currProduct.QTY = AppFun.IsNull(arr(index), 1)
        End If
        ' Zero or negative quantities become 1.
        If currProduct.QTY <= 0 Then currProduct.QTY = 1
        Dim price = rs("P_price").Value
        ' An unparseable price leaves Price at 0.
        Double.TryParse(price, currProduct.Price)
        Cart.BuyProduct(currProduct)
    End Sub
    Public Sub Del()
        Dim id = AppFun.IsNull(Request.Form("id"), "")

        Dim IDS = id.Split(",")
        ' Each comma-separated part is removed from the cart separately.
        For Each id In IDS
            Cart.RemoveProduct(id)
        Next
        Response.Redirect("ShoppingCart.aspx")

    End Sub
    ''' <summary>
    ''' Amount and SumPrice read the product set by the most recent InitProductInfo call.
    ''' </summary>
    Public ReadOnly Property Amount() As Integer
        Get
            Return currProduct.QTY
        End Get

    End Property
    Public ReadOnly Property SumPrice() As Double
        Get
            Return currProduct.SumPrice

        End Get
    End Property

    Protected Sub Page_Loaded()
        If rs IsNot Nothing Then rs.Close()
        rs = Nothing
        rs_date.Close()
        rs_date = Nothing
        DBMS.Close()
    End Sub
End Class
