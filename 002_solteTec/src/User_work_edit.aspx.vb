Imports System.Web.HttpContext
Imports ADODB
Imports b2b.DBMS
Public Class user_User_work_edit
    Inherits MemberLoginPage
    Protected Rs As Recordset
    Protected wRs As Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Add runs before the rows are read, so on a post with send=add the new values are saved
        ' before the page reads the posting back for display.
        If Request.Form("send") = "add" Then
            Add()
        End If
        ' A keyset cursor gives a real RecordCount, so zero here means the logged-in member has no
        ' row in Asean_Member.
        Rs = DBMS.Execute("Select * from Asean_Member where M_Userid='" & AppConst.CookieUserID & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If Rs.RecordCount = 0 Then
            AppFun.ShowErrorMessage("读取会员信息时出错！|请与管理员联系。|")
        End If
        ' Val turns a missing or non-numeric id into 0. The uname filter only matches postings
        ' owned by the current member, so another member's id returns no rows and shows the error.
        wRs = DBMS.Execute("select * from Asean_works where id=" & Val(Request("id")) & " and uname='" & AppConst.CookieUserID & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If wRs.RecordCount = 0 Then
            AppFun.ShowErrorMessage("读取招聘信息时出错！|请与管理员联系。|")
        End If
    End Sub

    ''' <summary>
    ''' Add loads the posting that matches the id and the current member, overwrites its columns
    ''' with the posted values, and commits them with one Update.
    ''' </summary>
    Sub Add()
        Dim zptext, job, zpnum, city, nianlings, zyes As Object
        Dim edus, shisus, moneys, youxiaos, jobtypes, sexs, hkas, hkbs, languages, computers, marrys, pthuas As Object
        '判断接收的值以及连接是否完整，完整地话就接收发送过来的值
        zptext = Request("zptext")
        ' zptext is read through Request, not Request.Form, so it can also come from the query
        ' string. An empty value ends the request before anything is written.
        If zptext = "" Then
            Response.End()
        End If
        job = Me.Request.Form("job")
        zpnum = Me.Request.Form("zpnum")
        city = Me.Request.Form("city")
        ' When the city field is empty, the value of country1 is used instead, and it is stored in
        ' gzdd below.
        If city = "" Then
            city = Request.Form("country1")
        End If
        nianlings = Me.Request.Form("nianlings")
        zyes = Me.Request.Form("zyes")
        edus = Me.Request.Form("edus")
        moneys = Me.Request.Form("moneys")
        youxiaos = Me.Request.Form("youxiaos")
        jobtypes = Request.Form("jobtypes")
        sexs = Request.Form("sexs")
        shisus = Me.Request.Form("shisus")
        hkas = Me.Request.Form("hkas")
        hkbs = Me.Request.Form("hkbs")
        languages = Me.Request.Form("languages")
        computers = Me.Request.Form("computers")
        marrys = Me.Request.Form("marrys")
        pthuas = Me.Request.Form("pthuas")
        '将接收到的值一次调入数据库字段。
        Rs = DBMS.Execute("select * from Asean_works where id=" & Val(Request("id")) & " and uname='" & AppConst.CookieUserID & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Rs.Fields("zptext").Value = zptext
        Rs.Fields("jobtypes").Value = jobtypes
        Rs.Fields("edus").Value = edus
        Rs.Fields("shisus").Value = shisus
        Rs.Fields("zyes").Value = zyes
        Rs.Fields("nianlings").Value = nianlings
        Rs.Fields("languages").Value = languages
        Rs.Fields("hkas").Value = hkas
        Rs.Fields("pthuas").Value = pthuas
        Rs.Fields("hkbs").Value = hkbs
        Rs.Fields("sexs").Value = sexs
        Rs.Fields("marrys").Value = marrys
        Rs.Fields("computers").Value = computers
        Rs.Fields("job").Value = job
        Rs.Fields("moneys").Value = moneys
        Rs.Fields("youxiaos").Value = youxiaos
        Rs.Fields("zpnum").Value = zpnum
        ' The posted city, or the country1 fallback, goes into the gzdd column, not a column named
        ' city.
        Rs.Fields("gzdd").Value = city
        ' Nothing reaches the database until this Update, which commits every field assigned above
        ' at once.
        Rs.Update()
        '返回结果。
        AppFun.ShowAlertMessage("招聘信息发布成功，点击返回！", "User_work_list.aspx", True)
    End Sub

    ''' <summary>
    ''' Closes both recordsets and then the shared connection. It expects Page_Load to have assigned
    ''' Rs and wRs.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        wRs.Close()
        wRs = Nothing
        DBMS.Close()
    End Sub

End Class
