''' <summary>
''' Loads one ad slot by id for display, falling back to id 1 when no id is given. Page_Loaded
''' closes the recordset and the connection.
''' </summary>
Public Class Admin_Admin_Adv_sitydy
	Inherits AdminPurviewPage

	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Adv"
		End Get
	End Property

	Protected eRs As ADODB.Recordset
       Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
           eRs = DBMS.Execute("select * from Asean_adclass where id=" & Val(AppFun.IsNull(Request("id"), 1)), 1, 1)
       End Sub

	Protected Sub Page_Loaded()
		eRs.close()
		eRs = Nothing
		DBMS.close()
	End Sub
End Class
