Imports ADODB

Public Class Info_than
Inherits BasePage
Protected rslist As ADODB.Recordset
	
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim itext As String, itext1
		' The raw "itext" value is a comma-separated list of ids; a missing value becomes "0".
		itext = AppFun.IsNull(Request("itext"), "0")
		itext1 = itext.Trim(","c)
		Dim idList As New List(Of String)
		' Only the parts that parse as Long are kept and written back as plain digits, so the IN
		' clause below holds nothing but numbers. For example, "12, x,7," is trimmed to "12, x,7",
		' which splits into "12", " x" and "7" and becomes "12,7".
		For Each idPart As String In CStr(itext1).Split(","c)
			Dim idValue As Long
			If Long.TryParse(idPart.Trim(), idValue) Then idList.Add(idValue.ToString())
		Next
		' If no part parsed, the list is "0" so the IN clause is never empty.
		If idList.Count = 0 Then idList.Add("0")
		itext1 = String.Join(",", idList.ToArray())
		' Inner joins drop any info row that has no matching member or company row. At most 10
		' rows are returned, with the highest id first.
		rslist = DBMS.Execute("select TOP 10 Asean_info.* ,Asean_Company.id as C_id,Asean_info.id as id,Asean_Company.C_mb,Asean_Company.C_name,Asean_Company.C_Mode,Asean_Company.C_RegFund,Asean_Company.C_PeopleCount,Asean_Company.C_CreateTime ,Asean_Member.M_userid,M_Habitus FROM Asean_info INNER JOIN Asean_Member ON Asean_Member.M_Userid = Asean_info.I_Userid INNER JOIN Asean_Company ON Asean_Member.M_Userid = Asean_Company.C_Userid where Asean_info.id in(" & itext1 & ") order by Asean_info.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	End Sub 

	''' <summary>
	''' Releases the recordset opened in Page_Load. Page_Load must have run first, or rslist is
	''' Nothing and Close fails.
	''' </summary>
	Protected Sub Page_Loaded()
		rslist.Close()
		rslist = Nothing
		DBMS.Close()
	End Sub
End Class
