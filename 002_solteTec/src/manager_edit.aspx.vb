Imports System
Imports System.Web.HttpUtility
Imports ADODB

Public Class Admin_Admin_manager_edit
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Rs1 is the admin row being edited and is read by CheckPurview while the page renders. Rs
    ''' holds the channel list.
    ''' </summary>
    Protected Rs, Rs1 As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Mamage"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As [Object], ByVal e As System.EventArgs) Handles Me.Load
        ' Rs1 is opened before up() runs, so it keeps the values from before any update on this
        ' request.
        Rs1 = DBMS.Execute("select * from Asean_admin where id=" & Val(IsNull(Request("id"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If Request("action") = "up" Then
            up()
        End If
        Rs = DBMS.Execute("select C_dir,C_name,Channeltype from Asean_channel", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    ''' <summary>
    ''' Writes "checked" for a permission box when the admin has Purview or a role of "all", or when
    ''' strPurview appears in the comma list. For example, a stored role "news,about" becomes
    ''' ",,news,about,". Then "news" becomes ",news," and is found at index 1. The doubled leading
    ''' comma keeps even the first entry above 0.
    ''' </summary>
    Public Sub CheckPurview(ByVal strPurview As String)
        Dim M_Role, it
        If IsTrue(Rs1.Fields("Purview").Value) Then
            Response.Write("checked")
        Else
            M_Role = Rs1.Fields("M_Role").Value
            ' A null stored role leaves every box unchecked.
            If IsNull(M_Role) Then Exit Sub
            M_Role = M_Role.Trim(",").ToLower()
            If M_Role = "all" Then
                Response.Write("checked")
            Else
                If String.IsNullOrEmpty(strPurview) Then Exit Sub
                M_Role = ",," & M_Role & ","
                strPurview = "," & strPurview.Trim(","c).ToLower() & ","
                it = M_Role.IndexOf(strPurview)
                If (it > 0) Then Response.Write("checked")

            End If
        End If
    End Sub

    Sub up()
        ' The row is reopened with a pessimistic lock for writing. The read-only Rs1 cannot be
        ' updated.
        Dim upRs As Object = DBMS.Execute("select * from Asean_admin where id=" & Val(IsNull(Request("id"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Dim M_Nmae = Request.Form("M_Nmae")
        Dim Purview = IsNull(Request.Form("Purview"), 0)
        Dim M_Password = MD5Encrypt(Request("pass"), upRs("M_userid").Value)
        ' A blank pass field keeps the existing hash instead of hashing an empty string.
        If Request("pass") = "" Then M_Password = upRs("M_password").Value
        Dim M_Role = Request("M_Role")
        ' Purview equal to 1 forces the role to "all", matching the add page.
        If Purview = 1 Then M_Role = "all"
        upRs("M_Role").Value = (M_Role)
        upRs("M_Nmae").Value = (M_Nmae)
        upRs("Purview").Value = ([Purview])
        upRs("M_Password").Value = (M_Password)
        upRs.update()
        upRs.close()
        upRs = Nothing
        ShowAlertMessage("修改成功，点击返回！", "Admin_manager_add.aspx", True)
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        Rs1.Close()
        Rs1 = Nothing
        DBMS.Close()
    End Sub
End Class
