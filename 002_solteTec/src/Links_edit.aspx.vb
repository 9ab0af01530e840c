''' <summary>
''' Loads one link row by id for the edit form. When no row matches, it alerts and redirects to
''' Links_manger.aspx. Page_Loaded then closes the connection.
''' </summary>
Public Class Admin_Links_edit
    Inherits AdminPurviewPage
    Protected rssort As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Friend"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Val turns a missing or non-numeric id into 0.
        rssort = DBMS.Execute("select * from Asean_friendlink where id=" & Val(AppFun.IsNull(Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rssort.EOF Then
            AppFun.ShowAlertMessage("未找到相关记录！", "Links_manger.aspx", True)
        End If
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
