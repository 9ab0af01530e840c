Imports solteTec.AppEnum
Imports solteTec.AppConst
Imports solteTec.DBMS
Imports solteTec.AppFun
Public Class SMS_online
    Inherits solteTec.SafePage '此页面停用攻击检测
    ''' <summary>
    ''' Holds the userid request value for the page to read; it stays empty when there is no user
    ''' cookie, because the lookup is skipped.
    ''' </summary>
    Protected Struserid


    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If NotNull(CookieUserID) Then


            Struserid = Request.Item("userid")
            Dim TotalRecord
            ' Counts member rows with exactly this user id, with quotes doubled so the value stays
            ' one SQL literal.
            TotalRecord = ExecScalar("select count(1) from Asean_Member where M_userid='" & Replace(CStr(Struserid), "'", "''") & "'")
            ' With no such member, a script alerts and sends the browser back one page, and the
            ' response ends so nothing else renders.
            If TotalRecord <= 0 Then
                Response.Write ("<script language=javascript>alert(""该用户不存在!"");history.go(-1);</script>")
                Response.end
            End If
        End If
    End Sub

    Protected Sub Page_Loaded()
        Close()
    End Sub
End Class
