Imports b2b.ProductBase.ProductPublicModule
Imports solteTec.DBMS

Public Class user_User_appraise_list : Inherits MemberLoginPage
    Protected Rs As ADODB.Recordset
    Protected Appraise As AppraiseEntity

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request("send") = "Del" Then
            Dim Id
            Id = IsNull(Request.QueryString("Id"), 0)
            If Id = 0 Then
                ShowAlertMessage("找不到相应记录！", "User_appraise_list.aspx", True)
                Response.End()
            End If
            ' The A_userid condition limits the delete to rows owned by the logged-in user, and
            ' Val turns a non-numeric Id into 0, which matches no row.
            ExecNonQuery("delete Asean_appraise Where A_userid='" & CookieUserID & "' And id="&Val(Id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            ShowAlertMessage("记录已成功删除！")
        End If

        Rs = Execute("Select * From Asean_appraise Where A_userid='" & CookieUserID & "' Order By A_appraise Desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Appraise = New AppraiseEntity(CookieUserID)
        ' Paging uses SiteListnum rows per page; with 10 per page and page=3 the recordset is
        ' positioned at its 21st row.
        Rs.PageSize = SiteListnum
        ' AbsolutePage is only set when at least one row exists, because ADO cannot position an
        ' empty recordset.
        If Rs.EOF = False Then
            Rs.AbsolutePage = IsNull(Request("page"), 1)
        End If
    End Sub

    ''' <summary>
    ''' Releases the recordset and the shared DBMS connection, so Page_Load must already have opened
    ''' Rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
