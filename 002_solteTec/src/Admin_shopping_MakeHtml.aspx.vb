' Shows an admin page that lists priced products (Isprice=1, P_unit=1), newest first, one page at
' a time. The page size is the site's list size. For each listed row, CheckHtml builds a link that
' generates that product's static detail page. A query-string id list instead deletes those
' records and their generated pages, then redirects. Page_Loaded closes the recordset and the
' database connection.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.IO

Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class Admin_shopping_MakeHtml
    Inherits AdminPurviewPage

    ''' <summary>
    ''' rs is shared by Page_Load, CheckHtml and Page_Loaded, and CheckHtml reads its current row.
    ''' LngPage is the requested page, and is 1 when "page" is absent.
    ''' </summary>
    Protected rs, LngPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Shopping"
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        rs = DBMS.Execute("select * from SQL_products where Isprice=1 and P_unit=1 order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        LngPage = AppFun.IsNull(Request("page"), 1)
        rs.pagesize = AppConst.SiteListnum
        ' Paging is only positioned when rows exist. With pagesize 20 and page 3, the cursor lands
        ' on the 41st row.
        If Not rs.eof Then
            rs.absolutepage = LngPage
        End If

        Dim id As Object = Request.QueryString("id")

        If id <> "" Then
            del()
        End If

    End Sub


    Protected Function CheckHtml()
        Dim id As Integer, FileName As String
        id = rs("id").Value
        FileName = MakeHtml.GetDetailHtml(id, Nothing)

        ' MakeHtml returns a relative name, which is resolved under shopping/ in the site root.
        FileName = Path.Combine(AppConst.SiteRootPath, "shopping/" & FileName)
        ' An existing file gives a plain "regenerate" link, and a missing one gives a red
        ' first-time link.
        If File.Exists(FileName) Then
            Return String.Format("<a href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}&bcid={2}&scid={3}' title='重新生成该产品信息'>生成</a>", "shopping", id, rs("P_bigclassid").Value, rs("P_smallclassid").Value)
        Else
            '首次生成
            Return String.Format("<a style='color:red' href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}&bcid={2}&scid={3}' title='首次生成该产品信息'>生成</a>", "shopping", id, rs("P_bigclassid").Value, rs("P_smallclassid").Value)
        End If
    End Function

    Sub del()
        Dim id, idarry, i
        id = Request.QueryString("id")
        ' id may be comma-separated: "5,9" deletes two records, and each part must convert with
        ' CLng.
        idarry = Split(id, ",")
        For i = 0 To UBound(idarry)
            DBMS.ExecNonQuery("delete from Asean_Productscn where id=" & CLng(idarry(i)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            MakeHtml.DeleteHtmlPage("Shopping", "detail", CLng(idarry(i)), Nothing)
        Next
        Response.Redirect("Shopping_manage_passed.aspx")
    End Sub

    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
