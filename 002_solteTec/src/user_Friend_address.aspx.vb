' Manages the current member's address book. With addnotepad=ok, a new entry is built from the
' posted fields; with send=Del, the entry named by the query-string Id is deleted. Add and delete
' both write a script that alerts and reloads this page, yet the listing query still runs
' afterwards. The final step always loads the member's entries into rs, paged by
' AppConst.SiteListnum, and Page_Loaded closes rs and the connection.
Imports System.Web.UI.WebControls
Imports ADODB


Public Class user_user_Friend_address
    Inherits MemberLoginPage

    Protected rs As Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load


        If Request("addnotepad") = "ok" Then

            ' This local rs shadows the rs field, which stays unset until the listing query below.
            Dim rs As Object
            ' A bare table name is passed instead of a SELECT, opened with optimistic locking so
            ' AddNew and Update can write a row.
            rs = DBMS.Execute("addressbook", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            rs.AddNew()
            rs("uesrid").Value = AppConst.CookieUserID
            rs("friendname").Value = Request.Form("friendname")
            rs("sex").Value = Request.Form("sex")
            rs("Tel").Value = Request.Form("Tel")
            rs("mobile").Value = Request.Form("mobile")
            rs("Fax").Value = Request.Form("Fax")
            rs("Email").Value = Request.Form("Email")
            rs("website").Value = Request.Form("website")
            rs("address").Value = Request.Form("address")
            rs("company").Value = Request.Form("company")
            rs("comaddre").Value = Request.Form("comaddre")
            rs("qq").Value = Request.Form("qq")
            rs("remark").Value = Request.Form("remark")
            rs("selectclass").Value = Request.Form("selectclass")
            ' Only insertion stamps adddatetime, with the server's current time.
            rs("adddatetime").Value = Now

            rs.Update()

            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已添加成功！"");" & vbCrLf & "location='user_Friend_address.aspx'" & vbCrLf & "</script>")
            rs.Close()
            rs = Nothing
        End If

        If Request("send") = "Del" Then
            Dim id As Object
            ' A missing Id becomes 0, which is rejected below.
            id = AppFun.IsNull(Request.QueryString("Id"), 0)
            If id = 0 Then
                AppFun.ShowAlertMessage("找不到相应记录！", "user_Friend_address.aspx", True)
                Response.End()
            End If
            ' Val keeps the id numeric, and the uesrid match stops one member from deleting
            ' another's entry.
            DBMS.Execute("Delete From addressbook Where Id=" & Val(id) & " and uesrid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已成功删除！"");" & vbCrLf & "location='user_Friend_address.aspx'" & vbCrLf & "</script>")
        End If

        rs = DBMS.Execute("select * from addressbook where uesrid='" & Replace(AppConst.CookieUserID, "'", "''") & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' With SiteListnum 10 and page=3, AbsolutePage 3 puts the cursor on record 21; an empty
        ' set skips this, since ADO rejects AbsolutePage on an empty recordset.
        rs.PageSize = AppConst.SiteListnum
        If Not rs.EOF Then
            rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)

        End If


    End Sub

    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing

        DBMS.Close()
    End Sub


End Class
