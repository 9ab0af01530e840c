Imports ADODB
Public Class Include_load
    Inherits BasePage

    Protected WithEvents file1 As System.Web.UI.WebControls.FileUpload
    Protected WithEvents Submit As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Access is allowed when the member login check passes or the AdminLogin cookie holds an
    ''' A_userid; otherwise a notice is written and the response ends.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If AppFun.CheckMemberLogin(0, False, False) OrElse AppFun.IsNull(AppFun.GetCookie("AdminLogin", "A_userid")) = False Then
        Else
            Response.Write("<br><p align=""center""><font color=""red"">对不起，为了系统安全，不允许直接输入地址访问本系统的后台管理页面。</font></p>")
            Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Validates the posted type and size, picks the folder and file name, saves the file, fills
    ''' fields in the opener window through script and adds a row to Asean_otherpicture.
    ''' </summary>
    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Submit.Click
        If AppFun.IsNull(file1.FileName) Then
            AppFun.ShowAlertMessage("选点击浏览选择您要上传的图片！")
        Else
            Dim rs As Recordset
            Dim filePath, fileName, filelx, folder As Object
            Dim ext As String
            Dim xmgddN As Single
            Dim nowtime As Date
            filelx = LCase(Request.Form("filelx"))
            ext = System.IO.Path.GetExtension(file1.FileName).Trim("."c).ToLower()
            ' filelx must be swf, jpg or all; each Response.End stops the request, so later steps
            ' run only for accepted input.
            If filelx <> "swf" And filelx <> "jpg" And filelx <> "all" Then
                Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">该文件类型不能上传！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                Response.End()
            End If
            If filelx = "swf" Then
                If ext <> "swf" Then
                    Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">只能上传swf格式的Flash文件！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                    Response.End()
                End If
            ElseIf filelx = "jpg" Then
                ' The jpg type accepts gif, jpg and png extensions, and all accepts those plus
                ' swf.
                If ext <> "gif" And ext <> "jpg" And ext <> "png" Then
                    Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">只能上传jpg、gif、png格式的图片！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                    Response.End()
                End If
            ElseIf filelx = "all" Then
                If ext <> "gif" And ext <> "jpg" And ext <> "png" And ext <> "swf" Then
                    Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">只能上传jpg、gif、png、swf格式的图片！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                    Response.End()
                End If

            End If
            ' The limits are byte counts, 1024*6144 for swf and 1024*200 for jpg; the all type
            ' gets no size check here.
            If filelx = "swf" AndAlso file1.FileContent.Length > 1024 * 6144 Then
                Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">最大只能上传 3M 的Flash文件！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                Response.End()
            ElseIf filelx = "jpg" AndAlso file1.FileContent.Length > 1024 * 200 Then
                Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">最大只能上传 100K 的图片文件！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                Response.End()
            End If

            filePath = Request.Form("filePath")
            ' Any filePath containing ".." is rejected before Server.MapPath turns it into a
            ' physical folder.
            If CStr(filePath).Contains("..") Then
                Response.Write("<span style=""font-family: 宋体; font-size: 9pt"">上传路径不正确！　[ <a href=# onclick=history.go(-1)>重新上传</a> ]</span>")
                Response.End()
            End If
            folder = Server.MapPath(filePath)
            fileName = Request.QueryString("FileName")
            ' A supplied FileName is cut down to its last path segment, and later it is given the
            ' uploaded file's extension.
            If AppFun.IsNull(fileName) = False Then
                fileName = System.IO.Path.GetFileName(CStr(fileName))
            End If
            ' With no name supplied, the name is a timestamp plus a four-digit random number, e.g.
            ' Rnd()=0.0421 gives 421, formatted as 0421, so the name ends in -fff0421.jpg; hh is
            ' the 12-hour clock.
            If AppFun.IsNull(fileName) Then
                Randomize()
                nowtime = Now()
                Dim tmp1 As String = nowtime.ToString("yyyyMMdd-hhmmss-fff")
                xmgddN = Int((Rnd() * 10000))
                fileName = tmp1 & xmgddN.ToString("0000") & "." & ext
            Else
                fileName = System.IO.Path.ChangeExtension(fileName, ext)
            End If

            ' The folder is created when missing so that SaveAs has a destination.
            If System.IO.Directory.Exists(folder) = False Then
                System.IO.Directory.CreateDirectory(folder)
            End If
            file1.SaveAs((System.IO.Path.Combine(CStr(folder), CStr(fileName))))

            If filelx = "swf" Then
                ' For swf files the opener's size field gets the size in whole kilobytes, rounded
                ' down, e.g. 5000 bytes gives Int(4.88) = 4 K.
                Response.Write("<script>window.opener.document['" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Form("FormName")) & "'].size.value='" & Int(file1.FileContent.Length / 1024) & " K'</script>")
            End If
            ' FormName, EditName and the file name pass through JavaScriptStringEncode so that
            ' each stays inside its quoted script string.
            Response.Write("<script>window.opener.document['" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Form("FormName")) & "']['" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Form("EditName")) & "'].value='" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(fileName)) & "'</script>")

            ' A keyset cursor with optimistic locking allows the AddNew and Update below to insert
            ' one row.
            rs = DBMS.Execute("select * from Asean_otherpicture", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            rs.AddNew()
            ' P_filename stores the virtual folder joined with the name, and P_filename_small
            ' stores only the name.
            rs.Fields("P_filename").Value = System.IO.Path.Combine(CStr(filePath), CStr(fileName))      '文件名
            rs.Fields("P_filetime").Value = Now()                            '添加日期
            rs.Fields("P_userid").Value = AppConst.CookieUserID            '用户名
            rs.Fields("P_FileSize").Value = file1.FileContent.Length       '文件大小
            rs.Fields("P_filename_small").Value = fileName
            rs.Fields("P_uptype").Value = 0                          '上传类型
            rs.Update()
            rs.Close()
            rs = Nothing
            ' When imgname is posted, the opener's image of that name gets the new file's path as
            ' its src.
            If Request.Form("imgname") <> "" Then
                Response.Write("<script>window.opener.document['" & System.Web.HttpUtility.JavaScriptStringEncode(Request.Form("imgname")) & "'].src='" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(filePath) & "/" & CStr(fileName)) & "'</script>")
            End If
            ' The alert is written last, after which the script closes the upload window.
            Response.Write("<script language=""javascript"">window.alert(""上传成功，请不要修改文本框中的地址!"");window.close();</script>")

        End If

    End Sub


End Class
