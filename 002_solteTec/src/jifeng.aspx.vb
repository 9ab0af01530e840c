' Admin page for member points, backed by the Asean_jifeng table. Page_Load first handles a posted
' top-up, then loads every point row joined to its company name, highest points first, and moves
' the recordset to the requested page. An "esc" action then sets one row's points to zero.
' Page_Loaded releases the listing recordset and the connection afterwards.
Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB


Public Class Admin_Member_jifeng
    Inherits AdminPurviewPage

    Protected AddUser
    Protected Strsend
    Protected rsJ
    Protected LngPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '在此处放置用于呈现页面的用户代码
        AddUser = Request.Item("Adduser")

        Strsend = Request.Form("strsend")
        ' The top-up runs only when the form posts strsend as "isok".
        If Strsend = "isok" Then
            Call AddJifeng()
        End If
        REM 查询语句所欲查询的内容
        rsJ = DBMS.Execute("select Asean_jifeng.id,Asean_jifeng.D_userid,Asean_jifeng.D_num,Asean_jifeng.D_starttime,Asean_jifeng.D_endtime,Asean_jifeng.D_ip,Asean_jifeng.D_hits,Asean_Company.C_Name from Asean_jifeng  left join Asean_Company on (Asean_jifeng.D_Userid=Asean_Company.C_Userid) order by D_num desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        LngPage = AppFun.IsNull(Request("page"), 1)
        rsJ.Pagesize = AppConst.SiteListnum
        ' The page is only set when records exist and the page number is non-zero.
        If Not rsJ.eof AndAlso LngPage Then rsJ.absolutepage = LngPage
        Dim action
        action = Request.Item("action")
        If action = "esc" Then
            Call Esc()
        End If

    End Sub



    '添加用户积分
    Sub AddJifeng()
        Dim D_num
        Dim D_userid, RS
        D_userid = Request.Form("D_userid")    '获取用户名

        ' Single quotes are doubled so the login name stays inside the SQL literal.
        RS = DBMS.Execute("select * from Asean_Member where M_userid='" & Replace(CStr(D_userid), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        '验证用户登录名
        If RS.eof And RS.bof Then
            RS.Close()
            AppFun.ShowAlertMessage("错误提示：您输入的用户登录名或不正确!", "Member_jifeng.aspx", True)
            Response.End()
        End If
        D_num = Request.Form("D_num")   '获取积分
        RS.Close()

        ' This cursor is updatable, so one recordset can either append a new row or change the
        ' existing one.
        RS = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CStr(D_userid), "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If RS.eof Then
            RS.addnew()
            RS("D_userid").Value = D_userid '获取用户登录名
            RS("D_num").Value = D_num
            RS("D_starttime").Value = Now '购买日期 开通时间
            ' A new row gets the same start and end time.
            RS("D_endtime").Value = Now '到期日期 过期时间
            RS.update()
            RS.Close()
            AppFun.ShowAlertMessage("提示：充点成功！", "Member_jifeng.aspx", True)
        Else
            RS("D_userid").Value = D_userid '获取用户登录名
            ' The submitted amount is added to the stored total, for example 50 plus 20 gives 70.
            RS("D_num").Value = RS("D_num").Value + D_num
            RS("D_endtime").Value = Now '到期日期 过期时间
            RS.update()
            RS.Close()
            AppFun.ShowAlertMessage("提示：修改点数成功！", "Member_jifeng.aspx", True)
        End If
    End Sub
    '清除充值点数
    Sub Esc()
        Dim id
        ' CLng keeps the id numeric before it is joined into the SQL.
        id = CLng(Request.QueryString("id"))
        DBMS.Execute("update Asean_jifeng set d_num=0 where id=" & id & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        AppFun.ShowAlertMessage("提示：清除成功！", "Member_jifeng.aspx", True)
    End Sub
    ''' <summary>
    ''' rsJ must already be open from Page_Load before this runs.
    ''' </summary>
    Protected Sub Page_Loaded()
        rsJ.Close()
        rsJ = Nothing
        DBMS.Close()
    End Sub
End Class
