' Keeps the saved JS-generation settings in table Asean_infojs for an admin page that needs the
' "Info" permission. Page_Load first handles action=save (read the form, validate, add a row,
' redirect) or action=del (delete by id, refresh). Otherwise it opens the list of settings, newest
' first, positioned at the requested page. That recordset is held in rs between Page_Load and
' Page_Loaded, which closes it and the DBMS connection.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Public Class Admin_info_makejs
    Inherits AdminPurviewPage

    Protected rs
    Protected LngPage '必须为Object型

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim StrTitle, num, Strtype, pictype, showstrtype, tuijian, hot, BigClassID, SmlClassID, View, Hnum, Text, rsJs

        If Request("action") = "save" Then
            '创建JS
            StrTitle = Replace(Trim(Request("Title")), "'", "")
            BigClassID = Replace(Trim(Request("bigclassid")), "'", "")
            ' Missing class ids, types and flags are stored as 0, while view is stored as
            ' submitted, even when empty.
            If AppFun.IsNull(BigClassID) Then BigClassID = 0
            SmlClassID = Replace(Trim(Request("smlclassid")), "'", "")
            If AppFun.IsNull(SmlClassID) Then SmlClassID = 0
            Strtype = Replace(Trim(Request("Strtype")), "'", "")
            If AppFun.IsNull(Strtype) Then Strtype = 0
            pictype = Replace(Trim(Request("pictype")), "'", "")
            If AppFun.IsNull(pictype) Then pictype = 0
            showstrtype = Replace(Trim(Request("showstrtype")), "'", "")
            If AppFun.IsNull(showstrtype) Then showstrtype = 0
            View = Replace(Trim(Request("view")), "'", "")
            tuijian = Replace(Trim(Request("tuijian")), "'", "")
            If AppFun.IsNull(tuijian) Then tuijian = 0
            hot = Replace(Trim(Request("hot")), "'", "")
            If AppFun.IsNull(hot) Then hot = 0
            num = Replace(Trim(Request("Num")), "'", "")
            Hnum = Replace(Trim(Request("Hnum")), "'", "")
            Text = Replace(Trim(Request("Text")), "'", "")
            ' Only the first true case runs, and Response.End stops the request there. With both
            ' Title and Num empty, only the JS name alert is shown.
            Select Case True
                Case AppFun.IsNull(StrTitle)
                    Response.Write("<script>alert('请输入JS名称');history.go(-1);</Script>")
                    Response.End()
                Case AppFun.IsNull(num)
                    Response.Write("<script>alert('请输入调用条数');history.go(-1);</Script>")
                    Response.End()
                Case AppFun.IsNull(Hnum) '每行显示数
                    Response.Write("<script>alert('请输入显示列数？');history.go(-1);</Script>")
                    Response.End()
                Case AppFun.IsNull(Text) '显示字数
                    Response.Write("<script>alert('请输入显示字数？');history.go(-1);</Script>")
                    Response.End()

            End Select
            ' The keyset cursor with optimistic locking is what allows addnew and update on this
            ' recordset.
            rsJs = DBMS.Execute("select * from Asean_infojs", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If Not AppFun.IsNull(StrTitle) Then
                rsJs.addnew()
                rsJs("Title").Value = StrTitle
                rsJs("bigclassid").Value = BigClassID
                rsJs("smlclassid").Value = SmlClassID
                rsJs("pictype").Value = pictype
                rsJs("Strtype").Value = Strtype
                rsJs("showstrtype").Value = showstrtype
                rsJs("tuijian").Value = tuijian
                rsJs("hot").Value = hot
                rsJs("view").Value = View
                rsJs("Num").Value = num
                rsJs("Hnum").Value = Hnum
                rsJs("Text").Value = Text
                rsJs.update()

            End If
            Response.Redirect("info_makejs.aspx")

        ElseIf Request("action") = "del" Then
            ' Val turns a missing or non-numeric id into 0, so the delete uses a numeric value in
            ' the SQL.
            DBMS.Execute("Delete From Asean_infojs Where id=" & Val(Request("id")) & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            ' A zero-second meta refresh sends the browser back to the list, and Response.End
            ' stops the listing code below from running.
            Response.Write("<meta http-equiv=""refresh"" content=""0;URL=info_makejs.aspx"">")
            Response.End()
        End If

        rs = DBMS.Execute("select * from Asean_infojs order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        LngPage = AppFun.IsNull(Request("page"), 1)
        ' Pages are cut from the recordset by size. If SiteListnum were 20, page 3 would start at
        ' row 41.
        rs.Pagesize = AppConst.SiteListnum
        ' The eof test skips paging when the table is empty. Because LngPage is late bound, a page
        ' value of 0 is False and also leaves the cursor at the first row.
        If Not rs.eof AndAlso LngPage Then
            rs.absolutepage = LngPage
        End If
    End Sub

    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub


End Class
