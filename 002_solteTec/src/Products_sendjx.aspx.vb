''' <summary>
''' Loads three read-only recordsets for the page to use: the email and name of the member given by
''' strId, the product with the requested id, and the contact details of the member identified by
''' the login cookie. Page_Loaded closes all three and then the connection, so it has to run after
''' the page has read them.
''' </summary>
Public Class Products_sendjx
    Inherits ChannelPage
    Protected Rs As ADODB.Recordset
    Protected rs_date As ADODB.Recordset
    Protected rs1 As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim id = Request("id")
        Dim Psuser = Request("url")
        Dim strId
        strId = Trim(Request.QueryString("strId"))
        ' Trimming and doubling quotes keeps strId inside the SQL string literal.
        Dim sql = "select M_email,M_name from Asean_Member where M_userid='" & Replace(strId, "'", "''") & "'"
        Rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        sql = "select id, P_name,P_userid from Asean_Productscn where id='" & Replace(id, "'", "''") & "'"
        rs1 = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        ' The current user comes from the login cookie rather than from the request parameters.
        sql = "select Asean_Member.M_name,Asean_Member.M_Adder,Asean_Member.M_Tel,Asean_Member.M_Email from Asean_Member where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'"
        rs_date = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        rs1.Close()
        rs1 = Nothing
        rs_date.Close()
        rs_date = Nothing
        DBMS.Close()
    End Sub

End Class
