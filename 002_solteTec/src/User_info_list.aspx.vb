Imports ADODB
'供求商机
Public Class user_User_info_list
    Inherits MemberLoginPage
    Protected Rs As Recordset
    Protected errmsg As String

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I_Type = Request.QueryString("Type")
        Rs = Execute("select * from Asean_info Where I_Userid='" & CookieUserID & "' Order By Id desc")
        Dim Page = IsNull(Request.QueryString("page"), 1)
        Rs.PageSize = SiteListnum
        If Not (Rs.eof) Then
            Rs.AbsolutePage = Page
        Else
            errmsg = "<center><font color='#FF0000'>您还没有发布商业机会！</font></center>"
        End If
    End Sub

    Protected Function CanReleaseInfo()
        Dim Habitus = ExecScalar("select M_Habitus from Asean_Member where M_userid='" & CookieUserID & "'")
        Select Case Habitus
            Case 3
                Return Infonum01
            Case 6
                Return Infonum02
            Case 11
                Return Infonum03
            Case Else
                Return 0
        End Select
    End Function

    '过期商业机会统计
    Protected Function ElapseInfoCount()
        Return ExecScalar("Select Count(Id) As InfoCount From Asean_info Where I_Userid='" & CookieUserID & "' And GetDate()>=I_JzTime")
    End Function

    '未审核商业机会统计
    Protected Function NotCheckInfoCount()
        Return ExecScalar("Select Count(Id) As InfoCount From Asean_info Where I_Userid='" & CookieUserID & "' And I_Unit=0")
    End Function

    '获取标题
    Protected Function GetTitle()
        If Len(Replace(Replace(Rs("I_Title").Value, "&nbsp;", ""), "(图)", " ")) > 13 Then
            GetTitle = Left(Rs("I_Title").Value, 10) & "..."
        Else
            GetTitle = Replace(Replace(Rs("I_Title").Value, "&nbsp;", ""), "(图)", " ")
        End If

        If Rs("I_Pic").Value <> "" Then
            GetTitle = GetTitle & ("(图)")
        End If
    End Function

    '取得审核标志
    Protected Function GetUnit()
        Dim a As Object
        Dim b As Object
        Dim sp
        sp = Split(Rs("I_JzTime").Value, " ")
        a = sp(0)
        Select Case CInt(Rs("I_Unit").Value)
            Case 0
                b = "未审核"
            Case 1
                b = "<span class=""style8"">已通过</span>"
            Case Else
                b = "已通过"
        End Select
        If (Date.Now < CDate(a)) = False Then
            b = "已过期"
        End If
        Return (b)
    End Function

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        Close()
    End Sub
End Class
