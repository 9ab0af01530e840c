Imports ADODB

''' <summary>
''' Uses the same "Ghtml" purview as the other SQL tag pages: the list, the edit page, the template
''' tag page and the field lookup.
''' </summary>
Public Class Admin_Admin_SQLTag_Add
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
    ''' <summary>
    ''' Returns False here and on the edit page, which both take raw SQL and HTML bodies in T_SQL
    ''' and T_HTML.
    ''' </summary>
    Protected Overrides ReadOnly Property ValidateRequest() As Boolean
        Get
            Return False
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim n As Object = Me.Request.Form("T_NAME")
        ' Work runs only when a non-empty T_NAME is posted; a plain GET just renders the form.
        If AppFun.NotNull(n) Then
            ' Opens a keyset cursor with a pessimistic lock so that the same recordset, if it
            ' comes back empty, can take the AddNew below.
            Dim rs As Recordset = DBMS.Execute("SELECT * FROM Asean_SQLTag WHERE T_Name='" & Replace(n, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            If Not rs.EOF Then
                AppFun.ShowAlertMessage(n & "标签已经存在！")
                Return
            End If
            Try
                ' The parse ignores case; an unknown language name throws and is caught below as
                ' an alert.
                Dim lang As CodeLanguage = [Enum].Parse(GetType(CodeLanguage), Request.Form("T_Language"), True)
                ' The tag is built before anything is written, so a failing build stores no row;
                ' its result becomes T_Type.
                Dim type = DynamicTag.Build(n, Request.Form("T_SQL"), Request.Form("T_HTML"), lang)

                rs.AddNew()
                rs.Fields("T_NAME").Value = n
                rs.Fields("T_SQL").Value = Request.Form("T_SQL")
                rs.Fields("T_HTML").Value = Request.Form("T_HTML")
                rs.Fields("T_Remark").Value = Request.Form("T_Remark")
                rs.Fields("IsUsable").Value = Request.Form("IsUsable")
                rs.Fields("T_Language").Value = lang.ToString()
                rs.Fields("T_Type").Value = type
                rs.Update()
                Me.Response.Redirect("Admin_SQLTag.aspx")
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                AppFun.ShowAlertMessage(ex.Message, "history.go(-1);", True)
                Return
            End Try
        End If
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
