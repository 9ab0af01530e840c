' Acts on Asean_Iinfo according to the action request value: save inserts a row, del removes one
' id, delall removes a posted list of ids, and any other value changes nothing. Whatever the
' action, Page_Load then loads every row newest first into the Rs field, sized to SiteListnum rows
' per page and positioned at the requested page. Page_Loaded closes it before DBMS.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports solteTec.AppConfig
Imports solteTec.DBUtility
Public Class Admin_Ad_info_tuijian
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Infotj"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Select Case Request("action")
            Case "save"
                Dim i_title, i_turl, i_ontop, i_comment, i_color, i_datatime
                ' Each value is trimmed and has every single quote removed; i_datatime is read
                ' this way, but the insert stores DateTime.Now instead.
                i_title = Replace(Trim(Request("i_title")), "'", "")
                i_turl = Replace(Trim(Request("i_turl")), "'", "")
                i_ontop = Replace(Trim(Request("i_ontop")), "'", "")
                i_comment = Replace(Trim(Request("i_comment")), "'", "")
                i_color = Replace(Trim(Request("i_color")), "'", "")
                i_datatime = Replace(Trim(Request("i_datatime")), "'", "")
                ' Title, link and ontop are required; an empty one writes a script that alerts and
                ' steps back in history, and Response.End stops before the insert.
                If i_title = "" Then
                    Response.Write("<script>alert('请输入推荐信息标题');history.go(-1);</Script>")
                    Response.End
                ElseIf i_turl = "" Then
                    Response.Write("<script>alert('请输入推荐信息链接');history.go(-1);</Script>")
                    Response.End
                ElseIF i_ontop = "" Then
                    Response.Write("<script>alert('是否推荐？');history.go(-1);</Script>")
                    Response.End
                End If
                Rs = DBMS.Execute("select * from Asean_Iinfo", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                Rs.AddNew
                Rs.Fields("i_title").value = i_title
                Rs.Fields("i_turl").value = i_turl
                Rs.Fields("i_ontop").value = i_ontop
                Rs.Fields("i_comment").value = i_comment
                Rs.Fields("i_color").value = i_color
                Rs.Fields("i_datatime").value = DateTime.Now
                Rs.Update
                Rs.Close
                Rs = Nothing
            Case "del"
                DBMS.ExecNonQuery("Delete From Asean_Iinfo Where id=" & CInt(IsNull(Me.Request("id"), 0)) & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Case "delall"
                Dim ids
                ' Surrounding commas are trimmed, so a posted ",3,5," becomes "3,5"; the pattern
                ' then accepts "3, 5" but rejects "3,,5" or "3,a", and a rejected list deletes
                ' nothing.
                ids = IsNull(Me.Request.Form("id"), "").Trim().Trim(","c)
                if NotNull(ids) AndAlso Regex.IsMatch(CStr(ids), "^\d+(\s*,\s*\d+)*$") Then
                    DBMS.ExecNonQuery("Delete From Asean_Iinfo Where id IN (" & ids & ")", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                End if
        End Select
        Rs = DBMS.Execute("select * from Asean_Iinfo order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rs.PageSize = SiteListnum
        ' AbsolutePage is set only when rows exist, since an empty recordset has no page to move
        ' to.
        if not Rs.EOF then
            Rs.AbsolutePage =CInt(IsNull(Me.Request("page"), 1))
        end if
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close
        Rs = Nothing

        DBMS.Close
    End Sub
End Class
