''' <summary>
''' Edits one of the member's saved website entries in Asean_website. When addnotepad=ok the record
''' is reloaded by strid and the cookie member id, its name, URL and description are overwritten
''' from the form, and a script alert sends the browser back to the favorites page before the
''' response ends. Otherwise mRs is loaded by id and member id for the markup, and Page_Loaded
''' closes it and the connection.
''' </summary>
Public Class user_user_favorite_editwebsite
    Inherits MemberLoginPage

    Protected mRs As ADODB.Recordset

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mRs = DBMS.Execute("select * from Asean_website where id=" & Val(AppFun.IsNull(Me.Request("strid"), 0)), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        If Me.Request("addnotepad") = "ok" Then
            ' The member filter means another member's strid finds no row, which leads to the
            ' error message below.
            mRs = DBMS.ExecCommand("select * from Asean_website where id=? and w_userid=?", CLng(Val(AppFun.IsNull(Me.Request("strid"), 0))), AppConst.CookieUserID)
            If mRs.EOF Then AppFun.ShowErrorMessage("数据类型不正确！|")
            mRs("w_userid").Value = AppConst.CookieUserID
            mRs("w_name").Value = Me.Request.Form("w_name")
            mRs("w_url").Value = Me.Request.Form("w_url")
            mRs("w_sm").Value = Me.Request.Form("w_sm")
            mRs.Update()
            Me.Response.write("<script language=javascript>" & vbCrLf & _
                    "alert(""记录已修改成功！"");" & vbCrLf & _
                    "location='User_favorite_website.aspx'" & vbCrLf & _
                    "</script>")
            ' Ending the response here skips the reload at the end of Page_Load.
            Me.Response.end()

        End If
        ' This lookup uses id, not strid, to pick the record shown in the form.
        mRs = DBMS.ExecCommand("select * from Asean_website where id=? and w_userid=?", CLng(Val(AppFun.IsNull(Me.Request("id"), 0))), AppConst.CookieUserID)
    End Sub

    Protected Sub Page_Loaded()
        ' mRs is closed here because it stays open for the markup.
        mRs.Close()
        mRs = Nothing
        DBMS.Close()
    End Sub

End Class
