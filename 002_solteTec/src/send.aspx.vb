Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Public Class shopping_send
    Inherits ChannelPage
    Protected rslist As ADODB.Recordset
    Protected rsProduct As ADODB.Recordset

    ''' <summary>
    ''' Fills one template placeholder. Group 1 of the match is the field name, compared without
    ''' regard to case. It checks the current order row first, then the current product row, then a
    ''' property of this page. Order fields therefore win over product fields with the same name. If
    ''' nothing matches, it returns the whole match, so the placeholder text stays in the mail.
    ''' </summary>
    Private Function ReplaceFieldValue(ByVal match As Match) As String
        Dim iRecord As Integer = 0
        For iRecord = 0 To rslist.Fields.Count - 1
            If String.Compare(rslist.Fields(iRecord).Name, match.Groups(1).Value, True) = 0 Then
                Return CStr(rslist.Fields(iRecord).Value)
            End If
        Next

        Dim iLoop As Integer = 0
        For iLoop = 0 To rsProduct.Fields.Count - 1
            If String.Compare(rsProduct.Fields(iLoop).Name, match.Groups(1).Value, True) = 0 Then
                Return CStr(rsProduct.Fields(iLoop).Value)
            End If
        Next

        Dim objvalue = AppFun.DynamicGetPropertyValue(Me.GetType(), Me, match.Groups(1).Value)
        If objvalue IsNot Nothing Then
            Return CStr(objvalue)
        End If
        Return match.Value
    End Function

    ''' <summary>
    ''' Splits on commas, trims spaces and single quotes, and keeps only parts that parse as
    ''' integers. For example, "'3', x ,12" becomes "3,12", and null becomes "". The result goes
    ''' inside the SQL IN(...), so only digits and commas reach the query.
    ''' </summary>
    Private Shared Function ToIdList(ByVal ids As String) As String
        Dim list As New List(Of String)
        If ids IsNot Nothing Then
            For Each part As String In ids.Split(","c)
                Dim id As Integer
                If Integer.TryParse(part.Trim().Trim("'"c), id) Then
                    list.Add(id.ToString())
                End If
            Next
        End If
        Return String.Join(",", list)
    End Function

    Public Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Redirect with a single argument ends the response, so an empty cart never reaches the
        ' order code.
        If Cart.Buy.Count <= 0 Then
            Response.Redirect("index.html")
        End If

        Dim productsId As String = ToIdList(Cart.GetProductsId())
        Dim company = Request.Form("company")
        Dim name = Request.Form("name")
        Dim tel = Request.Form("Tel")
        Dim email = Request.Form("email")
        Dim receiveMail = Request.Form("to")
        ' The template is read once, using the system default encoding, and reused for every
        ' product's mail.
        Dim html As String = File.ReadAllText(Me.MapPath("~/Templets/Shopping/OrderMail.html"), Encoding.Default)
        ' The aliases P_id and ProductName are the names read in the loop below, and they can also
        ' appear as template placeholders. Because of the left join, a product with no matching
        ' member still appears, with a null M_email.
        Dim sql As String = "SELECT Asean_Productscn.id As P_id, P_name As ProductName, P_Pattern As Pattern, P_userid,M_email from Asean_Productscn left join Asean_Member on (P_userid=M_userid) where Asean_Productscn.id in(" & productsId & ")"
        rsProduct = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        '此处对Asean_OrderForm表插入订单信息
        rslist = DBMS.Execute("select * from Asean_OrderForm", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        Dim i As Integer = 0
        Do While Not rsProduct.EOF
            Dim username = rsProduct.Fields("P_userid").Value
            Dim product As Product = Cart.GetProduct(CInt(rsProduct.Fields("P_id").Value))

            '1)通过邮件发送
            Dim subject = rsProduct.Fields("ProductName").Value
            subject &= "的订单信息|"
            ' Rnd() is in [0,1), so Int(90000*Rnd()) is 0 to 89999, and adding 10000 gives a
            ' five-digit 10000 to 99999. Appended to the 14-character timestamp, this makes a
            ' 19-character order number.
            Dim prcRndNum = Int(90000 * Rnd()) + 10000
            Dim prcCutTime = Now()
            Dim ordernumber = prcCutTime.ToString("yyyyMMddHHmmss") & prcRndNum
            ' Each product gets its own new order row, with its quantity and summed price taken
            ' from the cart entry. ADO saves a pending new row when AddNew is called again.
            rslist.AddNew()
            rslist.Fields("OrderFormNum").Value = ordernumber
            rslist.Fields("UserName").Value = username
            rslist.Fields("ProductsID").Value = product.ProductId
            rslist.Fields("ProductsNum").Value = product.QTY
            rslist.Fields("InputTime").Value = DateTime.Now
            rslist.Fields("ContacterName").Value = name
            rslist.Fields("Address").Value = Request.Form("M_Adder")
            rslist.Fields("Ordertype").Value = 0
            rslist.Fields("Begintime").Value = DateTime.Now
            rslist.Fields("NeedInvoice").Value = Request.Form("NeedInvoice")
            rslist.Fields("ZipCode").Value = Request.Form("ZipCode")
            rslist.Fields("Mobile").Value = Request.Form("M_Combined")
            rslist.Fields("Phone").Value = tel
            rslist.Fields("InvoiceContent").Value = Request.Form("InvoiceContent")
            rslist.Fields("Remark").Value = Request.Form("body")
            rslist.Fields("MoneyReceipt").Value = product.SumPrice
            rslist.Fields("PaymentType").Value = 0
            rslist.Fields("Email").Value = email

            ' The mail is rendered after the fields are set, so placeholders see this order's
            ' values through ReplaceFieldValue.
            Dim contents As String = AppFun.MakePageContext(Me, html, True, AddressOf ReplaceFieldValue, Nothing, False)
            ' The mail goes to the email of the member who owns the product, with the buyer's
            ' email passed as the last argument.
            AppFun.SendMail(rsProduct.Fields("M_email").Value, subject, contents, email)

            rsProduct.MoveNext()
            i += 1
        Loop
        ' Saves the last pending new row. The earlier rows were saved by the following AddNew
        ' calls.
        rslist.Update()
        rslist.Close()
        rslist = Nothing
        rsProduct.Close()
        rsProduct = Nothing
        ' The cart is emptied only after every row has been written and every mail sent.
        Cart.Buy.Clear()
        AppFun.ShowAlertMessage("您的订单信息已经通过邮件形式发送到 " & email & "，请注意查收！", AppConst.SiteUrl & "/Shopping/index.html", True)
    End Sub
End Class
