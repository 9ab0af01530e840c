Imports solteTec.DBMS
Imports System.Web.UI.WebControls
Imports System.Web
Public Class Include_Company_hit
    Inherits BasePage

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Id, rs
        Id = AppFun.IsNull(Request.QueryString("id"), 0)
        Dim IdNum As Long
        ' A non-numeric id becomes 0 and is only ever concatenated as a number.
        If Not Long.TryParse(CStr(Id), IdNum) Then IdNum = 0
        rs = DBMS.Execute("Select id, C_hits from Asean_Company where id=" & IdNum, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        ' If no row matches, the response ends with empty output.
        If rs.eof Then rs.close() : Response.End()
        rs("C_hits").Value = rs("C_hits").Value + 1
        rs.Update()
        ' Writes the value after the update, e.g. 41 becomes document.write ("42");
        Response.Write("document.write (""" & rs("C_hits").Value & """);")
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
