' Loads the single Asean_xunjia record matching the request's id into Rs, read-only, for the page
' to use, and Page_Loaded then closes Rs and the DBMS connection.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB

Imports solteTec.Utils
Imports solteTec.AppConfig
Imports solteTec.AppFun
Imports solteTec.DBMS

Public Class Admin_Admin_xunjiaedit
    Inherits solteTec.AdminPurviewPage

    Protected Rs As Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Xunjia"
        End Get
    End Property


    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CLng makes the id numeric before it is joined into the SQL, and IsNull is given 0 as the
        ' fallback.
        Rs = DBMS.Execute("select * from Asean_xunjia where id=" & CLng(IsNull(Request("id"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
