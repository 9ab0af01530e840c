' Admin page behind the "Infotj" purview that manages Asean_ihdpad rows, each holding five picture
' URLs, five link URLs, five captions and a remark. Page_Load branches on the action value: save
' validates the form and inserts a row, del removes one id, and delall removes a posted list of
' ids. After any of these branches, Rs is reopened on all rows, newest first, for the page to
' list, and Page_Loaded closes it together with the connection.
Imports System.Web.HttpServerUtility
Public Class Admin_Ad_hdp_add
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    ''' <summary>
    ''' Supplies the purview key that this override of AdminPurviewPage's property returns.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return ("Infotj")
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim beizhu, httpurl01, httpurl02, httpurl03, httpurl04, httpurl05, picurl01, picurl02, picurl03, picurl04, picurl05, shuomin01, shuomin02, shuomin03, shuomin04, shuomin05

        ' An absent or unknown action matches none of the branches, so the page only lists the
        ' rows.
        If Request("action") = "save" Then
            ' Each field is trimmed and stripped of single quotes, so a caption entered as "it's"
            ' is stored as "its".
            picurl01 = Replace(Trim(Request("picurl01")), "'", "")
            picurl02 = Replace(Trim(Request("picurl02")), "'", "")
            picurl03 = Replace(Trim(Request("picurl03")), "'", "")
            picurl04 = Replace(Trim(Request("picurl04")), "'", "")
            picurl05 = Replace(Trim(Request("picurl05")), "'", "")

            httpurl01 = Replace(Trim(Request("httpurl01")), "'", "")
            httpurl02 = Replace(Trim(Request("httpurl02")), "'", "")
            httpurl03 = Replace(Trim(Request("httpurl03")), "'", "")
            httpurl04 = Replace(Trim(Request("httpurl04")), "'", "")
            httpurl05 = Replace(Trim(Request("httpurl05")), "'", "")

            shuomin01 = Replace(Trim(Request("shuomin01")), "'", "")
            shuomin02 = Replace(Trim(Request("shuomin02")), "'", "")
            shuomin03 = Replace(Trim(Request("shuomin03")), "'", "")
            shuomin04 = Replace(Trim(Request("shuomin04")), "'", "")
            shuomin05 = Replace(Trim(Request("shuomin05")), "'", "")
            beizhu = Replace(Trim(Request("beizhu")), "'", "")


            ' Fields are checked in order: pictures 01 to 05, then links, then captions, then the
            ' remark. Only the first empty one is reported, with an alert that sends the browser
            ' back, and Response.End stops the request so no row is inserted.
            If picurl01 = "" Then
                Response.Write("<script>alert('请输入图片01');history.go(-1);</Script>")
                Response.End()
            ElseIf picurl02 = "" Then
                Response.Write("<script>alert('请输入图片02');history.go(-1);</Script>")
                Response.End()
            ElseIf picurl03 = "" Then
                Response.Write("<script>alert('请输入图片03');history.go(-1);</Script>")
                Response.End()
            ElseIf picurl04 = "" Then
                Response.Write("<script>alert('请输入图片04');history.go(-1);</Script>")
                Response.End()
            ElseIf picurl05 = "" Then
                Response.Write("<script>alert('请输入图片05');history.go(-1);</Script>")
                Response.End()
            ElseIf httpurl01 = "" Then
                Response.Write("<script>alert('请输入图片01链接地址');history.go(-1);</Script>")
                Response.End()
            ElseIf httpurl02 = "" Then
                Response.Write("<script>alert('请输入图片02链接地址');history.go(-1);</Script>")
                Response.End()
            ElseIf httpurl03 = "" Then
                Response.Write("<script>alert('请输入图片03链接地址');history.go(-1);</Script>")
                Response.End()
            ElseIf httpurl04 = "" Then
                Response.Write("<script>alert('请输入图片04链接地址');history.go(-1);</Script>")
                Response.End()
            ElseIf httpurl05 = "" Then
                Response.Write("<script>alert('请输入图片05链接地址');history.go(-1);</Script>")
                Response.End()
            ElseIf shuomin01 = "" Then
                Response.Write("<script>alert('请输入图片01的文字说明');history.go(-1);</Script>")
                Response.End()
            ElseIf shuomin02 = "" Then
                Response.Write("<script>alert('请输入图片02的文字说明');history.go(-1);</Script>")
                Response.End()
            ElseIf shuomin03 = "" Then
                Response.Write("<script>alert('请输入图片03的文字说明');history.go(-1);</Script>")
                Response.End()
            ElseIf shuomin04 = "" Then
                Response.Write("<script>alert('请输入图片04的文字说明');history.go(-1);</Script>")
                Response.End()
            ElseIf shuomin05 = "" Then
                Response.Write("<script>alert('请输入图片05的文字说明');history.go(-1);</Script>")
                Response.End()
            ElseIf beizhu = "" Then
                Response.Write("<script>alert('备注必须填写，你可以填写如" & ChrW(&H201C) & "B2B首页" & ChrW(&H201D) & "等');history.go(-1);</Script>")
                Response.End()
            End If


            ' The recordset is opened with optimistic locking so that it can be updated, and
            ' AddNew followed by Update inserts the new row through it rather than through an
            ' INSERT statement.
            Rs = dbms.Execute("select * from Asean_ihdpad", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Rs.AddNew()

            Rs.Fields("picurl01").Value = picurl01
            Rs.Fields("picurl02").Value = picurl02
            Rs.Fields("picurl03").Value = picurl03
            Rs.Fields("picurl04").Value = picurl04
            Rs.Fields("picurl05").Value = picurl05
            Rs.Fields("httpurl01").Value = httpurl01
            Rs.Fields("httpurl02").Value = httpurl02
            Rs.Fields("httpurl03").Value = httpurl03
            Rs.Fields("httpurl04").Value = httpurl04
            Rs.Fields("httpurl05").Value = httpurl05
            Rs.Fields("shuomin01").Value = shuomin01
            Rs.Fields("shuomin02").Value = shuomin02
            Rs.Fields("shuomin03").Value = shuomin03
            Rs.Fields("shuomin04").Value = shuomin04
            Rs.Fields("shuomin05").Value = shuomin05
            Rs.Fields("beizhu").Value = beizhu
            Rs.Update()
            Rs.Close()
            Rs = Nothing

        ElseIf Request("action") = "del" Then
            ' Val reduces the id to its leading number, so a non-numeric id such as "abc" deletes
            ' where id=0.
            dbms.ExecNonQuery("Delete From Asean_ihdpad Where id=" & Val(AppFun.IsNull(Request("id"), 0)) & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ElseIf Request("action") = "delall" Then
            ' The posted ids arrive as a comma-separated list such as ",3, x,12,". Its outer
            ' commas are stripped and only the parts that parse as Long are kept, which gives
            ' "3,12".
            Dim strDeleteID = AppFun.IsNull(Request.Form("id"), "").Trim
            Dim ids = strDeleteID.Trim(",")
            Dim idList As New List(Of String)
            For Each idPart As String In CStr(ids).Split(","c)
                Dim idValue As Long
                If Long.TryParse(idPart.Trim(), idValue) Then idList.Add(idValue.ToString())
            Next
            ids = String.Join(",", idList)
            ' When no part parses, ids is empty and no delete runs.
            If AppFun.NotNull(ids) Then
                dbms.ExecNonQuery("Delete From Asean_ihdpad Where id IN (" & ids & ")", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            End If
        End If

        ' Runs after every action branch and also when no action is given, so Rs is open for the
        ' listing and for Page_Loaded to close.
        Rs = dbms.Execute("select * from Asean_ihdpad order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

    End Sub

    ''' <summary>
    ''' Closes the listing recordset before the shared connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        dbms.Close()
    End Sub
End Class
