Option Explicit On 
Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports System.Web.HttpContext
Public Class user_user_notepad_detail
    Inherits MemberLoginPage

    Protected Rs As Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Request reads id from the query string or the form, with 0 when it is absent.
        Dim id As Object = IsNull(Me.Request("id"), 0)
        If id = 0 Then ShowErrorMessage("数据类型不正确！|")
        ' userid is passed as a command parameter, while CLng forces id to a number, so only the
        ' member's own note is found.
        Rs = DBMS.ExecCommand("select * from Asean_Notepad where id=" & CLng(id) & " and userid=?", CookieUserID)
        If Rs.eof Then ShowErrorMessage("数据类型不正确！|")
        ' The note is marked as read only after the ownership lookup above; the update itself
        ' filters by id alone.
        ExecNonQuery("update Asean_Notepad set readcheck=1 where id=" & CLng(id), adOpenKeyset, adLockReadOnly)
    End Sub

    Protected Overloads Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.close()
    End Sub
End Class
