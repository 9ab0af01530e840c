''' <summary>
''' Lets a "Member" admin change one member's level (M_Habitus). Page_Load loads that member's row
''' into rs by id on every request, and when action is "up" it calls up, which saves the posted
''' level and sends the admin back to the member list. Page_Loaded closes rs and then the DBMS
''' connection.
''' </summary>
Public Class Admin_Member_manage_set
    Inherits AdminPurviewPage

    Protected rs

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Val turns a missing or non-numeric id into 0 and "12abc" into 12, so the query gets a
        ' number.
        rs = DBMS.Execute("select id,M_Habitus,Asean_Member.M_Email,Asean_Member.M_name,M_Name,M_Userid,M_Password from Asean_Member where id=" & Val(Request("id")), 1, 1)

        Select Case Request("action")
            Case "up"
                up()
        End Select
    End Sub

    Sub up()
        Dim usertype = Request.QueryString("usertype"), page = Request.Form("page"), keyword = Request.Form("keyword")


        ' CInt throws on an empty or non-numeric level or id, so the update never runs with such
        ' input.
        Dim M_Habitus = CInt(Request("M_Habitus"))
        DBMS.Execute("update Asean_Member set M_Habitus='" & M_Habitus & "' where id=" & CInt(Request("id")), 1, 1)
        ' When usertype is missing, the list reopens filtered on the new level; a member moved to
        ' level 3 returns to usertype=3. Page and keyword come from the posted form.
        AppFun.ShowAlertMessage("会员级别修改成功！", "Member_manage.aspx?usertype=" & IIf(AppFun.IsNull(usertype), M_Habitus, Val(usertype)) & "&page=" & page & "&keyword=" & keyword & "", True)
    End Sub

    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
