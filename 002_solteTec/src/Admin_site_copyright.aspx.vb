Option Strict Off
Option Explicit On
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web


Partial Class Admin_Admin_site_copyright
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Protected so the page markup can read the row; Page_Loaded closes it.
    ''' </summary>
    Protected eRs As ADODB.Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        eRs = DBMS.Execute("SELECT TOP 1 id, C_copyright,C_Law,C_aboutme,C_fuwu from Asean_config", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        If Request.Form("strsend") = "isok" Then
            eRs.Fields("C_copyright").Value = Request.Form("C_copyright")
            eRs.Fields("C_Law").Value = Request.Form("C_Law")
            eRs.Fields("C_aboutme").Value = Request.Form("C_aboutme")
            eRs.Fields("C_fuwu").Value = Request.Form("C_fuwu")
            eRs.Update()
            AppFun.ShowAlertMessage("网站配置成功！")
        End If
    End Sub

    ''' <summary>
    ''' Closes eRs before the shared DBMS connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        eRs.Close()
        eRs = Nothing
        DBMS.Close()
    End Sub
End Class
