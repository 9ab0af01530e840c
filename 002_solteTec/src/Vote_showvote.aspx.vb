Imports ADODB
Imports b2b.DBMS
Public Class Vote_showvote
    Inherits SafePage
    Protected voteTitle As Object
    Protected totalCount As Object
    Protected rs As Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Val turns a missing or non-numeric classid into 0, which is then used in all three
        ' queries.
        Dim classId As Object = Val(Request("classid"))
        voteTitle = DBMS.ExecScalar("select title from Asean_voteclass where id=" & classId)
        ' SUM over no matching rows gives NULL, so totalCount is empty when the class has no
        ' options.
        totalCount = DBMS.ExecScalar("select sum(count) from Asean_votelist where class=" & classId)
        ' One row per option of the vote class. Its count column is what totalCount adds up.
        rs = DBMS.Execute("select * from Asean_votelist where class=" & classId, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
