Imports System
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Public Class forgetpwd : Inherits ClientPage
    Protected rslist As ADODB.Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The "than" parameter carries a list of info ids, and an empty value defaults to -1.
        Dim than As Object : than = Trim(Request("than"))
        If than = "" Then
            than = "-1"
        End If
        ' Only comma-separated integers pass, with optional spaces and minus signs, such as "3,
        ' 7,-1"; any other value becomes -1 before it is placed in the IN list.
        If Not Regex.IsMatch(CStr(than), "^\s*-?\d+\s*(,\s*-?\d+\s*)*$") Then
            than = "-1"
        End If
        Dim sSql As Object
        ' Each info row is joined to its company by user id, with the newest id first; the C_id
        ' and id aliases tell the two tables' id columns apart.
        sSql = "select *,Asean_Company.id as C_id,Asean_info.id as id,Asean_Company.C_mb,Asean_Company.C_Mode,Asean_Company.C_RegFund,Asean_Company.C_PeopleCount,Asean_Company.C_CreateTime from Asean_info left join Asean_Company on(Asean_info.I_userid=Asean_Company.C_userid) where Asean_info.id in(" & than & ") order by Asean_info.id desc"
        rslist = DBMS.Execute(sSql, 1, 1)
    End Sub
    ''' <summary>
    ''' The recordset is closed before the connection it was read through.
    ''' </summary>
    Protected Sub Page_Loaded()
        rslist.Close()
        rslist = Nothing
        DBMS.Close()
    End Sub
End Class
