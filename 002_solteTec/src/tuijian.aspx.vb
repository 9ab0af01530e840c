' Admin page for recommended products, listing rows with Isprice=0, P_unit=1 and P_Unitb=1.
' action=del runs del, which takes a product out of that listing. action=ok charges the product
' owner's points for a recommendation and then sets the product's p_tjunit flag. The cost is the
' products_tj setting scaled by the product's p_dqtime. Missing or insufficient points stop the
' request with a script alert. The listing is read after either action, so it reflects the change.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls


Public Class Admin_products_manage_tuijian
    Inherits AdminPurviewPage

    Protected rs, LngPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Products"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim id, action

        id = Request.QueryString("id")
        action = Request("action")
        If action = "del" Then
            del()
        End If

        If action = "ok" Then
            Dim Rs1, number, Rs2, Rs4

            '专家推荐处理 
            Rs4 = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            ' products_tj comes from the first row of Asean_jifengset and is the base cost.
            Rs2 = DBMS.Execute("select * from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            number = Rs2("products_tj").value
            Rs2.close()
            Rs2 = Nothing

            ' Only 1, 2, 3, 6 and 12 scale the cost, and any other value charges the base once. A
            ' base of 10 with p_dqtime 6 costs 60.
            Select Case Rs4("p_dqtime").value
                Case 1
                    number = number * 1
                Case 2
                    number = number * 2
                Case 3
                    number = number * 3
                Case 6
                    number = number * 6
                Case 12
                    number = number * 12
                Case Else
                    number = number * 1
            End Select

            ' Appending "" turns a null p_userid into text before its quotes are doubled.
            Rs1 = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(Rs4("p_userid").value & "", "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            If Rs1.eof Then
                Response.write("<script language=javascript>alert('此会员的还没有产生积分!');history.go(-1);</script>")
                ' Response.End stops the page here, so no points are deducted and no flag is set.
                Response.end()
            Else
                ' An equal balance is enough: 60 points against a cost of 60 leaves 0.
                If Rs1("D_num").value < number Then
                    Response.write("<script language=javascript>alert('此会员的积分不够提交本次广告!');history.go(-1);</script>")
                    Response.end()
                Else
                    ' The points are saved first, and only then is the product marked recommended.
                    Rs1("D_num").value = Rs1("D_num").value - number
                    Rs1.update
                    Rs1.close()
                    Rs1 = Nothing
                    Rs4("p_tjunit").Value = 1
                    Rs4.update
                    Rs4.close()
                    Rs4 = Nothing
                End If
            End If
        End If
        ' Returns the page given by "page" (default 1), sized by the site list length.
        rs = SqlRecordset.Get("select * from SQL_products where Isprice=0 and P_unit=1 and P_Unitb=1 order by id desc", AppConst.SiteListnum, AppFun.IsNull(Request("page"), 1))
    End Sub

    ''' <summary>
    ''' Setting P_Unitb to 0 drops the product from this listing's filter, and its generated detail
    ''' page in the Products channel is deleted.
    ''' </summary>
    Sub del()
        Dim id, rsProduct
        id = Request.QueryString("id")
        rsProduct = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(id) & "", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsProduct("P_Unit").value = 1
        rsProduct("P_Unitb").value = 0
        rsProduct.update
        rsProduct.close()
        rsProduct = Nothing
        MakeHtml.DeleteHtmlPage("Products", "detail", id, Nothing)
    End Sub
    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
