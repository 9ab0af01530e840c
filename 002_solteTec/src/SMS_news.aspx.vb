Imports solteTec.DBMS
Imports solteTec.AppFun
Imports solteTec.AppConst
Public Class SMS_news
    Inherits solteTec.MemberSmsPage

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Session("refresh") = False '关闭频繁刷新
    End Sub

    Public Function NewsCount()

        ' Counts passed, undeleted articles whose input time falls within the last day by the
        ' database server's clock; run at 10:00, it counts from 10:00 the day before.
        NewsCount = ExecScalar("select count(id) as nid from Asean_Article where passed=1 and deled=0 and inputtime>=dateadd(day,-1,getdate())")

    End Function

    Protected Sub Page_Loaded()
        Close()
    End Sub
End Class
