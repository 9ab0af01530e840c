Imports ADODB

Public Class Sitemb_Publish
    Inherits SafePage

    '发布客户评价信息
    Protected rsj As Recordset
    Protected Hid, Zid, Pid, HRate, userid
    ''' <summary>
    ''' Only the action value "add" triggers any work, so a missing or different action leaves the
    ''' page without side effects.
    ''' </summary>
    Public Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        userid = Request("userid")
        Dim action = Request("action")
        Select Case action
            Case "add" : [add]()
        End Select
    End Sub

    Public Sub [add]()
        Dim A_appraise = Request("A_appraise")
        Dim A_content = Request("A_content")
        Dim A_man = Request("A_man")
        Dim struserid = Request("struserid")

        ' A dynamic cursor with optimistic locking gives an updatable recordset, so AddNew and
        ' Update can append one row.
        Dim rs = DBMS.Execute("select * from Asean_appraise", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        rs.addnew()
        rs("A_appraise") = A_appraise
        rs("A_content") = A_content
        rs("A_man") = A_man
        rs("A_userid") = struserid
        rs.update()
        rs.close()
        rs = Nothing
        ' The redirect back uses struserid from the form, not the userid field set in Page_Load.
        AppFun.ShowAlertMessage("提示：\n发表成功！", "Appraise.aspx?userid=" & struserid & "", True)

    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
