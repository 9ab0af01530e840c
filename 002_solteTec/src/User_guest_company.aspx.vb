''' <summary>
''' Loads the logged-in user's inbox. The query finds Asean_MemberMsg rows addressed to the user,
''' leaves out those with M_Habitus 2, sorts them newest first, and left-joins Asean_Member for the
''' sender's name, so a message whose sender is gone still appears with a null name. Rs is paged by
''' SiteListnum and moved to the requested page (default 1) only when it has rows. guestCount counts
''' unread rows (M_Read=0) without the M_Habitus filter. Page_Loaded closes Rs and then the DBMS
''' connection.
''' </summary>
Public Class user_User_guest_company
    Inherits MemberLoginPage

    Protected Rs As ADODB.Recordset
    Protected guestCount As Integer


    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Rs = DBMS.Execute("SELECT Ms.M_SendUserid,M.M_Name,Ms.Id,Ms.M_Habitus,Ms.M_Read,Ms.M_Title,Ms.M_Encls,Ms.M_Time " + _
            "FROM Asean_MemberMsg Ms Left Join Asean_Member M On(Ms.M_SendUserid=M.M_Userid) " + _
            "Where Ms.M_AcknowledgmentUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "' And Ms.M_Habitus<>2 Order By Ms.Id Desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        With Rs
            .PageSize = AppConst.SiteListnum
            If Not .EOF Then
                .AbsolutePage = AppFun.IsNull(Request("page"), 1)
            End If
        End With

        guestCount = DBMS.ExecScalar("SELECT COUNT(1) FROM Asean_MemberMsg WHERE M_Read=0 AND M_AcknowledgmentUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "'")
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
