' Shows a pop-up list of big classes, each followed by its small classes, and preselects the
' entries named in the "val" request value. On OK, it writes the chosen codes back into a field of
' the opener window. Page_Load fills lstClasses only on the first request. btnOK_Click then reads
' the posted selections and depends on the value format built there: "B{id}!" for a big class and
' "B{id}!;S{id}!" for a small class under it.
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Class Admin_SelectClass
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsPostBack = False Then
            Dim sval As Object = AppFun.IsNull(Request("val"), "")
            Dim sql As Object = "SELECT id, PBC_name FROM Asean_BigClass order by PBC_reorder"
            Dim Rs As ADODB.Recordset = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Dim itm As ListItem
            While Rs.EOF = False
                Dim PBC_id As Object = Rs.Fields("id").Value
                Dim PBC_val As Object = "B" & PBC_id & "!"
                itm = New ListItem(CStr(Rs.Fields("PBC_name").Value), PBC_val)

                ' The trailing "!" keeps ids apart in the substring test: with val "B12!", the
                ' item "B1!" is not selected.
                If InStr(sval, PBC_val) > 0 Then itm.Selected = True
                lstClasses.Items.Add(itm)
                ' Runs one query per big class, so each big class's small classes are listed
                ' directly under it in PSC_reorder order.
                Dim sqlSmall As Object = "SELECT id, PSC_name FROM Asean_SmallClass WHERE PSC_bigid=" & PBC_id & " order by PSC_reorder"
                Dim rsSmall As ADODB.Recordset = DBMS.Execute(sqlSmall, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                While rsSmall.EOF = False
                    Dim PSC_id As Object = rsSmall.Fields("id").Value
                    Dim PSC_val As Object = "S" & PSC_id & "!"
                    itm = New ListItem("|--" & rsSmall.Fields("PSC_name").Value, PBC_val & ";" & PSC_val)
                    If InStr(sval, PSC_val) > 0 Then itm.Selected = True
                    lstClasses.Items.Add(itm)
                    rsSmall.MoveNext()
                End While
                rsSmall.Close()
                rsSmall = Nothing
                Rs.MoveNext()
            End While
            Rs.Close()
            Rs = Nothing
        End If
    End Sub

    Protected Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim strText As Object = ""
        Dim selectvalues As String() = AppFun.IsNull(Request("lstClasses"), "").Split(New Char() {","c})
        For Each value As String In selectvalues
            Dim lines() As String = value.Split(New Char() {";"c})
            If lines.Length = 1 Then
                strText &= lines(0)
            ElseIf Array.IndexOf(selectvalues, lines(0)) < 0 Then
                strText &= lines(1)
            End If
        Next
        Dim js As Object = "<script language=javascript>" & vbNewLine
        js &= "opener.document.getElementById('" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(AppFun.IsNull(Request.QueryString("id"), ""))) & "').value='" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(strText)) & "';" & vbNewLine
        js &= "opener.setTagScript();" & vbNewLine
        js &= "window.close();" & vbNewLine
        js &= "</script>" & vbNewLine
        Response.Write(js)
    End Sub
End Class
