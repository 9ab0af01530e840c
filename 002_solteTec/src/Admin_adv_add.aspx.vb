' Inserts a row into Asean_adlist when the query string action is add, but only after confirming
' that the requested A_userid matches an M_userid in Asean_Member. Field values are read from the
' general Request collection. The recordset is local to Page_Load, so Page_Loaded only closes
' DBMS.
imports solteTec.AppConfig
Imports solteTec.DBUtility
Public Class Admin_Admin_adv_add
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Adv"
        End Get
    End Property

Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim Rs

    Select Case Request.QueryString("action")
        Case "add"

            Dim a
            ' Single quotes are doubled for the SQL literal, so ab'c is sent as 'ab''c'; a count
            ' of 0 alerts and ends the response before any insert.
            a = DBMS.ExecScalar("select count(*) from Asean_Member where M_userid='" & Replace(Request("A_userid"), "'", "''") & "'")
            If a = 0 Then
                ShowAlertMessage("输入的会员名不存在！","history.go(-1)", True)
                Response.end
            End If

            Rs = DBMS.Execute("select * from Asean_adlist", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            Rs.addnew
            Rs("A_userid").Value = Request("A_userid")
                ' These two columns read the request keys typeid and sortid, not their own column
                ' names.
                Rs("A_typeid").Value = Request("typeid")
                Rs("A_sortid").Value = Request("sortid")
            Rs("A_jifen").Value = Request("A_jifen")
            Rs("A_starttime").Value = Request("A_starttime")
            Rs("A_endtime").Value = Request("A_endtime")
            Rs("A_rebate").Value = Request("A_rebate")
            Rs("A_pic").Value = Request("A_pic")
            Rs("A_website").Value = Request("A_website")
                Rs("A_explain").Value = Request("A_explain")
            Rs("A_webname").Value = Request("A_webname")
            Rs("A_unit").Value = Request("A_unit")
            ' An empty A_unit overrides the first assignment with 0, so this path never stores an
            ' empty string there.
            if Request("A_unit")="" then
                Rs("A_unit").Value = 0
            end if
            Rs.update
            Rs.close
                ShowAlertMessage("广告投放成功", "Admin_adv_add.aspx", True)
    End Select

End Sub
    Protected Sub Page_Loaded()
        DBMS.Close
    End Sub
End Class
