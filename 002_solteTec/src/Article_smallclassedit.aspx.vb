' Looks up the channel named by channelid to get its directory, display name and type, and builds
' the per-type small-class table name from that type. When the form is posted with Send equal to
' "ok", the row matching the query-string ID gets new name, nav and content values, and an alert
' is shown that points back to the class management page. The same row is then opened read-only
' into eRs for the page markup, and Page_Loaded closes it and the connection.
Imports ADODB
Imports System
Imports System.Web
Imports System.Web.UI.WebControls

Public Class Admin_Article_Smallclassedit : Inherits AdminPurviewPage

    Protected eRs, channel_dir, Channeltype
    Protected C_sortname, channelid, tableName

    ''' <summary>
    ''' The permission level is the channel directory, which holds a value only after Page_Load has
    ''' read the channel row.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        channelid = Val(IsNull(Request("channelid"), 0))
        Dim rs, ID, Smallname, Content, Bigclassid, nav

        rs = DBMS.Execute("select C_dir,C_sortname,Channeltype from Asean_channel where id=" & channelid & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If rs.EOF Then
            rs.Close() : rs = Nothing
            ShowErrorMessage("无效的频道参数！")
        End If
        channel_dir = rs("c_dir").Value
        Channeltype = LCase(rs("Channeltype").Value)
        C_sortname = rs("C_sortname").Value
        ' Channeltype is lowercased first, so a type of "Article" gives the table
        ' "Asean_articlesmlclass".
        tableName = "Asean_" & Channeltype & "smlclass"
        rs.Close()
        rs = Nothing

        ID = Val(IsNull(Request.QueryString("ID"), 0))
        ' A missing or non-numeric ID becomes 0 through Val and is rejected before any table
        ' access.
        If ID = 0 Then ShowErrorMessage("ＩＤ不合法！|")
        If Request.Form("Send") = "ok" Then
            Bigclassid = Request("Bigclassid")
            Smallname = Request.Form("Smallname")
            nav = Request.Form("nav")
            Content = Request.Form("Content")

            rs = DBMS.Execute("select * from " & tableName & " where id=" & ID, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            rs("Smallname").Value = Smallname
            rs("nav").Value = nav
            rs("Content").Value = Content
            ' Only article-type channels store the owning channel id on the small-class row.
            If Channeltype = "article" Then
                rs("Channelid").Value = channelid
            End If
            rs.update()
            rs.close()
            rs = Nothing

            ShowAlertMessage("记录修改成功！", "Article_classmanage.aspx?channelid=" & channelid, True)
        End If

        ' eRs stays open for the markup to read, and Page_Loaded closes it.
        eRs = DBMS.Execute("Select * from " & tableName & " where id=" & ID, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If eRs.eof Then ShowErrorMessage("没有找到相应的记录！|")
    End Sub
    Protected Sub Page_Loaded()
        eRs.close()
        eRs = Nothing
        DBMS.Close()
    End Sub

End Class
