''' <summary>
''' Opens the current user's member row for display, left-joined with company name, jobs, URL and
''' info, so members without a company row still appear. Page_Loaded closes it and the connection.
''' </summary>
Public Class SMS_changeinfo : Inherits MemberSmsPage

Protected rs As ADODB.Recordset

Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
	rs = DBMS.Execute("select Asean_Member.*,C_name,C_jobs,C_url,C_info from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_userid='" & Replace(CookieUserID, "'", "''") & "'", 1, 1)
End Sub

Protected Sub Page_Loaded()
	rs.Close()
	rs = Nothing
	DBMS.Close()
End Sub

End Class
