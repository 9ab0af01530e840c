Imports System.IO
Imports ADODB

Public Class Admin_Admin_SQLTag_Edit
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Holds the tag row being edited; it is set to Nothing after a successful save.
    ''' </summary>
    Protected rs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidateRequest() As Boolean
        Get
            Return False
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing id becomes 0, which matches no row and so leads to the invalid-ID alert.
        Dim id As Integer = AppFun.IsNull(Me.Request("id"), 0)
        rs = DBMS.Execute("SELECT * FROM Asean_SQLTag WHERE ID=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        If rs.EOF Then
            AppFun.ShowAlertMessage("无效的标签ID", "Admin_SQLTag.aspx", True)
            ' Ending the response stops the rest of the page from reading fields of an empty
            ' recordset.
            Me.Response.End()
        End If

        Dim n As Object = Me.Request.Form("T_NAME")
        If AppFun.NotNull(n) Then
            ' The old T_Type is kept before it is overwritten because it names the assembly file
            ' to remove after the save.
            Dim type As String = rs.Fields("T_Type").Value
            Try
                Dim lang As CodeLanguage = [Enum].Parse(GetType(CodeLanguage), Request.Form("T_Language"), True)
                Dim ntype = DynamicTag.Build(n, Request.Form("T_SQL"), Request.Form("T_HTML"), lang)

                ' T_NAME is not rewritten, so the stored name stays, although the posted name
                ' still goes to Build.
                rs.Fields("T_SQL").Value = Request.Form("T_SQL")
                rs.Fields("T_HTML").Value = Request.Form("T_HTML")
                rs.Fields("T_Remark").Value = Request.Form("T_Remark")
                rs.Fields("IsUsable").Value = Request.Form("IsUsable")
                rs.Fields("T_Language").Value = lang.ToString()
                rs.Fields("T_Type").Value = ntype
                rs.Update()
                rs = Nothing
            Catch ex As Exception
                AppFun.ShowAlertMessage(ex.Message, "history.go(-1);", True)
                Return
            End Try

            Try
                ' Unloads the app domain before deleting the old assembly. For example, "Ns.Tag,
                ' b2b.ST_Foo, Version=..." splits to "b2b.ST_Foo", which gives bin/b2b.ST_Foo.dll.
                System.Web.HttpRuntime.UnloadAppDomain()
                type = type.Split(",")(1).Trim() & ".dll"
                type = Path.Combine(AppConst.SiteRootPath, "bin/" & type)
                ' Any error in this cleanup is swallowed, so the page still redirects to the list.
                If File.Exists(type) Then File.Delete(type)
            Catch ex As Exception

            End Try

            Me.Response.Redirect("Admin_SQLTag.aspx")
        End If
    End Sub
End Class
