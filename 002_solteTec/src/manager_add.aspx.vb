Imports System
Imports System.Web.HttpUtility
Imports ADODB

''' <summary>
''' Each request runs at most one action picked by the action parameter (save, del or pass), then
''' always reloads the channel list and the full admin list. The page therefore shows the result of
''' whatever action ran on the same request.
''' </summary>
Public Class Admin_Admin_manager_add
    Inherits AdminPurviewPage
    ''' <summary>
    ''' cRs holds the channel rows. Rs is reused: first for the action's record, then for the admin
    ''' list that the page renders.
    ''' </summary>
    Protected cRs, Rs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Mamage"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As [Object], ByVal e As System.EventArgs) Handles Me.Load
        If Request("action") = "save" Then
            ' Single quotes are removed from the user id, password and name before use, so the
            ' user id can be embedded directly in the lookup query.
            Dim A_userid = Replace(Trim(Request("user")), "'", "")
            Dim Purview = IsNull(Request("Purview"), 0)
            Dim M_Password = Replace(Trim(Request("pass")), "'", "")
            Dim M_Nmae = Replace(Trim(Request("M_Nmae")), "'", "")
            ' A true Purview overrides any submitted roles with "all". Otherwise the raw M_Role
            ' request value is stored.
            Dim M_Role = IIf(IsTrue([Purview]), "all", (Request("M_Role")))
            ' Response.End stops the request here, so an empty user id or password never reaches
            ' the insert below.
            If A_userid = "" Then
                Response.Write("<script>alert('请输入登录用户名');history.go(-1);</Script>")
                Response.End()
            ElseIf M_Password = "" Then
                Response.Write("<script>alert('请输入登录密码');history.go(-1);</Script>")
                Response.End()
            End If
            ' The keyset, optimistic recordset serves two purposes: it checks whether the user id
            ' is taken, and if it is not, the same recordset receives AddNew.
            Rs = DBMS.Execute("select * from Asean_admin where M_userid='" & A_userid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If Not Rs.EOF Then
                Response.Write("<script>alert('此用户已存在，请重新输入');history.go(-1);</Script>")
                Response.End()
            End If
            Rs.AddNew()
            ' The user id is the second argument to MD5Encrypt, so two users with the same
            ' password get different stored values. The reset branch and the edit and password
            ' pages hash the same way.
            Rs.Fields("M_password").Value = MD5Encrypt(M_Password, A_userid)
            Rs.Fields("M_userid").Value = A_userid
            Rs.Fields("M_Nmae").Value = M_Nmae
            Rs.Fields("M_Role").Value = M_Role
            Rs.Fields("Purview").Value = [Purview]
            Rs.Fields("M_LoginCount").Value = 0
            Rs.Fields("M_Lock").Value = 0
            Rs.Update()
            Rs.Close()
            Rs = Nothing
            ShowAlertMessage("网站管理员添加成功！")
        ElseIf Request("action") = "del" Then
            ' Val turns the id into a number, so a missing id becomes 0.
            DBMS.ExecNonQuery("Delete From Asean_admin Where id=" & Val(IsNull(Request("id"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            ShowAlertMessage("网站管理员删除成功！", "Admin_manager_add.aspx", True)
        ElseIf Request("action") = "pass" Then
            Rs = DBMS.Execute("select * from Asean_admin where id=" & Val(IsNull(Request("id"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If Not Rs.EOF Then
                ' The reset hashes with the record's own M_userid, so the stored value matches
                ' what the save branch would produce for that password.
                Rs.Fields("M_password").Value = MD5Encrypt("123456", (Rs.Fields("M_userid").Value))
                Rs.Update()
            End If
            Rs.Close()
            Rs = Nothing
            ShowAlertMessage("密码已成功恢复为123456！")
        End If
        cRs = DBMS.Execute("select C_dir,C_name,Channeltype from Asean_channel", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs = DBMS.Execute("select * from Asean_admin order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

    End Sub
    ''' <summary>
    ''' Closes both recordsets and the connection. Page_Load must have assigned cRs and Rs before
    ''' this runs.
    ''' </summary>
    Protected Sub Page_Loaded()
        cRs.Close()
        cRs = Nothing
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub


End Class
