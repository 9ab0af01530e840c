' Lists the logged-in member's friends grouped by friend class and deletes the friend entries the
' member selected. On load, a post with Strsend set to "isok" runs StrDel, which deletes each
' posted ID and redirects back here. Otherwise the page opens the friend classes into cRs for the
' markup to walk. GetGroupFriend reads the current row of cRs, so it is meant to be called while
' iterating cRs. The count helpers return HTML fragments wrapped in red font tags, and Page_Loaded
' releases cRs and the connection.
Imports System.Web.UI.WebControls
Imports ADODB

Public Class user_user_Friend_List
    Inherits MemberLoginPage
    Protected cRs As Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim send As Object
        send = Request.Form("Strsend")
        If send = "isok" Then
            StrDel()
        End If

        ' The class list is not filtered by member and is ordered newest id first.
        cRs = DBMS.Execute("Select * from Asean_MemberFriendClass Order By id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

    End Sub
    Protected Function GetGroupFriend() As Object
        ' The left join keeps a friend row even with no matching member, leaving the M columns
        ' null; cRs must be positioned on a row, not at EOF.
        GetGroupFriend = DBMS.Execute("Select M.M_userid,M.M_Province,M.M_City,F.id from Asean_MemberFriend F left Join Asean_Member M on(F.F_userid=M.M_userid) Where F.F_MyUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "' and F.F_FriendClass=" & cRs.Fields("id").Value & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

    End Function
    Protected Function GetFriendInfosale(ByVal FriendUserid As Object) As Object
        Dim FriendInfosale As Object
        ' Appending "" turns a null or Nothing user id into an empty string before the quotes are
        ' doubled.
        FriendInfosale = DBMS.ExecScalar("select count(id) as Sid from Asean_info where I_type=1 and I_userid='" & Replace(FriendUserid & "", "'", "''") & "'")
        GetFriendInfosale = "<font color=""#FF0000"">" & FriendInfosale & "</font>"
    End Function
    Protected Function GetFriendInfobuy(ByVal FriendUserid As Object) As Object
        Dim FriendInfobuy As Object
        FriendInfobuy = DBMS.ExecScalar("select count(id) as Bid from Asean_info where I_type=2 and I_userid='" & Replace(FriendUserid & "", "'", "''") & "'")
        GetFriendInfobuy = "<font color=""#FF0000"">" & FriendInfobuy & "</font>"
    End Function

    Protected Function GetCountAddMyFriend(ByVal Cid As Object) As Object
        Dim CountMyFriend As Object
        ' Val turns a non-numeric class id into a number, for example "3abc" gives 3 and "abc"
        ' gives 0.
        CountMyFriend = DBMS.ExecScalar("Select Count(id) as Aid from Asean_MemberFriend  Where F_myUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "' and F_FriendClass=" & Val(Cid))
        GetCountAddMyFriend = "<font color=""#FF0000""><U>" & CountMyFriend & "</U></font>"
    End Function
    Protected Function GetCountAddMyFriendall() As Object
        Dim CountMyFriendall As Object
        CountMyFriendall = DBMS.ExecScalar("Select Count(id) as Aid from Asean_MemberFriend  Where F_myUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "'")
        GetCountAddMyFriendall = "<font color=""#FF0000""><U>" & CountMyFriendall & "</U></font>"
    End Function
    Sub StrDel()

        Dim strFile, FileArray, CountMyFriend
        Dim i As Integer

        strFile = Request.Form("ID")


        ' An empty ID field means no checkbox was ticked.
        If AppFun.IsNull(strFile) Then
            AppFun.ShowAlertMessage("未选中任何商友！", "User_Friend_List.aspx", True)
        End If


        ' A post such as "12, 15" splits into "12" and " 15", and Trim then CLng give 12 and 15; a
        ' non-numeric piece makes CLng throw.
        FileArray = Split(strFile, ",")

        For i = 0 To UBound(FileArray)
            ' The F_MyUserid condition limits each delete to rows owned by the cookie user, so a
            ' foreign ID deletes nothing.
            DBMS.ExecNonQuery("Delete from Asean_MemberFriend Where ID=" & CLng(Trim(FileArray(i))) & " and F_MyUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("User_Friend_List.aspx")

    End Sub

    ''' <summary>
    ''' cRs must already have been opened by Page_Load, and it is closed before the shared DBMS
    ''' connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        cRs.Close()
        cRs = Nothing
        DBMS.Close()
    End Sub
End Class
