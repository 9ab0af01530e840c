
''' <summary>
''' Reads the strId and id query values and the current cookie user ID, opens a read-only keyset
''' recordset for each into the protected fields, and Page_Loaded later closes all three and the
''' DBMS connection, so it must run after Page_Load.
''' </summary>
Public Class Info_send
    Inherits ChannelPage
    ''' <summary>
    ''' Holds the email and name of the member whose user ID came in strId.
    ''' </summary>
    Protected rs As ADODB.Recordset
    Protected rs1 As ADODB.Recordset
    Protected rs_date As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iid, istr, ssql, imeberid
        iid = Request.QueryString("id")
        istr = Request("url")
        imeberid = Trim(Request.QueryString("strId"))

        ' Doubling single quotes keeps each value inside its quoted literal, so a'b is sent as
        ' a''b.
        ssql = "select M_email,M_name from Asean_Member where M_userid='" & Replace(CStr(imeberid), "'", "''") & "'"
        rs = DBMS.Execute(CStr(ssql), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ssql = "select id, I_title, I_Userid from Asean_info where id='" & Replace(CStr(iid), "'", "''") & "'"
        rs1 = DBMS.Execute(CStr(ssql), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ssql = "select Asean_Member.M_name,Asean_Member.M_Adder,Asean_Member.M_Tel,Asean_Member.M_Email" & " from Asean_Member where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'"
        rs_date = DBMS.Execute(CStr(ssql), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

   Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        rs1.Close()
        rs1 = Nothing
        rs_date.Close()
        rs_date = Nothing
        ' The connection is closed only after all three recordsets are closed.
        DBMS.Close()

    End Sub


End Class
