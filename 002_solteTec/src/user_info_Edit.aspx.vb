Imports ADODB
Public Class user_user_info_Edit
    Inherits MemberLoginPage
    ''' <summary>
    ''' Page_Load opens both recordsets for the page markup, GetDateDiff reads rs, and Page_Loaded
    ''' closes them.
    ''' </summary>
    Protected rs, rsm As Recordset

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A posted form is saved before the record is reloaded for display.
        If Request.Form("send") = "isok" Then
            Call Exhale()
        End If
        Dim ID = IsNull(Request.QueryString("Id"), 0)
        If ID = 0 Then
            ShowAlertMessage("找不到相应记录！", "Info_View.aspx")
        End If
        ' The I_Userid filter lets a member load only their own records.
        rs = Execute("Select * From Asean_info Where I_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & Val(ID))
        If rs.EOF Then
            ShowErrorMessage("没有找到相就记录！|原因可能是您选择的记录已删除！|")
        End If
        rsm = Execute("SELECT * FROM Asean_Member WHERE M_userid='" & Replace(CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Sub Exhale()
        Dim I_Type = Request.Form("I_Type")
        Dim I_title = Request.Form("I_title")
        ' s1 and s2 are converted to Long, so a non-numeric post raises a conversion error here.
        Dim I_BigClassId As Long = Request.Form("s1")
        Dim I_SmallClassId As Long = Request.Form("s2")
        ' The three keyword boxes are comma-joined even when empty, e.g. "a", "" and "c" give
        ' "a,,c". This is the list the matching page splits on commas.
        Dim I_Keyword As String = Trim(Request.Form("I_Keyword")) & "," & Trim(Request.Form("I_KeywordB")) & "," & Trim(Request.Form("I_KeywordC"))
        Dim I_explain = Request.Form("I_explain")
        Dim I_specification = Request.Form("I_specification")
        Dim I_CountNumber = Request.Form("I_CountNumber")
        Dim I_packageexplain = Request.Form("I_packageexplain")
        Dim I_Pic = Request.Form("I_Pic")
        Dim I_smallPic = Request.Form("I_smallPic")
        Dim I_company = Request.Form("company")
        ' Each extra picture is stored as "large|small" in one field.
        Dim I_pic_2 As Object = IIf(IsNull(Request.Form("I_pic2")), Nothing, Request.Form("I_pic2") & "|" & Request.Form("I_smallpic2"))
        Dim I_pic_3 As Object = IIf(IsNull(Request.Form("I_pic3")), Nothing, Request.Form("I_pic3") & "|" & Request.Form("I_smallpic3"))
        Dim I_member = Me.Session("lanier")
        ' The session level name maps to 11, 9, 6 or 3, which are the numeric levels the
        ' recommendation limits use.
        Select Case I_member
            Case "金牌供应商"
                I_member = 11
            Case "银牌会员"
                I_member = 9
            Case "商务通会员"
                I_member = 6
            Case Else
                I_member = 3
        End Select
        ' The picture is flagged in the picture library before the record lookup, so it is flagged
        ' even if the lookup then fails.
        Call ModAsean_memberpic(I_Pic)
        Dim ID = IsNull(Request.Form("Id"), 0)
        If ID = 0 Then
            ShowErrorMessage("没有找到相就记录！|原因可能是您选择的记录已删除！|")
        End If
        ' A keyset cursor with optimistic locking makes this recordset updatable, unlike the
        ' read-only one in Page_Load.
        Dim rs = Execute("Select * From Asean_info Where I_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & Val(ID), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rs.Eof Then
            ShowErrorMessage("没有找到相就记录！|原因可能是您选择的记录已删除！|")
        End If
        rs("I_Type").Value = I_Type
        rs("I_title").Value = I_title
        rs("I_BigClassId").Value = I_BigClassId
        rs("I_SmallClassId").Value = I_SmallClassId
        rs("I_Keyword").Value = I_Keyword
        rs("I_explain").Value = I_explain
        rs("I_specification").Value = I_specification
        rs("I_CountNumber").Value = I_CountNumber
        rs("I_packageexplain").Value = I_packageexplain
        rs("I_Pic").Value = I_Pic
        rs("I_smallPic").Value = I_smallPic
        rs("I_Userid").Value = CookieUserID
        ' I_Unit is reset to 0 on every edit.
        rs("I_Unit").Value = 0
        rs("I_company").Value = I_company
        rs("I_member").Value = I_member
        rs("I_pic_2").Value = I_pic_2
        rs("I_pic_3").Value = I_pic_3
        ' Update writes all the assigned fields in one call.
        rs.Update()
        rs.Close()
        ' The posted page number returns the user to the same list page.
        ShowAlertMessage("您的供求商机修改成功!", "User_info_list.aspx?page=" & Request.Form("page") & "")
    End Sub
    ''' <summary>
    ''' An empty file name skips the update. On Error Resume Next keeps a failed query from raising,
    ''' so Err.Number can be checked.
    ''' </summary>
    Sub ModAsean_memberpic(ByVal FileName As Object)
        If FileName <> "" Then
            On Error Resume Next
            ExecNonQuery("Update Asean_memberpic Set P_LikeTo=1 Where P_Filename='" & Replace(FileName, "'", "''") & "'")
            If Err.Number <> 0 Then
                ShowErrorMessage("对不起！程序在写入图片库的过程中发生了错误！|请与管理员联系！|")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The day span from I_FbTime to I_JzTime is rounded up to 10, 20, 30 or 90. For example, 15
    ''' days gives 20, 31 days gives 90, and a negative span gives 10.
    ''' </summary>
    Protected Function GetDateDiff()
        Dim ya
        ya = DateDiff(DateInterval.Day, rs("I_FbTime").Value, rs("I_JzTime").Value)
        If ya <= 10 Then
            Return 10
        ElseIf ya <= 20 Then
            Return 20
        ElseIf ya <= 30 Then
            Return 30
        Else
            Return 90
        End If
    End Function

    ''' <summary>
    ''' Both recordsets are closed and released before the shared Close.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        rsm.Close()
        rsm = Nothing
        Close()
    End Sub
End Class
