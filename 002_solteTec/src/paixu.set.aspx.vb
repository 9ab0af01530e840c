''' <summary>
''' Reads one Asean_info row's id, title and I_paixu sort value into rs for display. When "action"
''' is "up", up writes the posted paixu value to that row. It then sends the browser back to
''' info_manage.aspx, carrying the posted page and I_unit. Page_Loaded closes rs and the connection.
''' </summary>
Public Class Admin_Info_manage_paixu_set
    Inherits AdminPurviewPage

    Protected rs As ADODB.Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rs = DBMS.Execute("select id,I_title,I_paixu from Asean_info where id=" & CLng(Val(Request("id"))), 1, 1)
        if request("action")="up" then up()
    End Sub
    Sub up()
        dim page,I_unit,I_paixu
        page=Request.Form("page")
        I_unit=Request.Form("I_unit")
        ' Val turns an empty or non-numeric sort value into 0 before CInt.
        I_paixu=cint(Val(Request("paixu")))
        ' Values outside the Integer range make CInt throw before any update is sent.
        dbms.execute("update Asean_info set I_paixu='" & I_paixu & "'where id=" & CLng(Val(Request("id"))),1,1)
        ' Values are URL-encoded for the query string, then JavaScript-encoded so they stay inside
        ' the single-quoted script literal.
        Response.write("<script language=javascript>" & vbcrlf & _
        "alert('设置成功！');" & vbcrlf & _
        "location='info_manage.aspx?page=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(page)) & "&I_unit=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(I_unit)) & "';" & vbcrlf & _
        "</script>")
    End sub
 Protected Sub Page_Loaded()
 	rs.close
 	rs=nothing	
 	DBMS.close
 end sub
End Class
