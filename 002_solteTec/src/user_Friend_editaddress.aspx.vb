' Edits or deletes one address-book entry chosen by the query-string Id, then loads that entry
' into aRs and the member's full list into Rs for display. A missing or zero Id alerts and ends
' the response before any database work. Each query matches uesrid against the cookie user, so
' another member's Id finds no row. An update with addnotepad=ok and a delete with send=Del can
' run in the same request, update first.
Imports System.Web.UI.WebControls
Imports ADODB


Public Class user_user_Friend_editaddress
    Inherits MemberLoginPage
    Protected Rs As Recordset
    Protected aRs As Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim id As Object
        id = AppFun.IsNull(Request.QueryString("Id"), 0)

        If id = 0 Then
            AppFun.ShowAlertMessage("找不到相应记录！", "User_friend_address.aspx", True)
            Response.End()
        End If
        If Request("addnotepad") = "ok" Then

            Dim MyRS As Object
            ' A dynamic cursor with pessimistic locking gives an updatable single row; EOF means
            ' the entry is missing or belongs to someone else.
            MyRS = DBMS.Execute("select * From addressbook Where Id=" & Val(id) & " and uesrid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
            If MyRS.EOF Then
                MyRS.Close()
                MyRS = Nothing
                AppFun.ShowAlertMessage("找不到相应记录！", "User_friend_address.aspx", True)
                Response.End()
            End If

            ' The owner is written back unchanged, and adddatetime is left as it was when the
            ' entry was added.
            MyRS("uesrid").Value = AppConst.CookieUserID
            MyRS("friendname").Value = Request.Form("friendname")
            MyRS("sex").Value = Request.Form("sex")
            MyRS("Tel").Value = Request.Form("Tel")
            MyRS("mobile").Value = Request.Form("mobile")
            MyRS("Fax").Value = Request.Form("Fax")
            MyRS("Email").Value = Request.Form("Email")
            MyRS("website").Value = Request.Form("website")
            MyRS("address").Value = Request.Form("address")
            MyRS("company").Value = Request.Form("company")
            MyRS("comaddre").Value = Request.Form("comaddre")
            MyRS("qq").Value = Request.Form("qq")
            MyRS("remark").Value = Request.Form("remark")
            MyRS("selectclass").Value = Request.Form("selectclass")
            MyRS.Update()

            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已修改成功！"");" & vbCrLf & "location='User_friend_address.aspx'" & vbCrLf & "</script>")
            MyRS.Close()
            MyRS = Nothing
        End If
        ' A delete after an update in the same request removes the row just saved.
        If Request("send") = "Del" Then
            DBMS.Execute("Delete From addressbook Where Id=" & Val(id) & " and uesrid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已成功删除！"");" & vbCrLf & "location='user_Friend_address.aspx'" & vbCrLf & "</script>")
        End If
        ' aRs is empty when the entry was just deleted or is not the member's, so the markup must
        ' tolerate EOF.
        aRs = DBMS.Execute("select * from addressbook where id=" & Val(id) & " and uesrid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)


        Rs = DBMS.Execute("select * from addressbook where uesrid='" & Replace(AppConst.CookieUserID, "'", "''") & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
    End Sub
    ''' <summary>
    ''' Both recordsets are closed before the connection, so Page_Load must have opened aRs and Rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        aRs.Close()
        aRs = Nothing
        Rs.Close()
        Rs = Nothing

        DBMS.Close()
    End Sub
End Class
