Imports System.Web
Imports System.Web.Mail

''' <summary>
''' Admin page for one Asean_Productscn row. It loads the owner's name and email and a short product
''' title. When action is up, it first saves P_Unit and P_Unitb and may credit the owner points.
''' </summary>
Public Class Admin_shopping_manage_set
    Inherits AdminPurviewPage

    Protected Rs As ADODB.Recordset
    Protected struserid, strtitle, strid, stremail, strmname

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Shopping"
        End Get
    End Property

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request("action") = "up" Then up()
        ' CLng makes a non-numeric id raise an error before it reaches the SQL text.
        Rs = DBMS.Execute("select id,P_Unit,P_unitb,P_name,p_userid from Asean_Productscn where id=" & CLng(Request("id")), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        struserid = Rs.Fields("p_userid").Value
        ' Left keeps at most the first six characters of the product name.
        strtitle = Left(CStr(Rs.Fields("P_name").Value), 6)
        strid = Rs.Fields("id").Value
        Dim RsExp As Object = DBMS.Execute("select M_name,M_email from Asean_Member where M_userid='" & Replace(CStr(struserid), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        stremail = RsExp("M_email").Value
        strmname = RsExp("M_name").Value
        RsExp.Close()
        RsExp = Nothing
    End Sub


    Sub up()
        stremail = Request.Form("stremail")
        strmname = Request.Form("strmname")
        strtitle = Request.Form("strtitle")
        strid = Request.Form("strid")
        struserid = Request.Form("Struserid")

        Dim varunit As Object = CLng(Request("P_Unit"))
        Dim varunitb As Object = CLng(Request("P_Unitb"))

        ' A keyset cursor with pessimistic locking makes this recordset updatable; p_tjtime
        ' records when the setting was saved.
        Dim RsObj As Object = DBMS.Execute("select p_unit,P_unitb,id,p_tjtime from Asean_Productscn where id=" & CLng(Request.Form("id")), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        RsObj("P_unit").Value = varunit
        RsObj("P_unitb").Value = varunitb
        RsObj("p_tjtime").Value = Date.Now
        RsObj.update()
        RsObj.close()
        RsObj = Nothing
        ' Only P_Unit 1 credits points. The C_publish_products value from Asean_config is added to
        ' the owner's Asean_jifeng row, which is created with D_hits 1 if it is missing. With
        ' D_num 20 and a config value of 5, D_num becomes 25 and D_hits rises by one. Each save
        ' with P_Unit 1 credits the points again.
        Select Case varunit
            Case 1
                Dim varjifen As Object = DBMS.ExecScalar("select C_publish_products from Asean_config")
                Dim Rsjiu As Object = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CStr(struserid), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsJiu.EoF Then
                    RsJiu.AddNew()
                    RsJiu("D_userid").Value = struserid
                    RsJiu("D_num").Value = varjifen
                    RsJiu("D_hits").Value = 1
                    RsJiu("D_endtime").Value = Date.Now
                    RsJiu.Update()
                Else
                    RsJiu("D_num").Value = RsJiu("D_num").Value + varjifen
                    RsJiu("D_hits").Value = RsJiu("D_hits").Value + 1
                    RsJiu("D_endtime").Value = Date.Now
                    RsJiu.Update()
                End If
                RsJiu.Close()
                RsJiu = Nothing
        End Select

        AppFun.ShowAlertMessage("设置成功！", Request.Form("referrer"), True)
    End Sub


    ''' <summary>
    ''' Closes the recordset opened in Page_Load before the shared connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
