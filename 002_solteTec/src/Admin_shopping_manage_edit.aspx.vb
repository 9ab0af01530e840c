' Edits one product record in Asean_Productscn, chosen by the query-string id. When the request
' carries "send", modify first writes the posted form fields into that record and alerts success.
' Page_Load then reads the same record into Rs for display. Page_Loaded closes Rs and the
' connection.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Public Class Admin_shopping_manage_edit
    Inherits AdminPurviewPage

    Protected Rs As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Shopping"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The save runs before the read, so the displayed record already holds the new values.
        If Request("send") <> "" Then
            modify()
        End If
        Rs = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(Request.QueryString("id")), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Sub modify()
        Dim rss
        ' Single quotes in id are doubled before it goes into the SQL text.
        rss = DBMS.Execute("SELECT * from Asean_Productscn where id='" & Replace(Request("id"), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rss("P_name").value = Request.Form("P_name")
        rss("P_pattern").value = Request.Form("P_pattern")
        rss("P_BigClassId").value = Request.Form("s1")
        ' s1 is stored as posted, while a missing s2 subcategory becomes 0.
        rss("P_SmallClassId").value = AppFun.IsNull(Request.Form("s2"), 0)
        rss("P_from").value = Request.Form("P_from")
        rss("P_Keyword").value = Request.Form("P_Keyword")
        rss("P_explain").value = Request.Form("P_explain")
        rss("P_Userid").value = Request.Form("P_Userid")
        rss("P_price").value = Request.Form("P_price")
        rss.update()
        rss.close()
        rss = Nothing

        ' The alert's script steps back two history entries, past the posted form.
        AppFun.ShowAlertMessage("修改成功！", "history.go(-2)", True)

    End Sub
 
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
