Imports System
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Public Partial Class upload_imageShowload
    Inherits BasePage

    ''' <summary>
    ''' Runs on every request after the member check. On a first load, the script it writes copies
    ''' uploaded file names into the parent window's elements, whose ids arrive in the query string;
    ''' when those keys are absent, only an empty script block is written.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        '检查会员是否有权限查看本页,且本页不需要 CheckLogInfo() 检查
        CheckMemberLogin(0, True, True)

        ''''''''''''''''''''页面只加载一遍''''''''''''''''
        If Not Me.Page.IsPostBack Then

            '----------------------------------------------------------------------
            '只在第一次加载页面的时候执行某些工作。如：DBMS.Open()等
            Dim imgview, imgvalue, imgsmall, FileName, FileName_small As Object

            imgview = Request.QueryString("imgview")
            imgvalue = Request.QueryString("imgvalue")
            imgsmall = Request.QueryString("imgsmall")

            FileName = Request.QueryString("FileName")

            FileName_small = Request.QueryString("FileName_small")

            Dim str As Object
            ' 避免javascript提示框弹2次javascript: FileName.value='';有IE6&IE7&firefox&opera&Google测试
            str = "<script language=javascript>"
            ' The preview element is pointed at the thumbnail when one was named and falls back to
            ' the full-size file otherwise, both under ../upload/info/.
            If Not IsNull(imgview) Then
                If Not IsNull(FileName_small) Then
                    ' JavaScriptStringEncode escapes quotes and backslashes, so each query value
                    ' stays inside its single-quoted literal.
                    str = str & "parent['" & System.Web.HttpUtility.JavaScriptStringEncode(imgview) & "'].src='../upload/info/" & System.Web.HttpUtility.JavaScriptStringEncode(FileName_small) & "';"
                ElseIf Not IsNull(FileName) Then
                    str = str & "parent['" & System.Web.HttpUtility.JavaScriptStringEncode(imgview) & "'].src='../upload/info/" & System.Web.HttpUtility.JavaScriptStringEncode(FileName) & "';"
                End If
            End If

            ' Each element is filled only when both its id and its file name are present, so a
            ' missing pair adds nothing to the script.
            If Not IsNull(imgvalue) AndAlso Not IsNull(FileName) Then
                str = str & "parent['" & System.Web.HttpUtility.JavaScriptStringEncode(imgvalue) & "'].value='" & System.Web.HttpUtility.JavaScriptStringEncode(FileName) & "';"
            End If
            If Not IsNull(imgsmall) AndAlso Not IsNull(FileName_small) Then
                str = str & "parent['" & System.Web.HttpUtility.JavaScriptStringEncode(imgsmall) & "'].value='" & System.Web.HttpUtility.JavaScriptStringEncode(FileName_small) & "';"
            End If

            str = str & "</script>"
            Response.Write(str)
        End If

    End Sub

    Protected Sub Page_Loaded()
        '----------------------------------------------------------------------
        '只在加载整个页面结束的时候执行某些工作。如与 Page_Load(...) 成对出现的 DBMS.Close()

        DBMS.Close()
    End Sub


    ''' <summary>
    ''' Checks the extension, builds a timestamped name, confines it to upload/info, creates
    ''' folders, saves the file and an optional thumbnail, records the names, and then passes them
    ''' back in a query string.
    ''' </summary>
    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        If IsNull(file1.FileName) Then
            ShowAlertMessage("选点击浏览选择您要上传的图片！")
        Else
            Dim imgview, imgvalue, imgsmall, FileName As Object
            Dim strExt As String
            strExt = Path.GetExtension(file1.FileName).ToLower '获取上传的文件的扩展名/小写
            ' Appending a dot makes the match exact: ".png" becomes ".png." and is found, while
            ' ".jp" becomes ".jp." and ".jpeg" becomes ".jpeg.", and neither is found, so both are
            ' rejected.
            If strExt = "" OrElse InStr(".jpg.gif.png.", strExt & ".") <= 0 Then
                ShowAlertMessage("文件格式不正确！\n您只能上传扩展名为： .gif .jpg .png 的文件！")
                Return
            End If

            ' These ids are carried into the query string at the end, so Page_Load can use them on
            ' the following request.
            imgview = Request.QueryString("imgview") '显示的文本框id,第1步才有值，第2步没有值
            imgvalue = Request.QueryString("imgvalue") '图片实际名称的文本框id，第1步才有值，第2步没有值
            imgsmall = Request.QueryString("imgsmall") '小图名称的文本框id，第1步才有值，第2步没有值
            Dim subfolder As Object = Request.QueryString("subfolder") ' 存放图片的子目录名称,类似 "product/2007/02"

            Dim savefile As Object '保存图片的物理目录
            Dim savefile_small As Object 'DataGrid1表格时用于缩略小图片的文件名

            savefile = Server.MapPath("../upload/info/")
            Dim dt As DateTime = DateTime.Now()
            ' The name has the form yyyyMMddHHmmss-fff plus the extension, with milliseconds after
            ' the hyphen.
            FileName = dt.ToString("yyyyMMddHHmmss-fff") & strExt '一个新文件名,使用"年月日小时分钟秒-毫秒"作为文件名可有效防止文件名重复
            If Not IsNull(subfolder) Then FileName = subfolder & "/" & FileName
            ' With subfolder "product/a", the file becomes "product/a/<stamp>.jpg" and the
            ' thumbnail "small/product/a/<stamp>.jpg", so thumbnails mirror the subfolder tree
            ' under small.
            savefile_small = "small/" & FileName 'DataGrid1表格时用于缩略小图片的文件名

            ' A subfolder such as "../.." resolves outside upload/info and is refused before any
            ' folder is created or file written.
            If Not IsUnderFolder(CStr(savefile), Path.Combine(savefile, FileName)) OrElse Not IsUnderFolder(CStr(savefile), Path.Combine(savefile, savefile_small)) Then
                ShowAlertMessage("图片存放目录不正确！")
                Return
            End If

            Dim str As Object
            ' Both parent folders are created first, because a new subfolder may not exist yet;
            ' CreateDirectory also creates any missing intermediate levels.
            str = Path.GetDirectoryName(Path.Combine(savefile, savefile_small))
            If (Not System.IO.Directory.Exists(str)) Then
                System.IO.Directory.CreateDirectory(str)
            End If
            str = Path.GetDirectoryName(Path.Combine(savefile, FileName))
            If (Not System.IO.Directory.Exists(str)) Then
                System.IO.Directory.CreateDirectory(str)
            End If


            '保存原图
            file1.SaveAs(Path.Combine(savefile, FileName))
            '保存缩略小图，使用时用于缩略显示小图，下同
            If Not IsNull(imgsmall) Then
                ' The thumbnail is made only when an imgsmall id was given, yet savefile_small is
                ' still recorded and returned either way.
                CreateThumbnailImage(Path.Combine(savefile, FileName), Path.Combine(savefile, savefile_small), 100, 100, GetCompanyInfo("C_name", Nothing))
            End If

            ' 保存上传文件名到用户头像表，置空该用户在有效图片表中的所有内容
            '仅插入"图片名、小图名、大小"，其余字段的数值需默认为0，以符合sql语句对数值的要求
            SaveFilenameToUserPic(FileName, savefile_small, file1.FileContent.Length)

            ' The query string uses the keys that Page_Load reads: FileName and FileName_small
            ' here, plus the element ids.
            ShowAlertMessage("文件上传成功！", "?imgview=" & imgview & "&imgvalue=" & imgvalue & "&imgsmall=" & imgsmall & "&subfolder=" & subfolder & "&FileName=" & FileName & "&FileName_small=" & savefile_small, True)
        End If
    End Sub

    Private Shared Function IsUnderFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Dim root As String = Path.GetFullPath(baseFolder)
        ' The trailing separator stops a sibling folder with the same prefix, such as "info2",
        ' from passing the StartsWith test.
        If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then root &= Path.DirectorySeparatorChar
        ' Both paths are fully resolved, so ".." segments are collapsed before the
        ' case-insensitive ordinal prefix comparison.
        Return Path.GetFullPath(target).StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
