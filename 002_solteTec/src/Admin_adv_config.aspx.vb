' Admin page for the point settings. On an "edit" request it writes the submitted big-class and
' small-class values into every row of both class tables, then copies thirteen request values onto
' the first row of Asean_jifengset. On every load it then reads the first class values into
' bJifeng and sJifeng and opens iRs on the settings row for the page to read. Page_Loaded closes
' iRs and the shared DBMS connection, so it has to run after Page_Load.
Imports ADODB

Public Class Admin_Admin_adv_config
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Both fields are Integer, so the scalar results assigned below are converted to Integer on
    ''' assignment.
    ''' </summary>
    Protected bJifeng, sJifeng As Integer
    Protected iRs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Jifeng"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Select Case Request.QueryString("action")
            Case "edit"
                ' With no WHERE clause, one value is applied to all big classes. Val turns the
                ' form text into a number: "15" gives 15 and "abc" gives 0.
                DBMS.ExecNonQuery("UPDATE Asean_BigClass SET PBC_jifeng=" & Val(AppFun.IsNull(Request.Form("bigclass"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                DBMS.ExecNonQuery("UPDATE Asean_SmallClass SET PSC_jifeng=" & Val(AppFun.IsNull(Request.Form("smallclass"), 0)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)


                ' An updatable keyset with an optimistic lock. The assignments below go to the
                ' current row, which is the first one returned.
                Dim rs As Object = DBMS.Execute("select * from Asean_jifengset", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                rs("info_tj").Value = AppFun.IsNull(Request("info_tj"), 0)
                rs("info_hot").Value = AppFun.IsNull(Request("info_hot"), 0)
                rs("products_tj").Value = AppFun.IsNull(Request("products_tj"), 0)
                rs("products_hot").Value = AppFun.IsNull(Request("products_hot"), 0)
                rs("company_tj").Value = AppFun.IsNull(Request("company_tj"), 0)
                rs("company_hot").Value = AppFun.IsNull(Request("company_hot"), 0)
                rs("company_company").Value = AppFun.IsNull(Request("company_company"), 0)
                rs("company_info").Value = AppFun.IsNull(Request("company_info"), 0)
                rs("company_products").Value = AppFun.IsNull(Request("company_products"), 0)
                rs("company_job").Value = AppFun.IsNull(Request("company_job"), 0)
                rs("News_zg").Value = AppFun.IsNull(Request("News_zg"), 0)
                rs("News_left").Value = AppFun.IsNull(Request("News_left"), 0)
                rs("News_right").Value = AppFun.IsNull(Request("News_right"), 0)
                rs.update()
                rs.close()
                rs = Nothing
                AppFun.ShowAlertMessage("设置成功", "Admin_adv_config.aspx", True)
        End Select
        ' These run whether or not an edit happened, so after a save they show the values just
        ' written.
        bJifeng = DBMS.ExecScalar("SELECT TOP 1 PBC_jifeng FROM Asean_BigClass")
        sJifeng = DBMS.ExecScalar("SELECT TOP 1 PSC_jifeng FROM Asean_SmallClass")
        iRs = DBMS.Execute("SELECT TOP 1 * FROM Asean_jifengset", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        iRs.Close()
        iRs = Nothing
        DBMS.Close()
    End Sub


End Class
