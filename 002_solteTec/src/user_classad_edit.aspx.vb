Imports System.Web
Public Class user_user_classad_edit
    Inherits MemberLoginPage
    Protected Rs As ADODB.Recordset
    ''' <summary>
    ''' Runs add first when the posted send value is "add", then always loads the ad, so after a
    ''' save the page shows the stored values.
    ''' </summary>
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action As String = Me.Request.Form("send")
        If action = "add" then
            add()
        End If
        ' Val reads leading digits and CLng turns them into a Long, so id "12abc" selects adid 12
        ' and a non-numeric id selects 0.
        Rs = DBMS.Execute("select * from Asean_Classad where adid=" & CLng(Val(Me.Request.QueryString("id"))), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    Sub add()
        Dim dadid, dusername, dt, dbgcolor1, dcolor, dcu, dcity, dlei, dispic, dstop, dpic, dtext, dcardid, dtel
        Dim ip
        Dim rs_power
        dadid = AppFun.IsNull( Me.Request("id"),0)
        ' The names cross over here: posted dtitle goes to the title column through dusername, and
        ' posted dusername goes to the username column through dt.
        dusername=Me.request.form("dtitle")
        dcolor=Me.request.form("dcolor")
        dbgcolor1=Me.request.form("dbgcolor1")
        dcu=Me.request.form("dcu")
        dcity=Me.request.form("dcity")
        dlei=Me.request.form("dlei")
        dispic=Me.request.form("dispic")
        dpic=Me.request.form("dpic")
        dtext=Me.request.form("dtext")
        dt=Me.request.form("dusername")
        dcardid=Me.request.form("dcardid")
        dtel=Me.request.form("dtel")
        ' The stop date is today plus the posted number of days; posting 30 gives the date thirty
        ' days from today.
        dstop=DateAdd("d",AppFun.IsNull( Me.request.form("dstop"),0),DateTime.Today)
        ip=Me.request.ServerVariables("HTTP_X_FORWARDED_FOR")
        ' An absent header comes back as Nothing, which VB compares as equal to "", so REMOTE_ADDR
        ' is used in that case too.
        If ip="" Then
            ip=Me.request.ServerVariables("REMOTE_ADDR") 
        End If 
        ' Matching on both uid and adid finds only the member's own ad; the optimistic lock lets
        ' the fields below be assigned and saved by Update.
        rs_power = DBMS.Execute("select * from Asean_classad where uid='" & Replace(AppConst.CookieUserID, "'", "''") & "' and adid="& CLng(Val(dadid)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_power.EOF Then
            rs_power.Close()
            rs_power=Nothing
            AppFun.ShowAlertMessage("找不到相应记录！","User_classad_list.aspx",true)
            Exit Sub
        End If
        rs_power("title").value=dusername
        rs_power("color").value=dcolor
        rs_power("bgcolor1").value=dbgcolor1
        rs_power("cu").value=dcu
        rs_power("type").value=dlei
        rs_power("ispic").value=dispic
        If dpic="http://" Then
            dpic=""
        End If
        rs_power("pic").value=dpic
        rs_power("text").value=dtext
        rs_power("username").value=dt
        rs_power("cardid").value=dcardid
        rs_power("tel").value=dtel
        rs_power("stop").value=dstop
        ' Each edit resets these five flags to 0, puts the current date and time in date, and puts
        ' today's date in time.
        rs_power("money").value=0
        rs_power("ontop").value=0
        rs_power("shouye").value=0
        rs_power("hot").value=0
        rs_power("mark").value=0
        rs_power("ip").value=ip 
        rs_power("date").value=Now
        rs_power("time").value=Today
        rs_power.update()
        rs_power.Close()
        rs_power=Nothing
        AppFun.ShowAlertMessage("您的分类信息已修改发布，我们会在24小时内审核后您的信息，审核后将正式对外公布!！","User_classad_list.aspx",true)
    End Sub

     Protected Sub Page_Loaded()
        Rs.Close()
        Rs=Nothing
        DBMS.Close()
    End Sub

End Class
