' Loads one classified ad row for the edit form, and when the form posts a dtitle field, first
' saves the posted values into that row. Page_Load calls Submit before it reads Rs, so when no
' redirect happens the page shows the row as stored. Submit HTML-encodes most fields, takes the
' client address, rejects non-numeric money, then reopens the row with an optimistic lock, writes
' it and redirects to the list. Page_Loaded closes Rs and the shared DBMS connection, so it
' expects Page_Load to have set Rs.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Admin_Classad_edit : Inherits AdminPurviewPage
	Protected Rs As ADODB.Recordset
	''' <summary>
	''' Permission key handed to the AdminPurviewPage base; every page in this group returns
	''' "Classad".
	''' </summary>
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Classad"
		End Get
	End Property
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If IsNull(Request.Form("dtitle")) = False Then Submit()
		' Val turns the id into a number and a missing id falls back to 0, so "12abc" reads as 12.
		Rs = Execute("select * from Asean_classad where adid=" & Val(IsNull(Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	End Sub
	Sub Submit()
		Dim dtitle, dcolor, dbgcolor1, dcu, dlei, dispic, dpic, dtext, dusername, dcardid, dtel, dstop, dtop, durl, dshouye, dhot, dmoney, ip
		dtitle = Server.HtmlEncode(Trim(Request.Form("dtitle")))
		dcolor = Server.HtmlEncode(Trim(Request.Form("dcolor")))
		dbgcolor1 = Server.HtmlEncode(Trim(Request.Form("dbgcolor1")))
		dcu = Server.HtmlEncode(Trim(Request.Form("dcu")))
		dlei = Server.HtmlEncode(Trim(Request.Form("dlei")))
		dispic = Server.HtmlEncode(Trim(Request.Form("dispic")))
		dpic = Server.HtmlEncode(Trim(Request.Form("dpic")))
		' The body text is the only encoded field not trimmed, so its leading and trailing
		' whitespace is kept.
		dtext = Server.HtmlEncode(Request.Form("dtext"))
		dusername = Server.HtmlEncode(Trim(Request.Form("dusername")))
		dcardid = Server.HtmlEncode(Trim(Request.Form("dcardid")))
		dtel = Server.HtmlEncode(Trim(Request.Form("dtel")))
		' dstop is stored exactly as posted, without Trim or HtmlEncode.
		dstop = Request.Form("dstop")
		dtop = Server.HtmlEncode(Trim(Request.Form("dtop")))
		durl = Server.HtmlEncode(Trim(Request.Form("durl")))
		dshouye = Server.HtmlEncode(Trim(Request.Form("dshouye")))
		dhot = Server.HtmlEncode(Trim(Request.Form("dhot")))
		dmoney = Server.HtmlEncode(Trim(Request.Form("dmoney")))

		' The forwarded header is preferred, and an empty one falls back to REMOTE_ADDR.
		ip = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
		If ip = "" Then
			ip = Request.ServerVariables("REMOTE_ADDR")
		End If


		' An empty money field is allowed and later stored as 0, but non-numeric text ends the
		' response after an alert that goes back, so nothing is saved.
		If dmoney <> "" Then
			If Not IsNumeric(dmoney) Then
				Response.Write("<script>alert('信息费用请填写数字，立即返回！');history.back();</script>")
				Response.End()
			End If
		End If


		Dim adRs
		' The row is reopened with an optimistic lock because fields must be assigned and Update
		' called, which the read-only Rs cannot do.
		adRs = Execute("select * from Asean_classad where adid=" & Val(IsNull(Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
		' An empty title or a missing row skips the write and falls through to the close below.
		If dtitle <> "" AndAlso Not adRs.EOF Then
			adRs("title").Value = dtitle
			adRs("color").Value = dcolor
			adRs("bgcolor1").Value = dbgcolor1
			adRs("cu").Value = dcu
			adRs("type").Value = dlei
			adRs("ispic").Value = dispic
			If dpic = "http://" Then dpic = ""
			adRs("pic").Value = dpic
			adRs("text").Value = dtext
			adRs("username").Value = dusername
			adRs("cardid").Value = dcardid
			adRs("tel").Value = dtel
			adRs("stop").Value = dstop
			adRs("ontop").Value = dtop
			adRs("url").Value = durl
			adRs("ip").Value = ip
			adRs("shouye").Value = dshouye
			adRs("hot").Value = dhot
			If dmoney = "" Then dmoney = 0
			adRs("money").Value = dmoney
			' mark comes from the query or form, with a default of 0.
			adRs("mark").Value = IsNull(Request("dmark"), 0)
			' Every edit resets hits to 1 and stamps both date and time with today.
			adRs("hits").Value = 1
			adRs("date").Value = Date.Today
			adRs("time").Value = Date.Today
			adRs.update()
			adRs.close()
			adRs = Nothing
			' Redirect ends the response, so the close below only runs when no update happened.
			Response.Redirect("Classad_list.aspx")
		End If
		adRs.close()
		adRs = Nothing
	End Sub
	Protected Sub Page_Loaded()
		Rs.Close() : Rs = Nothing
		DBMS.Close()
	End Sub
End Class
