' Edits one Asean_infojs row chosen by the id request value. On a save action Page_Load cleans the
' posted fields, sets empty numeric ones to 0, and stops with a script alert when a required value
' is missing. Then it writes the fields into the row through an updatable recordset. Any request
' reaching the end reopens the row read-only into rs3, which Page_Loaded closes.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports ADODB

Public Class Admin_info_editjs
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Holds the row being edited. Page_Load opens it last and Page_Loaded closes it.
    ''' </summary>
    Protected rs3
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            PurviewLevel = "Info"
        End Get
    End Property
    
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Val(id) turns this into a number, so "12x" selects row 12 and an empty id selects row 0.
        Dim id = Request("id")
        If Request("action") = "save" Then
            Dim Title, smlclassid, bigclassid, Strtype, pictype, view, rs, Num, Hnum, Text, showstrtype, tuijian, hot
            ' Apostrophes are removed, not escaped, so the title "Bob's list" is stored as "Bobs
            ' list".
            Title = Replace(Trim(Request("Title")), "'", "")
            
            bigclassid = Replace(Trim(Request("bigclassid")), "'", "")
          
            ' Class ids, types, tuijian and hot fall back to 0 when empty, but view gets no
            ' default.
            If AppFun.IsNull(bigclassid) = True Then
                bigclassid = 0
            End If
            smlclassid = Replace(Trim(Request("smlclassid")), "'", "")
           
            If AppFun.IsNull(smlclassid) = True Then
                smlclassid = 0
            End If
            Strtype = Replace(Trim(Request("Strtype")), "'", "")
            
           
            If AppFun.IsNull(Strtype) = True Then
                Strtype = 0
            End If
            pictype = Replace(Trim(Request("pictype")), "'", "")
           
           
            If AppFun.IsNull(pictype) = True Then
                pictype = 0
            End If
             showstrtype = Replace(Trim(Request("showstrtype")), "'", "")
           
            If AppFun.IsNull(showstrtype) = True Then
                showstrtype = 0
            End If
            view = Replace(Trim(Request("view")), "'", "")
            tuijian = Replace(Trim(Request("tuijian")), "'", "")
             
            If AppFun.IsNull(tuijian) = True Then
                tuijian = 0
            End If
            hot = Replace(Trim(Request("hot")), "'", "")
            
            If AppFun.IsNull(hot) = True Then
                hot = 0
            End If
            Num = Replace(Trim(Request("Num")), "'", "")
            Hnum = Replace(Trim(Request("Hnum")), "'", "")
           
            Text = Replace(Trim(Request("Text")), "'", "")
            ' A missing required value writes an alert script and ends the response, so later
            ' checks and the save never run.
            If AppFun.IsNull(Title) Then Response.Write("<script>alert('请输入JS名称');history.go(-1);</Script>") : Response.End()
            If AppFun.IsNull(Num) Then Response.Write("<script>alert('请输入调用条数');history.go(-1);</Script>") : Response.End()
            If AppFun.IsNull(Hnum) Then Response.Write("<script>alert('请输入显示列数？');history.go(-1);</Script>") : Response.End()
            If AppFun.IsNull(Text) Then Response.Write("<script>alert('请输入显示字数？');history.go(-1);</Script>") : Response.End()
           
            ' Optimistic locking lets the field assignments be written back by rs.update.
            rs = DBMS.Execute("select * from Asean_infojs where id=" & Val(id), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If Title <> "" Then
                rs("Title").Value = Title
                rs("bigclassid").Value = bigclassid
                rs("smlclassid").Value = smlclassid
                rs("pictype").Value = pictype
                rs("Strtype").Value = Strtype
                rs("showstrtype").Value = showstrtype
                rs("tuijian").Value = tuijian
                rs("hot").Value = hot
                rs("view").Value = view
                rs("Num").Value = Num
                rs("Hnum").Value = Hnum
                rs("Text").Value = Text
               
                rs.update()
            End If
            rs.Close()
            rs = Nothing
           
    AppFun.ShowAlertMessage("JS修改成功！点击返回", "info_makejs.aspx", True)
        End If
        rs3 = DBMS.Execute("select * from Asean_infojs where id=" & Val(id), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        
       

    End Sub
       ''' <summary>
       ''' Closes rs3 and the connection, and expects Page_Load to have opened rs3.
       ''' </summary>
       Protected Sub Page_Loaded()
        rs3.Close()
        rs3 = Nothing
        DBMS.Close()
        End Sub
End Class
