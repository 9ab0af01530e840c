''' <summary>
''' Adds the person named by the request's id to the current member's cfavorite list and answers
''' each outcome with an alert script that steps the browser back one page. Checks run in order: the
''' person must exist, then the cookie user and person pair must not be stored yet; Response.End
''' stops the page after either failed check.
''' </summary>
Public Class user_user_person_AddFav
    Inherits MemberLoginPage

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Sid, sql, cs, iname
        Sid = AppFun.IsNull(Request("id"), 0)
        ' A missing id defaults to 0 through AppFun.IsNull, so such a request writes nothing to
        ' the response.
        If sid <> 0 Then
            '首先查询是否存在该id
            sql = "select * from person where id=" & Val(sid)
            cs = DBMS.execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If cs.eof And cs.bof Then
                response.Write("<SCRIPT language=JavaScript>alert('用户不存在！');")
                response.Write("javascript:history.go(-1);</SCRIPT>")
                response.End()
            End If
            ' The name is read before the recordset closes and escaped so it fits inside the
            ' single-quoted alert text.
            iname = System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(cs("iname").value))
            cs.close
            cs = Nothing
            sql = "select * from cfavorite" _
                & " where uname='" & Replace(AppConst.CookieUserID, "'", "''") & "'" _
                & "and fuid='" & Replace(CStr(sid), "'", "''") & "'"
            cs = DBMS.execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            If Not cs.eof Then
                response.Write("<SCRIPT language=JavaScript>alert('[" & iname & "]已添加到人才招聘，请勿重复添加！');")
                response.Write("javascript:history.go(-1);</SCRIPT>")
                response.End()
            End If
            cs.close
            cs = Nothing
            sql = "select * from cfavorite"
            ' Static, optimistic-lock recordset so AddNew and Update can append the pair.
            cs = DBMS.execute(sql, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            cs.addnew
            cs("uname").value = AppConst.CookieUserID
            cs("fuid").value = sid
            cs.update
            cs.close
            cs = Nothing
            response.Write("<SCRIPT language=JavaScript>alert('[" & iname & "]成功添加到人才招聘！');")
            response.Write("javascript:history.go(-1);</SCRIPT>")
        End If

    End Sub


    Protected Sub Page_Loaded()
        DBMS.close()
    End Sub

End Class
