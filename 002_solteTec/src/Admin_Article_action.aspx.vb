' Handles admin actions on the articles of one channel. Page_Load reads the channel row named by
' the channelid request value, builds the article table name from its type, then runs one handler
' picked by the action query value. Batch handlers split a comma list of ids from the posted form
' and run one statement per id. Flag handlers set or clear one column on a single row whose id
' comes from the query string, then redirect. Class handlers work on tables whose names extend the
' article table name, so every handler depends on the fields Page_Load fills first.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI.HtmlControls
Imports System.Data.Common

Public Class Admin_Article_action
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Untyped, so Object; filled once per request in Page_Load and read by every action handler
    ''' below.
    ''' </summary>
    Protected channelid, channel_dir, Channeltype, C_sortname, tableName
    ''' <summary>
    ''' Returns the channel directory, which stays Nothing until Page_Load has read the channel row.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Converted with CLng in the query below, so a non-numeric value fails there before any
        ' action runs.
        channelid = AppFun.IsNull(Request("channelid"), 0)       '父频道ID 
        Dim Channel As Object = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & CLng(channelid) & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        channel_dir = Channel("c_dir").Value        '频道目录
        Channeltype = Channel("Channeltype").Value  '父频道类型 
        C_sortname = Channel("C_sortname").Value    '父频道名称
        ' For example, a Channeltype of "news" gives the table Asean_news, and the class handlers
        ' then use Asean_newsbigclass and Asean_newssmlclass.
        tableName = "Asean_" & Channeltype  '表名
        Channel.close()
        Channel = Nothing
        Dim action As Object = Request.QueryString("action")
        ' An action value that matches no case runs nothing and writes no response of its own.
        Select Case action
               ''新闻管理 发布,修改分类 
            Case "del" : DelNews()
            Case "B_edit" : B_edit()
            Case "passed" : Passed()
            Case "backdel" : backdel()
            Case "TotallyDel" : TotallyDel()
            Case "toutiao" : toutiao()
            Case "binpai" : binpai()
            Case "tuijian" : tuijian()
            Case "Guding" : Guding()
            Case "Ctoutiao" : Ctoutiao()
            Case "Cbinpai" : Cbinpai()
            Case "Ctuijian" : Ctuijian()
            Case "CGuding" : CGuding()
            Case "B_del" : B_del()
            Case "B_add" : B_add()
            Case "S_del" : S_del()
        End Select
    End Sub
    ''' <summary>
    ''' Removes rows outright, unlike DelNews, which only marks them. With no error handler here, a
    ''' non-numeric id stops the loop, and rows deleted before it stay deleted.
    ''' </summary>
    Sub TotallyDel()
        Dim id As Object = Request.Form("id")
        Dim deli, i
        If AppFun.IsNull(id) Then
            AppFun.ShowAlertMessage("未选中任何新闻！")
        Else
            deli = Split(id, ",")
            For i = 0 To UBound(deli)
                DBMS.ExecNonQuery("Delete From " & tableName & " where id=" & CLng(deli(i)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Next
            ' The count is the number of comma pieces, so "3,7,9" reports 3 even if some ids match
            ' no row.
            AppFun.ShowAlertMessage("撤底删除了 (" & UBound(deli) + 1 & ")篇 " & C_sortname & "！", "Article_Manage.aspx?channelid=" & channelid, True)
        End If
    End Sub
    Sub backdel()
        ' Errors do not stop the loop, so a bad id is skipped and the later ids are still
        ' processed; the error is checked only once, after the loop.
        On Error Resume Next
        Dim id As Object = Request.Form("id")
        Dim deli_back, k
        If AppFun.IsNull(id) Then
            AppFun.ShowAlertMessage("未选中任何新闻！")
        Else
            deli_back = Split(id, ",")
            For k = 0 To UBound(deli_back)
                ' Clearing Deled brings back rows that DelNews put in the recycle bin.
                DBMS.ExecNonQuery("update " & tableName & " set Deled=0 where id=" & CLng(deli_back(k)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Next
            If Err.Number <> 0 Then
                AppFun.ShowErrorMessage("救回新闻时产生了错误！|")
                Err.Clear()
            End If
            ' Runs even when the error message above was shown, and counts every piece, whether it
            ' succeeded or failed.
            AppFun.ShowAlertMessage("共救回了 (" & UBound(deli_back) + 1 & ")篇 " & C_sortname & "！", "Article_Manage.aspx?channelid=" & channelid, True)
        End If
    End Sub
    Sub DelNews()
        ' Soft delete: sets Deled=1 for each posted id so backdel can restore the rows later;
        ' errors are handled as in backdel.
        On Error Resume Next
        Dim id As Object = Request.Form("id")
        Dim deli, j
        deli = Split(id, ",")
        For j = 0 To UBound(deli)
            DBMS.ExecNonQuery("update " & tableName & " set Deled=1 where id=" & CLng(deli(j)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        If Err.Number <> 0 Then
            AppFun.ShowErrorMessage("新闻放入［新闻回收站时产生了错误！］|")
            Err.Clear()
        End If
        AppFun.ShowAlertMessage("共有 (" & UBound(deli) + 1 & ")篇 " & C_sortname & "放入回收站！", "Article_Manage.aspx?channelid=" & channelid, True)
    End Sub
    Sub Passed()
        ' Marks each posted id as approved. Nothing in this page sets passed back to 0.
        On Error Resume Next
        Dim id As Object = Request.Form("id")
        Dim pass, i
        pass = Split(id, ",")
        For i = 0 To UBound(pass)
            DBMS.ExecNonQuery("update " & tableName & " set passed=1 where id=" & CLng(pass(i)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        If Err.Number <> 0 Then
            AppFun.ShowErrorMessage("审核" & C_sortname & "时发生了错误|")
            Err.Clear()
        End If
        AppFun.ShowAlertMessage("共有 (" & UBound(pass) + 1 & ")篇 " & C_sortname & "通过审核！", "Article_Manage.aspx?channelid=" & channelid, True)
    End Sub
    '------------------------------------------------------
    Sub binpai() '板块置顶 
        ' Each flag handler changes one row only, taken from the query string rather than the
        ' form, and returns to the article list.
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set binpai=1 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub Cbinpai() '板块取消置顶 
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set binpai=0 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub tuijian() '推荐 
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set tuijian=1 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub Ctuijian() '取消推荐 
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set tuijian=0 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub Guding() '固定
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set Guding=1 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub CGuding() '取消固定
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set Guding=0 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub toutiao() '头条 
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set toutiao=1 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    Sub Ctoutiao() '取消头条 
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        DBMS.ExecNonQuery("update " & tableName & " set toutiao=0 where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_Manage.aspx?channelid=" & channelid & "")
    End Sub
    ''' <summary>
    ''' Uses Request rather than Form, so the id may come from either the query string or the posted
    ''' form; the new name is written through an updatable recordset.
    ''' </summary>
    Sub B_edit()
        Dim ClassName As Object = Request.Form("ClassName")
        Dim ID = AppFun.IsNull(Request("id"), 0)
        ' A dynamic, pessimistically locked cursor is opened so the field can be written through
        ' the recordset and committed by update.
        Dim oRs As Object = DBMS.Execute("select * from " & tableName & "bigclass where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        oRs("ClassName").Value = ClassName
        oRs.update()
        oRs.close()
        oRs = Nothing
        AppFun.ShowAlertMessage("修改成功!", "Article_Manage.aspx?channelid=" & channelid, True)
    End Sub
    Sub B_del()
        ' Converted directly with CLng and no default, so a missing or non-numeric id fails before
        ' the delete.
        Dim ID As Object = CLng(Request.QueryString("id"))
        DBMS.ExecNonQuery("delete from " & tableName & "bigclass where id=" & ID, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' Class deletions return to the class management page, while the article actions return to
        ' Article_Manage.
        Response.Redirect("Article_classmanage.aspx?channelid=" & channelid & "")
    End Sub
    Sub B_add()
        ' The whole bigclass table is opened only to append a row through AddNew.
        Dim oRs As ADODB.Recordset = DBMS.Execute("select * from " & tableName & "bigclass", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        oRs.AddNew()
        oRs.Fields("ClassName").Value = Request.Form("ClassName")
        ' Errors are resumed only for the Channelid assignment. A failing Channelid assignment
        ' is discarded by Err.Clear, and the row is still saved without it.
        On Error Resume Next
        oRs.Fields("Channelid").Value = channelid
        Err.Clear()
        On Error GoTo 0
        ' Commits the appended row; errors raised here are no longer suppressed, because the
        ' handler was reset just above.
        oRs.Update()
        oRs.Close()
        oRs = Nothing
        AppFun.ShowAlertMessage("添加成功!", "Article_Manage.aspx?channelid=" & channelid, True)
    End Sub
    Sub S_del()
        Dim ID = AppFun.IsNull(Request.QueryString("id"), 0)
        ' Same pattern as B_del, but on the smlclass table, with the id passed through
        ' AppFun.IsNull before CLng.
        DBMS.ExecNonQuery("delete from " & tableName & "smlclass where id=" & CLng(ID), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Redirect("Article_classmanage.aspx?channelid=" & channelid & "")
    End Sub
    ''' <summary>
    ''' Closes the DBMS connection that every handler above uses.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
