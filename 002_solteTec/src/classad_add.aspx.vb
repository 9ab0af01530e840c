' Saves a classified ad posted from an admin form. Page_Load calls Submit only when the form
' carries an action field. Submit HTML-encodes each text field, works out the expiry date and
' client address, and rejects a non-numeric fee. It then appends a row through an optimistic
' keyset recordset and redirects to the list. When the title is blank, no row is added and no
' redirect happens.
Imports ADODB
Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.HttpServerUtility

Public Class Admin_Classad_add
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Classad"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not AppFun.IsNull(Request.Form("action")) Then
            Call Submit()
        End If
    End Sub
    '------------内容插入数据库
    Sub Submit()
        Dim adtitle, adcolor, adbgcolor, adcu, adtype, adispic, adpic, adtext, adtel
        Dim adusername, adcardid, adstop, adontop, adurl, adshouye, adhot, admoney, adip

        ' Encoding here means the stored text is already HTML-safe when it is displayed later.
        adtitle = Server.HtmlEncode(Trim(Request.Form("dtitle")))
        adcolor = Server.HtmlEncode(Trim(Request.Form("dcolor")))
        adbgcolor = Server.HtmlEncode(Trim(Request.Form("dbgcolor1")))
        adcu = Server.HtmlEncode(Trim(Request.Form("dcu")))
        adtype = Server.HtmlEncode(Trim(Request.Form("dlei")))
        adispic = Server.HtmlEncode(Trim(Request.Form("dispic")))
        adpic = Server.HtmlEncode(Trim(Request.Form("dpic")))
        ' The body text is not trimmed, so its leading and trailing whitespace is kept.
        adtext = Server.HtmlEncode(Request.Form("dtext"))
        adusername = Server.HtmlEncode(Trim(Request.Form("dusername")))
        adcardid = Server.HtmlEncode(Trim(Request.Form("dcardid")))
        adtel = Server.HtmlEncode(Trim(Request.Form("dtel")))
        ' dstop counts days from today, so dstop=30 gives a stop date 30 days ahead, and the
        ' fallback of 0 passed to IsNull gives today.
        adstop = DateAdd("d", AppFun.IsNull(Request.Form("dstop"), 0), DateTime.Today)
        adontop = Server.HtmlEncode(Trim(Request.Form("dtop")))
        adurl = Server.HtmlEncode(Trim(Request.Form("durl")))
        adshouye = Server.HtmlEncode(Trim(Request.Form("dshouye")))
        adhot = Server.HtmlEncode(Trim(Request.Form("dhot")))
        admoney = Server.HtmlEncode(Trim(Request.Form("dmoney")))
        ' The forwarded-for header is preferred, and REMOTE_ADDR is used only when that header is
        ' empty.
        adip = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
        If adip = "" Then adip = Request.ServerVariables("REMOTE_ADDR")
        If admoney <> "" Then
            If Not IsNumeric(admoney) Then
                Response.Write("<script>alert('信息费用请填写数字，立即返回！');history.back();</script>")
                Response.End()
            End If
        End If
        Dim myrsh
        ' Optimistic locking lets AddNew and Update write through this recordset; the select is
        ' used only as a cursor to append to.
        myrsh = DBMS.Execute("select * from Asean_classad ", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If adtitle <> "" Then
            myrsh.addnew()
            myrsh("title").Value = adtitle
            myrsh("color").Value = adcolor
            myrsh("bgcolor1").Value = adbgcolor
            myrsh("cu").Value = adcu
            myrsh("type").Value = adtype
            myrsh("ispic").Value = adispic
            If adpic = "http://" Then adpic = ""
            myrsh("pic").Value = adpic
            myrsh("text").Value = adtext
            myrsh("username").Value = adusername
            myrsh("cardid").Value = adcardid
            myrsh("tel").Value = adtel
            myrsh("stop").Value = adstop
            myrsh("ontop").Value = adontop
            myrsh("url").Value = adurl
            myrsh("ip").Value = adip
            myrsh("shouye").Value = adshouye
            myrsh("hot").Value = adhot
            If admoney = "" Then admoney = 0
            myrsh("money").Value = admoney
            ' mark=1 is the value the audit action sets, so ads added here skip auditing.
            myrsh("mark").Value = 1
            myrsh("hits").Value = 1
            myrsh("date").Value = DateTime.Today
            ' DateTime.Today carries no time of day, so the time column holds midnight.
            myrsh("time").Value = DateTime.Today
            myrsh.update()
            myrsh.close()
            myrsh = Nothing
            Response.Redirect("Classad_list.aspx")
        End If
    End Sub
    Protected Overloads Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
