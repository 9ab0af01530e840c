Imports System.Data.OleDb
Imports System

''' <summary>
''' Lists approved feedback (pass='1') with the newest id first and ten rows per page. Rs is
''' positioned on the requested page for the markup to read, and Page_Loaded closes it along with
''' the connection.
''' </summary>
Public Class user_user_question_all
    Inherits MemberLoginPage
    Protected Rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Rs = DBMS.Execute("select * from Asean_feedback where pass='1' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rs.PageSize = 10
        If Not Rs.EOF Then
            Dim page As Integer
            ' A missing, non-numeric or below-1 page becomes 1, and the next step clamps high
            ' values, so page=7 with 3 pages shows page 3.
            If Not Integer.TryParse(AppFun.IsNull(Request.Item("page"), "1"), page) OrElse page < 1 Then page = 1
            If Rs.PageCount > 0 AndAlso page > Rs.PageCount Then page = Rs.PageCount
            Rs.AbsolutePage = page
        End If
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
