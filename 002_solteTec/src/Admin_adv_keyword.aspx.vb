' Manages keyword advertisement rows in Asean_keywordad for one section, chosen by the menuid and
' typeid query values. Page_Load sets those two values and their display names first, then runs
' the requested action (add, del or ok), and only after that queries the list. Doing it in that
' order means the list already shows the change. The list goes into the shared rs and is paged by
' AppConst.SiteListnum. Verify charges the advertiser's Asean_jifeng balance for the period and
' then sets unit to 1, and Page_Loaded closes the DBMS connection.
Imports System
Imports System.Web
Imports ADODB
Public Class Admin_Admin_adv_keyword
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Adv"
        End Get
    End Property
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim id = AppFun.IsNull(Request("id"), 0)

        ' A missing value becomes 0, and any value outside the branches below leaves menuname and
        ' adsortname unassigned by this page.
        menuid = CLng(AppFun.IsNull(Request("menuid"), 0))
        typeid = CLng(AppFun.IsNull(Request("typeid"), 0))

        If menuid = 1 Then
            menuname = "商业机会"
        ElseIf menuid = 2 Then
            menuname = "产品大全"
        ElseIf menuid = 3 Then
            menuname = "企业大全"
        End If

        If typeid = 1 Then
            adsortname = "Banner横幅"
        ElseIf typeid = 2 Then
            adsortname = "擎天柱"
        End If

        ' The action runs before the listing query below, so rows that were added, deleted or
        ' verified appear in this same response.
        Dim get_actionObj As String = Request("action")
        Select Case get_actionObj
            Case "add"    'Add
                Call add()
            Case "del"    'Del
                Call del()
            Case "ok"     'Check
                Call Verify()
        End Select

        Dim keyword = Trim(Request("keyword"))

        Dim sql As Object

        If keyword <> "" Then
            ' Doubling single quotes keeps the keyword inside the SQL literal. Rows are sorted
            ' newest datatimeD first, with id breaking ties.
            sql = "select * from Asean_keywordad where keyword='" & Replace(keyword, "'", "''") & "' and typeid=" & typeid & " and menuid=" & menuid & " order by datatimeD desc,id desc"
        Else
            sql = "select * from Asean_keywordad where typeid=" & typeid & " and menuid=" & menuid & " order by datatimeD desc,id desc"
        End If

        rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' The page number defaults to 1.
        LngPage = AppFun.IsNull(Request("page"), 1)

        rs.Pagesize = AppConst.SiteListnum
        ' AbsolutePage is only set when there are rows, because positioning an empty ADO recordset
        ' raises an error.
        If Not rs.eof AndAlso LngPage Then rs.absolutepage = LngPage

    End Sub

    ''' <summary>
    ''' The id value is a comma-separated list, so "3,7" deletes two rows. Each delete is also
    ''' limited to the current menuid and typeid. A non-numeric piece such as "3,x" makes CLng throw
    ''' on that piece, after the earlier ids are already deleted.
    ''' </summary>
    Public Sub del()
        Dim i, mysql, appid, ids
        appid = Request.QueryString("id")
        ids = Split(appid, ",")
        For i = 0 To UBound(ids)
            mysql = "delete from Asean_keywordad where menuid=" & menuid & " and typeid=" & typeid & " and id=" & CLng(ids(i))
            DBMS.ExecNonQuery(mysql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
    End Sub
    ''' <summary>
    ''' The keyword1 field takes priority over keyword. A keyword already present under the same
    ''' typeid and menuid is rejected. Otherwise a new row is added with jifeng 200 and datatimed
    ''' set to today plus the posted number of days, so 30 gives a date 30 days from today.
    ''' </summary>
    Public Sub add()

        Dim list, mysql, rs
        ' This recordset spans the whole table and is opened only so AddNew can append to it.
        list = DBMS.Execute("select * from Asean_keywordad", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Dim keyword
        keyword = Trim(Request("keyword1"))

        If AppFun.IsNull(keyword) Then
            keyword = Trim(Request("keyword"))
        End If

        mysql = "select * from Asean_keywordad where typeid=" & typeid & " and menuid=" & menuid & " and keyword='" & Replace(keyword, "'", "''") & "'"
        rs = DBMS.Execute(mysql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)


        If Not rs.eof Then
            AppFun.ShowAlertMessage("此行业关键词已经被注册!")
            rs.close
            rs = Nothing
        Else
            list.addnew
            list("keyword").Value = keyword
            list("pic").Value = Request("pic")
            list("weburl").Value = Request("weburl")
            list("jifeng").Value = 200
            list("userid").Value = Request("userid")
            list("datatimed").Value = Date.Today.AddDays(AppFun.IsNull(Request("datatimed"), 0))
            list("typeid").Value = typeid
            list("menuid").Value = menuid
            list.update()
            list.close()
            list = Nothing
        End If

    End Sub

    ''' <summary>
    ''' A row whose unit is already true returns without charging again. Otherwise the charge is
    ''' jifeng / 30 × the days from datatimeT to datatimeD. For example, jifeng 200 over 45 days
    ''' costs 300 points.
    ''' </summary>
    Public Sub Verify()
        Dim appid, adrs
        appid = Request("id")

        adrs = DBMS.Execute("select * from Asean_keywordad where id=" & CLng(appid), CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If AppFun.IsTrue(adrs("unit").Value) Then
            adrs.close
            rs = Nothing
            Exit Sub
        End If

        Dim datatimeT = adrs("datatimeT").Value
        Dim datatimeD = adrs("datatimeD").Value
        Dim cha As TimeSpan = datatimeD - datatimeT
        Dim cd = cha.Days
        Dim rprs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(adrs("Userid").Value & "", "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If rprs.eof Then
            AppFun.ShowAlertMessage("此会员的还没有产生积分!")
            rprs.close()
            adrs.close()
        Else
            Dim jifeng = CLng(adrs("jifeng").Value / 30 * cd)
            Dim jifenged = AppFun.IsNull(rprs("D_num").Value, 0)
            ' When the balance is short, the user is alerted and sent back to the list, and
            ' Response.End stops the page before anything is deducted.
            If jifenged < jifeng Then
                rprs.close()
                adrs.close()
                AppFun.ShowAlertMessage("此会员的积分点数不足", "Admin_adv_keyword.aspx?menuid=" & menuid & "&typeid=" & typeid & "", True)
                Response.End()
            End If

            ' The points are deducted before unit is set, so a row only counts as verified after
            ' it has been paid for.
            rprs("D_num").Value = jifenged - jifeng
            rprs.update()
            rprs.close()
            rprs = Nothing

            adrs("unit").Value = 1
            adrs.update()
            adrs.close()
            adrs = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Releases the shared DBMS connection once the page is done with rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub


End Class
