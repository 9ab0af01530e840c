Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB

Public Class user_User_work_add
    Inherits MemberLoginPage
    ''' <summary>
    ''' Rs holds whichever recordset was opened last: Add points it at Asean_works, then Page_Load
    ''' points it at the member query, and Page_Loaded closes only that last one.
    ''' </summary>
    Protected Rs As Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' A posted form whose send field equals "add" is saved before the member lookup below
        ' runs.
        If Request.Form("send") = "add" Then Add()
        ' A keyset cursor is used so that RecordCount returns the real row count, which the check
        ' on the next line relies on.
        Rs = DBMS.Execute("Select * from Asean_Member where M_Userid='" & AppConst.CookieUserID & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Zero rows means no Asean_Member row matches the user id taken from the cookie.
        If Rs.RecordCount = 0 Then AppFun.ShowErrorMessage("读取会员信息时出错！|请与管理员联系。|")
    End Sub
    ''' <summary>
    ''' Reads the posted job fields and appends exactly one row to Asean_works for the cookie user.
    ''' </summary>
    Public Sub Add()
        Dim zptext, city, country1, udate, nianlings, zyes, edus, moneys, youxiaos, jobtypes, sexs, shisus, job, zpnum
        Dim hkas, hkbs, languages, computers, marrys, pthuas, rss
        ' zptext is read from the combined Request collection, while the other fields come only
        ' from Form. When it is empty, Response.End stops the whole request, so nothing is saved
        ' and the member lookup in Page_Load never runs.
        zptext = Request("zptext")
        If zptext = "" Then
            Response.End()
        End If
        job = Request.Form("job")
        zpnum = Request.Form("zpnum")
        city = Request.Form("city")
        ' When city is blank, country1 is used instead, and the chosen value is stored in the gzdd
        ' column.
        If city = "" Then
            city = Request.Form("country1")
        End If
        nianlings = Request.Form("nianlings")
        zyes = Request.Form("zyes")
        edus = Request.Form("edus")
        moneys = Request.Form("moneys")
        youxiaos = Request.Form("youxiaos")
        jobtypes = Request.Form("jobtypes")
        sexs = Request.Form("sexs")
        shisus = Request.Form("shisus")
        hkas = Request.Form("hkas")
        hkbs = Request.Form("hkbs")
        languages = Request.Form("languages")
        computers = Request.Form("computers")
        marrys = Request.Form("marrys")
        pthuas = Request.Form("pthuas")
        ' The table is opened with a keyset cursor and optimistic locking so that AddNew and
        ' Update can insert through it.
        Rs = DBMS.Execute("Asean_works", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        Rs.AddNew()
        Rs("uname").Value = AppConst.CookieUserID
        Rs("zptext").Value = zptext
        Rs("jobtypes").Value = jobtypes
        Rs("edus").Value = edus
        Rs("shisus").Value = shisus
        Rs("zyes").Value = zyes
        Rs("nianlings").Value = nianlings
        Rs("languages").Value = languages
        Rs("hkas").Value = hkas
        Rs("pthuas").Value = pthuas
        Rs("hkbs").Value = hkbs
        Rs("sexs").Value = sexs
        Rs("marrys").Value = marrys
        Rs("computers").Value = computers
        Rs("job").Value = job
        Rs("moneys").Value = moneys
        Rs("youxiaos").Value = youxiaos
        Rs("zpnum").Value = zpnum
        Rs("gzdd").Value = city
        ' A new posting starts with a click count of 0 and is stamped with the server's current
        ' time.
        Rs("click").Value = 0
        Rs("idate").Value = Date.Now
        Rs.Update()
        AppFun.ShowAlertMessage("招聘信息发布成功，点击返回！", "User_work_list.aspx", True)


    End Sub
    ''' <summary>
    ''' Closes the recordset and then the shared connection, so it must run only after Page_Load has
    ''' assigned Rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
