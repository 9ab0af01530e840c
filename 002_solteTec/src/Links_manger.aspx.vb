''' <summary>
''' Lists links for admins who hold the "Friend" right, in pages of AppConst.SiteListnum rows. The
''' list can be narrowed by review state and by LOGO or text kind. Page_Load appends conditions to
''' the query and sets the labels the page shows. GetLinkTypeName maps a category number to its
''' label, and Page_Loaded releases the recordset and the connection.
''' </summary>
Public Class Admin_Links_manger
    Inherits AdminPurviewPage
    Protected rssort As ADODB.Recordset
    Protected linkTypeName As String
    Protected PassedName As String
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Friend"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim passed = Me.Request("passed")
        Dim linktype = Me.Request("linktype")
        ' The "1=1" base lets each filter be appended with AND, whichever filters apply.
        Dim strSql = "select * from Asean_friendlink where 1=1 "
        ' A passed value other than "1" or "0" adds no filter and leaves PassedName unset.
        If passed = "1" Then
            PassedName = "已审"
            strSql = strSql & " AND L_unit=1"
        ElseIf passed = "0" Then
            PassedName = "未审"
            strSql = strSql & " AND L_unit=0"
        End If
        If linktype = "1" Then
            linkTypeName = "LOGO"
            strSql = strSql & " AND L_tw=1"
        ElseIf linktype = "0" Then
            linkTypeName = "文字"
            strSql = strSql & " AND L_tw=0"
        Else
            linkTypeName = "全部"
        End If
        strSql = strSql & " order by id desc"
        rssort = DBMS.Execute(strSql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rssort.PageSize = AppConst.SiteListnum
        If (Not rssort.EOF) Then
            rssort.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
        End If
    End Sub
    Public Function GetLinkTypeName(ByVal type As Integer) As String
        Select Case type
            Case 1
                Return "展会合作"
            Case 2
                Return "媒体联盟"
            Case 3
                Return "合作伙伴"
            Case 4
                Return "知名厂家"
            Case 5
                Return "其它链接"
            Case 6
                Return "合作社区"
            Case Else
                ' Numbers outside 1 to 6 give an empty label.
                Return ""
        End Select
    End Function
    Protected Sub Page_Loaded()
        rssort.Close()
        rssort = Nothing
        DBMS.Close()
    End Sub
End Class
