' Edits the Asean_Iinfo row chosen by the id request value. When send is present, modify
' overwrites that row's title, link, ontop, comment and color from the posted form, stamps
' i_datatime, and alerts with Ad_info_tuijian.aspx as the target. Page_Load then loads the row
' read-only into the Rs field, which Page_Loaded closes before DBMS.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports solteTec.AppConfig
Imports solteTec.DBUtility
Public Class Admin_Ad_info_edit
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Infotj"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Request("send") <> "" Then
            modify()
        End If
        Rs = DBMS.Execute("select * from Asean_Iinfo where id=" & CInt(IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Sub modify()
        ' The local Rs shadows the page field, which Page_Load fills only after this returns.
        Dim Rs
        Rs = DBMS.Execute("SELECT * from Asean_Iinfo where id=" & CInt(IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        Rs("i_title").Value = Me.Request.Form("i_title")
        Rs("i_turl").Value = Me.Request.Form("i_turl")
        Rs("i_ontop").Value = Me.Request.Form("i_ontop")
        Rs("i_comment").Value = Me.Request.Form("i_comment")
        Rs("i_color").Value = Me.Request.Form("i_color")
        ' The timestamp comes from the server clock, not the form, so every save refreshes it.
        Rs("i_datatime").Value = DateTime.Now
        Rs.update
        Rs.close
        Rs = Nothing
        ShowAlertMessage("修改成功！", "Ad_info_tuijian.aspx", True)
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close
        Rs = Nothing

        DBMS.Close
    End Sub
End Class
