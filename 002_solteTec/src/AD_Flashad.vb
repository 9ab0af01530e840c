' Loads one Asean_ihdpad row, chosen by the id query value, into Rsad for the page to read, and
' Page_Loaded closes the connection.
Imports System.Web.HttpServerUtility
Imports System.data
Public Class AD_Flashad
    Inherits BasePage
    Protected Rsad As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Val keeps only a leading number, so an id of "12abc" queries id=12 and "abc" queries
        ' id=0.
        Rsad = DBMS.Execute("select * from Asean_ihdpad where id=" & Val(AppFun.IsNull(Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
