' Lists the ad entries for one ad type and one review state, and can first delete an entry or
' approve one. When an entry is approved, points are taken from the submitting member's points
' row. Page_Load runs any requested action before it opens mRs on the filtered list. WriteEndTime,
' GetAdTypeName and GetAdSortName each read whichever row mRs is currently on. Page_Loaded closes
' mRs and the shared DBMS connection, so it has to run after the last of those helpers.
Imports System.IO
Imports System.Math
Public Class Admin_Admin_Adv_list
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            PurviewLevel = "Adv"
        End Get
    End Property

    Protected typeidname, typeid, unit, unitname
    Protected mRs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim id, deleteFile
        unit = AppFun.IsNull(Request("unit"), 0)
        typeid = AppFun.IsNull(Request("typeid"), 0)
        ' Only 1 and 0 get a label; any other unit value leaves unitname empty.
        If unit = 1 Then
            unitname = "已审核"
        ElseIf unit = 0 Then
            unitname = "未审核"
        End If
        typeidname = DBMS.ExecScalar("select T_ad_typename from Asean_adtype where id=" & Val(typeid))
        id = AppFun.IsNull(Request("id"), 0)


        If Request("action") = "del" Then
            Dim Rs
            Dim adFile As FileInfo
            Rs = DBMS.Execute("select * from Asean_adlist where A_typeid=" & Val(typeid) & " and A_unit=" & Val(unit) & " and  id=" & Val(id), 2, 2)
            ' The & "" turns a null picture field into an empty string, so the path still builds
            ' and simply points under the Systemad folder.
            deleteFile = Server.MapPath("/") + "/AD/Systemad/" & Rs("A_pic").Value & ""
            If (IO.File.Exists(deleteFile)) Then
                adFile = New FileInfo(deleteFile)
                ' File.Delete throws on a read-only file, so the flag is cleared first.
                adFile.IsReadOnly = False
                IO.File.Delete(deleteFile)
            End If
            ' The row is looked up with the current type and unit filters as well as id, so the id
            ' must belong to the list being shown.
            Rs.delete()
            Rs.close()
            AppFun.ShowAlertMessage("广告删除成功，点击返回！")
        ElseIf Request("action") = "ok" Then
            Dim date1, date2, v, RsU, rs
            rs = DBMS.Execute("select * from Asean_adlist where id=" & Val(id), 2, 3)
            date1 = rs("A_starttime").Value
            date2 = rs("A_Endtime").Value
            ' v is the whole number of days from start to end, for example 1 to 8 of a month gives
            ' 7.
            v = DateDiff(DateInterval.Day, date1, date2)
            RsU = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CStr(rs("A_userid").Value & ""), "'", "''") & "'", 2, 3)
            If RsU.eof Then
                AppFun.ShowAlertMessage("无法找到会员 " & rs("A_userid").Value & " 的积分信息！")
            Else
                Dim RequiredScores, Scores
                ' Cost is the slot price scaled by the rebate, per 30 days, rounded up. For
                ' example, A_jifen 10, A_rebate 1 and v 7 gives 10*1/30*7 = 2.33, and Ceiling
                ' makes that 3.
                RequiredScores = Ceiling(rs("A_jifen").Value * rs("A_rebate").Value / 30 * v)
                Scores = AppFun.IsNull(RsU("D_num").Value, 0)
                If Scores < RequiredScores Then AppFun.ShowAlertMessage("此会员的积分点数不足", "Admin_Adv_list.aspx?typeid=" & typeid & "&unit=" & unit & "", True)
                ' The points are saved before the ad is marked approved, and both updates go
                ' through separate recordsets.
                RsU("D_num").Value = Scores - RequiredScores
                RsU.update()
                RsU.close()
                RsU = Nothing
                rs("a_unit").Value = 1
                rs.update()
                rs.close()
                rs = Nothing
                AppFun.ShowAlertMessage("广告审核成功，点击返回！")
            End If
        End If
        ' The listing reuses the same type and unit filters that the delete step uses.
        mRs = DBMS.Execute("select * from Asean_adlist where A_typeid=" & Val(typeid) & " and A_unit=" & Val(unit) & "", 1, 1)
    End Sub

    Protected Sub WriteEndTime()
        ' An ad whose end date is today or earlier shows as expired.
        If mRs("A_endtime").Value <= Date.Today Then
            Response.Write("<font color=red>已到期</font>")
        Else
            Response.Write("未到期")
        End If
    End Sub

    Protected Function GetAdTypeName()
        GetAdTypeName = DBMS.ExecScalar("select T_ad_typename from Asean_adtype where id=" & AppFun.IsNull(mRs("A_typeid").Value, 0))
    End Function

    Protected Function GetAdSortName()
        GetAdSortName = DBMS.ExecScalar("select S_sortname from Asean_adclass where id=" & AppFun.IsNull(mRs("A_sortid").Value, 0))
    End Function

    Protected Sub Page_Loaded()
        mRs.close()
        mRs = Nothing
        DBMS.Close()
    End Sub
End Class
