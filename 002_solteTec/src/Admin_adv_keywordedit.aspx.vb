' Edits a single Asean_keywordad row. Page_Load resolves menuid and typeid into their display
' names. When send is present, it calls modify before loading the row by id into rs, so the form
' shows the values that were just saved. modify overwrites keyword, pic and weburl, and changes
' datatimed only when a value is posted. It then alerts the user and redirects back to the list
' page for the same section.
Imports ADODB
Public Class Admin_Admin_adv_keywordedit
    Inherits AdminPurviewPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Adv"
        End Get
    End Property
    Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' Unlike the list page, no default is applied, so missing values stay empty.
        menuid = Request("menuid")
        typeid = Request("typeid")

        If menuid = 1 Then
            menuname = "商业机会"
        ElseIf menuid = 2 Then
            menuname = "产品大全"
        ElseIf menuid = 3 Then
            menuname = "企业大全"
        End If

        If typeid = 1 Then
            adsortname = "Banner横幅"
        ElseIf typeid = 2 Then
            adsortname = "擎天柱"
        End If

        If Request("send") <> "" Then
            Call modify()
        End If

        ' A missing id becomes 0.
        rs = DBMS.Execute("select * from Asean_keywordad where id=" & CLng(AppFun.IsNull(Request("id"), 0)) & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

    End Sub
    Public Sub modify()
        Dim list, d_datatimed

        list = DBMS.Execute("SELECT * from Asean_keywordad where id=" & CLng(AppFun.IsNull(Request("id"), 0)) & "", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)

        d_datatimed = Request.Form("datatimed")
        ' Leaving datatimed blank keeps the stored date. Otherwise the value counts days from
        ' today, so 10 gives today plus 10 days.
        If Not AppFun.IsNull(d_datatimed) Then list("datatimed").Value = Date.Today.AddDays(CInt(d_datatimed))
        list("keyword").Value = Request.Form("keyword")
        list("pic").Value = Request.Form("pic")
        list("weburl").Value = Request.Form("weburl")
        list.Update()

        list.Close()
        list = Nothing

        ' Passing menuid and typeid in the redirect returns the user to the same filtered list.
        AppFun.ShowAlertMessage("修改成功！", "Admin_adv_keyword.aspx?menuid=" & menuid & "&typeid=" & typeid & "", True)

    End Sub

    Protected Sub Page_Loaded()

        DBMS.Close()

    End Sub

End Class
