Imports ADODB

Public Class Admin_Admin_votemodify
    Inherits AdminPurviewPage

    Protected Rs As Recordset
    ''' <summary>
    ''' Values copied from the poll row so the form can show them.
    ''' </summary>
    Protected sTitle, kg, overtime, style

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Vote"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any non-empty action saves first, so the values loaded below reflect the update.
        If Me.Request("action") <> "" Then
            Call Modify()
        End If

        ' Val turns a missing or non-numeric id into 0.
        Dim id = Val(AppFun.IsNull(Me.Request("id"), "0"))
        Rs = DBMS.Execute("select * from Asean_voteclass where id=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        If Rs.EOF Then
            AppFun.ShowAlertMessage("找不到相关记录！", "admin_votelist.aspx", True)
        End If

        sTitle = Rs.Fields("title").Value
        kg = Rs.Fields("kg").Value
        ' Formats the end date as year-month-day without leading zeros.
        overtime = String.Format("{0:yyyy-M-d}", CDate(Rs.Fields("overtime").Value))
        style = Rs.Fields("style").Value
        Rs.Close()

        ' Rs is reused for the poll's options, in id order, and is closed in Page_Loaded.
        Rs = DBMS.Execute("select * from Asean_votelist where class=" & id & " order by id", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Sub Modify()
        Dim id = Val(AppFun.IsNull(Me.Request("classid"), 0))
        ' An empty kg becomes 0 and an empty end date becomes "2100.01.01".
        Call DBMS.ExecNonQuery("update Asean_voteclass set title='" & Replace(Me.Request("Title"), "'", "''") & "',style='" & Replace(Me.Request("style"), "'", "''") & "',kg=" & Val(AppFun.IsNull(Me.Request("kg"), 0)) & ",overtime='" & Replace(AppFun.IsNull(Me.Request("overtime"), "2100.01.01"), "'", "''") & "' where id=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        ' 保存候选项
        Dim ColorList As String() = Me.Request("color").Split(",")
        ' yc holds the ids of the existing options, matched by position with the vote and color
        ' lists.
        Dim YCList As String = Me.Request("yc")
        Dim VoteList As String() = Me.Request("vote").Split(",")
        Dim i = 0
        If Not AppFun.IsNull(YCList) Then
            Dim YcList2 As String() = YCList.Split(",")
            For i = 0 To YcList2.Length - 1
                ' For each existing option, a blank vote text deletes it; otherwise its text and
                ' color are updated.
                If AppFun.IsNull(VoteList(i)) Then
                    DBMS.ExecNonQuery("delete from [Asean_votelist] where id=" & Val(YcList2(i)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                Else
                    DBMS.ExecNonQuery("update [Asean_votelist] set vote='" & Replace(VoteList(i), "'", "''") & "',color='" & Replace(ColorList(i), "'", "''") & "' where id=" & Val(YcList2(i)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                End If
            Next
        End If
        ' After the For loop, i equals the number of existing ids. Example: yc "5,8" and vote
        ' "A,,C" update option 5 to A, delete option 8, then start here at 2 and insert "C". With
        ' no yc, every vote entry is inserted.
        For k As Integer = i To VoteList.Length - 1
            ' Blank new entries are skipped.
            If Not AppFun.IsNull(VoteList(k)) Then
                DBMS.ExecNonQuery("insert into Asean_votelist (vote,color,class) values ('" & Replace(VoteList(k), "'", "''") & "','" & Replace(ColorList(k), "'", "''") & "'," & id & ")", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            End If
        Next
        AppFun.ShowAlertMessage("修改投票成功", "Admin_votelist.aspx", True)
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
