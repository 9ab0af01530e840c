''' <summary>
''' Builds the admin navigation frame. Page_Load checks admin login and opens the ad-type recordset
''' into dr for the page markup. WriteScript then emits one collapsible menu block per enabled
''' channel that the logged-in role may manage. Menu visibility is decided by CheckPurview against
''' the role list stored in the AdminLogin cookie. The generate-HTML link either opens the channel's
''' own generator page or goes straight to Admin_MakeHtml's single-page url branch, depending on
''' MakeHtml.IsUsable.
''' </summary>
Public Class Admin_Admin_left
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Holds the recordset returned by DBMS.Execute in Page_Load, typed as Object and used
    ''' late-bound.
    ''' </summary>
    Protected dr As Object

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return ","
        End Get
    End Property

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An empty purview is passed here, so the check covers login only; per-channel rights are
        ' tested later by CheckPurview.
        AppFun.CheckAdminLogin("", True)
        dr = DBMS.Execute("select * from Asean_adtype order by id", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    ''' <summary>
    ''' Wraps the cookie's role list in commas and reports whether the lowercased purview occurs
    ''' after the leading comma. For example, role "News,Shop" becomes ",news,shop," and purview
    ''' "Shop" is found at index 6, returning True. A role of "all" allows everything, while a
    ''' missing role or an empty purview returns False. Matching is by raw substring, not by whole
    ''' comma-separated entries.
    ''' </summary>
    Public Function CheckPurview(ByVal strPurview As String) As Boolean
        Dim strRole As String = AppFun.GetCookie("AdminLogin", "A_Role")
        If AppFun.IsNull(strRole) Then
            Return False
        Else
            strRole = strRole.ToLower()
            If strRole = "all" Then
                Return True
            Else
                If String.IsNullOrEmpty(strPurview) Then
                    Return False
                Else
                    Return ("," & strRole & ",").IndexOf(strPurview.ToLower()) > 0
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Channels are read in descending ordernum, so higher numbers appear first in the menu.
    ''' </summary>
    Protected Sub WriteScript()
        Dim rs As Object
        rs = DBMS.Execute("select * from Asean_channel WHERE Isdisabled=0 order by ordernum desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not rs.EOF
            Dim channelDir, channelName, sortName, channelType, channelId As Object
            channelId = rs("id").Value
            channelName = Trim(rs("c_name").Value)
            sortName = Trim(rs("C_sortname").Value)
            channelDir = Trim(rs("C_dir").Value)
            channelType = rs("Channeltype").Value
            ' The channel directory serves as the purview name, so the role cookie must list
            ' directories such as a C_dir value.
            If CheckPurview(channelDir) Then
                Response.Write("<table cellpadding=0 cellspacing=0 width=167 align=center>" & vbCrLf)
                Response.Write("<tr>" & vbCrLf)
                ' The submenu cell starts hidden with display:none, and clicking the title calls
                ' Element.toggle on submenu plus the channel id. That id ties each title to its
                ' own block.
                Response.Write("<td height=28 class=menu_title onmouseover=this.className='menu_title2'; onmouseout=this.className='menu_title'; background='Images/Admin_left_05.gif' id=menuTitle" & channelId & " onClick=""new Element.toggle('submenu" & channelId & "')"" style='cursor:hand;'><span class=glow>" & channelName & "管理</span></td></tr><tr><td style='display:none' align='right' id='submenu" & channelId & "'><div class=sec_menu style='width:165'><table style='width:130' cellpadding='0' cellspacing='0' align='center'>" & vbCrLf)
                Response.Write("<tr>" & vbCrLf)
                Response.Write("<td style='height:20'><a href='Article_add.aspx?channelid=" & channelId & "' target='main'>添加" & sortName & "</a></td></tr>" & vbCrLf)
                Response.Write("<tr><td style='height:20'><a href='Article_Manage.aspx?channelid=" & channelId & "' target='main'>" & sortName & "管理</a> | <a href='Article_Manage.aspx?channelid=" & channelId & "&passed=0' target='main'>审核</a></td></tr>" & vbCrLf)
                Response.Write("<tr><td style='height:20'><a href='Article_bigclassadd.aspx?channelid=" & channelId & "' target='main'>添加" & sortName & "栏目</a> | <a href='Article_classmanage.aspx?channelid=" & channelId & "' target='main'>管理</a></td></tr>" & vbCrLf)
                Response.Write("<tr><td style='height:20'><a href='Article_Recyclebin.aspx?channelid=" & channelId & "' target='main'>" & sortName & "回收站管理</a></td></tr>" & vbCrLf)
                Response.Write("<tr><td style='height:20'><a href='Admin_PageTags_Add.aspx?channel=" & channelType & "' target='main'>" & sortName & "JS调用管理</a></td></tr>" & vbCrLf)
                Response.Write("<tr><td style='height:20'><a href='Article_uploadfile.aspx?channelid=" & channelId & "&uploadDir=uploadFiles' target='main'>上传文件管理</a> | <a href='Article_uploadfile.aspx?channelid=" & channelId & "&Action=Clear' target='main'>清理</a></td></tr>" & vbCrLf)
                ' When MakeHtml is not usable, the link uses the url/to form, which Admin_MakeHtml
                ' handles by queuing that single page.
                If MakeHtml.IsUsable Then
                    Response.Write("<tr><td style='height:20'><a href='Article_MakeHtml.aspx?channelid=" & channelId & "' target='main'>生成" & channelName & "</a></td></tr>" & vbCrLf)
                Else
                    Response.Write("<tr><td style='height:20'><a href='Admin_MakeHtml.aspx?url=" & channelDir & "/index.aspx&to=" & channelDir & "/index.html' target='main'>生成" & channelName & "</a></td></tr>" & vbCrLf)
                End If
                Response.Write("</table></div><div  style='width:158'><table style='width:130' cellpadding='0' cellspacing='0' align='center'><tr><td style='height:20'></td></tr></table></div></td></tr></table>" & vbCrLf)
            End If
            rs.MoveNext()
        Loop
        rs = Nothing
    End Sub
End Class
