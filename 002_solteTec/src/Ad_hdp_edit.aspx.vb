' Edits one Asean_ihdpad row, chosen by the id request value, which holds five picture URLs, five
' link URLs, five shuomin texts and beizhu. Page_Load first calls modify when the send value is
' non-empty, which writes the posted form fields into that row. It then reopens the same row
' read-only into the Rs field for the page to display. Page_Loaded closes that recordset before
' closing DBMS.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports solteTec.AppConfig
Imports solteTec.DBUtility
Public Class Admin_Ad_hdp_edit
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
        ' The id is passed through IsNull with fallback 0 and then CInt, so id=7 yields "where
        ' id=7", while a non-numeric id makes CInt throw before the query runs.
        Rs = DBMS.Execute("select * from Asean_ihdpad where id=" & CInt(IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    Sub modify()
        ' This local Rs shadows the page field, so the update leaves the display recordset alone.
        Dim Rs
        Rs = DBMS.Execute("SELECT * from Asean_ihdpad where id=" & CInt(IsNull(Me.Request("id"), 0)), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        Rs("picurl01").Value = Me.Request.Form("picurl01")
        Rs("picurl02").Value = Me.Request.Form("picurl02")
        Rs("picurl03").Value = Me.Request.Form("picurl03")
        Rs("picurl04").Value = Me.Request.Form("picurl04")
        Rs("picurl05").Value = Me.Request.Form("picurl05")
        Rs("httpurl01").Value = Me.Request.Form("httpurl01")
        Rs("httpurl02").Value = Me.Request.Form("httpurl02")
        Rs("httpurl03").Value = Me.Request.Form("httpurl03")
        Rs("httpurl04").Value = Me.Request.Form("httpurl04")
        Rs("httpurl05").Value = Me.Request.Form("httpurl05")
        Rs("shuomin01").Value = Me.Request.Form("shuomin01")
        Rs("shuomin02").Value = Me.Request.Form("shuomin02")
        Rs("shuomin03").Value = Me.Request.Form("shuomin03")
        Rs("shuomin04").Value = Me.Request.Form("shuomin04")
        Rs("shuomin05").Value = Me.Request.Form("shuomin05")
        Rs("beizhu").Value = Me.Request.Form("beizhu")
        Rs.update
        Rs.close
        Rs = Nothing
        ShowAlertMessage("修改成功！", "Ad_hdp_add.aspx", True)
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close
        Rs = Nothing

        DBMS.Close
    End Sub
End Class
