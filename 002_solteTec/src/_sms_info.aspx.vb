Imports ADODB
Imports solteTec.DBMS, solteTec.AppFun

Public Class SMS_info
    Inherits MemberSmsPage

    Protected rslist As Recordset

    ''' <summary>
    ''' Loads the ten newest Asean_info rows by id; the inner joins drop any row without a matching
    ''' member and company.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Session("refresh") = False
        rslist = Execute("select top 10 Asean_info.I_smallpic,Asean_info.I_title,Asean_Company.C_name,Asean_info.I_paixu,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_userid,Asean_Member.M_province,Asean_Member.M_city,Asean_info.I_fbtime,Asean_info.ID as ID FROM Asean_info INNER JOIN Asean_Member ON Asean_Member.M_Userid = Asean_info.I_Userid INNER JOIN Asean_Company ON Asean_Member.M_Userid = Asean_Company.C_Userid order by Asean_info.id desc", 1, 1)
    End Sub

    ''' <summary>
    ''' Counts posts whose I_FbTime is on or after today's date, which is joined into the SQL as
    ''' text in the server's date format.
    ''' </summary>
    Function iCount()
        iCount = ExecScalar("select count(id) as nid from Asean_info where I_FbTime>='" & Today & "'")
    End Function


    Protected Sub Page_Loaded()
        rslist.Close()
        rslist = Nothing
        Close()
    End Sub

End Class
