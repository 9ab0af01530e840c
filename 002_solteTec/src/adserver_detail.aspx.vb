Option Strict Off
Option Explicit On
Public Class AD_adserver_detail
	Inherits ClientPage
    Protected S_remark

	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim strid As Object
		strid = AppFun.IsNull(Request.QueryString("id"), 0)
        ' A missing id becomes 0 and is rejected.
        If strid = 0 Then AppFun.ShowErrorMessage("非法数据!")

        ' Val makes a non-numeric id 0, which matches no class, so S_remark gets no text.
        S_remark = DBMS.ExecScalar("select S_remark from Asean_adclass where id=" & Val(strid) & "")
	End Sub
	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub
	
End Class
