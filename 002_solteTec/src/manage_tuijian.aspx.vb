Imports System.Data.OleDb
Imports System.Web
Public Class Admin_shopping_manage_tuijian
    Inherits AdminPurviewPage

    ''' <summary>
    ''' rs is late-bound: Page_Load fills it with the listing recordset and Page_Loaded closes it.
    ''' </summary>
    Protected rs, LngPage


    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Shopping"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim P_id As String
        Dim Action As String
        P_id = Request.QueryString("id")

        ' Request("action") searches the query string, form, cookies and server variables; "del"
        ' and "ok" act on the product given by id, and every action then falls through to the
        ' listing.
        Action = Request("action")
        Select Case Action
            Case "del"
                del()
            Case "ok"
                Dim varjifen

                ' CLng throws on a missing or non-numeric id, so only a number is concatenated
                ' into this SQL.
                Dim RsProductscOBj As Object = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(P_id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
                Dim RsJifengsetObj As Object = DBMS.Execute("select * from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
                ' The cost per period comes from products_tj on the first row of the settings
                ' table.
                varjifen = RsJifengsetObj("products_tj").Value
                RsJifengsetObj.close()
                RsJifengsetObj = Nothing
                Dim P_dqtime As Object = RsProductscOBj("p_dqtime").Value
                ' The cost is multiplied by the p_dqtime period; any other value is charged as one
                ' period, for example products_tj 10 with p_dqtime 6 gives 60.
                Select Case P_dqtime
                    Case 1
                        varjifen = varjifen * 1
                    Case 2
                        varjifen = varjifen * 2
                    Case 3
                        varjifen = varjifen * 3
                    Case 6
                        varjifen = varjifen * 6
                    Case 12
                        varjifen = varjifen * 12
                    Case Else
                        varjifen = varjifen * 1
                End Select
                ' The owner's points row is found by p_userid, with single quotes doubled so the
                ' value stays inside the string literal.
                Dim RsJifengOBj As Object = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CStr(RsProductscOBj("p_userid").Value), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
                ' With no points row or too few points, an alert is sent and Response.End stops
                ' the request, so neither record is changed.
                If RsJifengOBj.eof Then
                    Response.Write("<script language=javascript>alert('此会员的还没有产生积分!');history.go(-1);</script>")
                    Response.End()
                ElseIf RsJifengOBj("D_num").Value < varjifen Then
                    Response.Write("<script language=javascript>alert('此会员的积分不够提交本次广告!');history.go(-1);</script>")
                    Response.End()
                Else
                    ' Points are deducted and saved before the product is marked with p_tjunit =
                    ' 1.
                    RsJifengOBj("D_num").Value = RsJifengOBj("D_num").Value - varjifen
                    RsJifengOBj.update()
                    RsJifengOBj.close()
                    RsJifengOBj = Nothing
                    RsProductscOBj("p_tjunit").Value = 1
                    RsProductscOBj.update()
                    RsProductscOBj.close()
                    RsProductscOBj = Nothing
                End If
        End Select
        ' AppConst.SiteListnum and the "page" value are passed, with AppFun.IsNull supplying 1 for
        ' the page; rows are filtered on Isprice, P_unit and P_Unitb all equal to 1, newest
        ' p_tjtime first.
        rs = SqlRecordset.Get("select * from SQL_products where Isprice=1 and P_unit=1 and P_Unitb=1 order by p_tjtime desc", AppConst.SiteListnum, AppFun.IsNull(Request("page"), 1))
    End Sub
    ''' <summary>
    ''' Setting P_Unitb to 0 removes the product from the listing's filter; its generated detail
    ''' page is then deleted.
    ''' </summary>
    Sub del()
        Dim RsObj, P_id
        P_id = Request.QueryString("id")
        RsObj = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(P_id) & "", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RsObj("P_Unit").Value = 1
        RsObj("P_Unitb").Value = 0
        RsObj.update()
        RsObj.close()
        RsObj = Nothing
        MakeHtml.DeleteHtmlPage("Shopping", "detail", P_id, Nothing)
    End Sub
    ''' <summary>
    ''' Assumes Page_Load has set rs; rs.close fails if it is Nothing.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.close
        rs=nothing
        DBMS.Close()
    End Sub

End Class
