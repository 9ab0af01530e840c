' Lists web templates from Asean_webtemplet in pages of SiteListnum rows. When action is del, it
' first deletes the templates whose ids arrive in a comma-separated form field.
Imports AppFun
Imports AppConst
Public Class Admin_Member_templetlist : Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Select Case Request.QueryString("action")
            Case "del"
                Delete()
        End Select

        Rs = dbms.execute("Select id,T_templet,T_files,T_other,T_unit,T_pic from Asean_webtemplet order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rs.PageSize = SiteListnum
        If Not Rs.eof Then
            ' AbsolutePage is set only when rows exist, because ADO rejects positioning on an
            ' empty recordset.
            Rs.AbsolutePage = IsNull(Request("page"), 1)
        End If
    End Sub

    Sub Delete()
        On Error Resume Next
        Dim strId As String
        Dim Arr, Tmp as Object
        strId = Request.Form("id")
        Arr = Split(strId,",")
        For Tmp = 0 To UBound(Arr)
            dbms.execute("Delete from Asean_webtemplet where id=" & CLng(Arr(Tmp)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        If Err.Number <> 0 Then
            showErrormessage ("删除模板产生了错误！|")
        End If
        ' The reported count is the number of submitted ids, so "3,7" reports 2 whether or not
        ' each delete matched a row.
        showAlertMessage ("共删除 (" & UBound(Arr)+1 & ")个 模板！")
    End Sub
	Protected Sub Page_Loaded()
        Rs.Close
        Rs = Nothing
        DBMS.Close
	End Sub
End Class
