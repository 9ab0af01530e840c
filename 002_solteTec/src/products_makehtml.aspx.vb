' Lists SQL_products rows with Isprice=0 and P_unit=1 in pages, and gives each row a generate link
' whose colour shows whether its detail HTML file already exists. Any id in the query string first
' deletes those products and their generated pages. CheckHtml and GetCompanyUrl read the current
' row of rs, so they only work while the markup is iterating it.
Imports AppFun
Imports AppConst
Imports Ads
Public Class Admin_products_makehtml : Inherits AdminPurviewPage
    Protected rs, LngPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Products"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim action = Request.QueryString("id")
        If action <> "" Then
            del()
        End If

        rs = SqlRecordset.Get("select * from SQL_products where Isprice=0 and P_unit=1 order by id desc", SiteListnum, IsNull(Request("page"), 1))
    End Sub


    Sub del()
        dim id = Request.QueryString("id")
        Dim Sql As String
        ' The id parameter is a comma-separated list, so "5,9" deletes rows 5 and 9 and both
        ' detail pages; CLng rejects any item that is not numeric.
        Dim Sqlarr = Split(id, ",")
        For I As Object = 0 To UBound(Sqlarr)
            Sql = "delete from Asean_Productscn where id=" & CLng(Sqlarr(I))
            dbms.execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            MakeHtml.DeleteHtmlPage("Products", "detail", CLng(Sqlarr(I)), Nothing)
        Next
        ' The redirect ends the request, so the listing query in Page_Load never runs after a
        ' delete.
        Response.redirect("products_manage_passed.aspx")
    End Sub

    Protected Function CheckHtml()
        Dim id As Integer = rs("id").value
        Dim fileName As String = MakeHtml.GetDetailHtml(id, Nothing)

        fileName = System.IO.Path.Combine(AppConst.SiteRootPath, "products/" & fileName)

        ' The checked path is SiteRootPath plus products/ plus the detail file name. A missing
        ' file gives the red first-generation link; an existing one gives the plain regenerate
        ' link.
        If IO.File.Exists(fileName) Then
            return string.Format("<a href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}&bcid={2}&scid={3}' title='重新生成该产品信息'>生成</a>", _
                         "products", id, rs("P_bigclassid").value, rs("P_smallclassid").value)
        Else
            return string.Format("<a style='color:red' href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}&bcid={2}&scid={3}' title='首次生成该产品信息'>生成</a>", _
                                 "products", id, rs("P_bigclassid").value, rs("P_smallclassid").value)
        End If

    End Function

    Function GetCompanyUrl()
        Return AppFun.GetCompanyUrl(rs("M_Habitus").Value, rs("coid").Value, rs("P_Userid").Value)
    End Function


    Protected Sub Page_Loaded()
        rs.close
        rs = nothing
        dbms.close
    End Sub



End Class
