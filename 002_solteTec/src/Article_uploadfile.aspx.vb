' Resolves the channel from channelid and, when action is del, deletes the requested files before
' building the listing. The listing shows the channel's UploadFiles folder twenty files per page.
' For each listed file it counts content rows whose Photo equals the file name or whose Content
' contains it. That result goes into isUsed at the same index the file has in theFolder, so
' showFileImage and GetFileTypeName take one index for both arrays. fileCount and allSizeCount
' cover the whole folder, while pageSizeCount covers only the current page.
Imports ADODB
Imports System.IO
Imports System.Collections
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Admin_Article_uploadfile : Inherits AdminPurviewPage

    Protected channel_dir, Channeltype, channelid
    Protected C_name
    ''' <summary>
    ''' Holds only the current page's files, at indexes 0 to at most 19.
    ''' </summary>
    Protected theFolder() As System.IO.FileInfo ' 所有文件 
    ''' <summary>
    ''' Parallel to theFolder: isUsed(i) tells whether theFolder(i) is referenced by any content
    ''' row.
    ''' </summary>
    Protected isUsed() As Boolean
    Protected UploadDir As String
    ''' <summary>
    ''' All three are Long; the two size counts are sums of file lengths in bytes.
    ''' </summary>
    Protected fileCount, allSizeCount, pageSizeCount As Long

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return channel_dir
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        channelid = Val(IsNull(Request("channelid"), 0))

        Dim rs = DBMS.Execute("select C_name,C_dir,Channeltype from Asean_channel where id=" & channelid & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        channel_dir = rs("c_dir").Value
        Channeltype = LCase(rs("Channeltype").Value)
        C_name = rs("C_name").Value

        Dim Temp_dir = rs("C_dir").Value
        rs.Close()
        rs = Nothing

        ' Deleting first means the listing below no longer shows the removed files.
        If Request("action") = "del" Then Del()

        Dim UpFilePath = "/" & channel_dir & "/UploadFiles/"
        ' UploadDir is the URL prefix used for links, while UpFilePath is then mapped to a disk
        ' path.
        UploadDir = SiteUrl & UpFilePath

        UpFilePath = MapPath(UpFilePath)
        If Not System.IO.Directory.Exists(UpFilePath) Then
            ' With no folder, the page renders with theFolder left Nothing and all counts zero.
            Return
        End If
        Dim diy As DirectoryInfo
        diy = New DirectoryInfo(UpFilePath) ' 实例化DirectoryInfo类 
        Dim fileAry() As System.IO.FileInfo
        fileAry = diy.GetFiles
        fileCount = fileAry.Length
        Dim FileAL As New ArrayList ' 声明ArrayList
        ' Zero-based start index of the page, with page defaulting to 1; for example, page 3 gives
        ' (3 - 1) * 20 = 40, which covers files 40 to 59.
        Dim n = (IsNull(Request("page"), 1) - 1) * 20
        ' The {0} placeholders receive the file name that is passed to ExecScalar along with the
        ' SQL.
        Dim sql = "SELECT COUNT(1) FROM Asean_" & Channeltype & " WHERE (Photo='{0}' OR Content LIKE '%{0}%')"
        ' For article channels, only rows belonging to this channel count as uses.
        If Channeltype = "article" Then sql &= " AND Channelid=" & channelid
        For Each f As System.IO.FileInfo In fileAry
            allSizeCount += f.Length
        Next

        ' Gives 21 slots, and only the first 20 are filled.
        ReDim isUsed(20)
        For i As Integer = 0 To 19
            ' Stops early on the last page; with 45 files on page 3, n is 40, so five files are
            ' listed and the loop exits at i = 5.
            If i + n >= fileAry.Length Then
                Exit For
            End If
            FileAL.Add(fileAry(n + i))
            isUsed(i) = IsTrue(DBMS.ExecScalar(sql, fileAry(n + i).Name))
            pageSizeCount += fileAry(n + i).Length
        Next
        theFolder = FileAL.ToArray(GetType(System.IO.FileInfo)) ' 将Arraylist转换为数组 

    End Sub

    Sub Del()
        ' FileName can be a comma-separated list from the query string, or from the form if the
        ' query string has none.
        Dim delfile_var As String = Request.QueryString("FileName")
        If IsNull(delfile_var) Then
            delfile_var = Request.Form("FileName")
        End If
        If IsNull(delfile_var) Then
            ShowAlertMessage("未选中任何文件！")
        Else

            Dim SavePath = "/" & channel_dir & "/UploadFiles/"
            Dim tmppath = MapPath(SavePath)
            Dim basePath As String = Path.GetFullPath(tmppath)
            ' The trailing separator stops a sibling folder such as "UploadFiles2" from passing
            ' the prefix check below.
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath &= Path.DirectorySeparatorChar
            End If

            Dim DelFiles(), delfile As String
            Dim i = 0
            DelFiles = delfile_var.Split(",")
            For Each delfile In DelFiles
                If IsNull(delfile) Then
                    Continue For
                End If
                Dim targetPath As String = Path.GetFullPath(Path.Combine(tmppath, delfile))
                ' A name that resolves outside the upload folder, for example one containing "..",
                ' is skipped and not counted.
                If Not targetPath.StartsWith(basePath, System.StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                File.Delete(targetPath)
                ' Every name that passed the folder check is counted, including one with no
                ' matching file, since File.Delete raises no error for a missing file.
                i += 1
            Next
            ShowAlertMessage("共有 " & i & " 个文件删除成功！")
        End If
    End Sub

    ''' <summary>
    ''' Writes a link plus a 140 by 100 preview: images show themselves, and other types show an
    ''' icon. An unused file gets border 2 and a tooltip, except rar, zip and exe, which always get
    ''' border 0.
    ''' </summary>
    Sub showFileImage(ByVal i As Integer)
        ' Extension includes the leading dot, so ".JPG" becomes "jpg" here.
        Dim ftype = theFolder(i).Extension.Trim(".").ToLower()
        Response.Write("<a href='" & UploadDir & theFolder(i).Name & "' target='_blank'>")
        Select Case ftype
            Case "jpg", "gif", "bmp", "png"
                If isUsed(i) Then
                    Response.Write("<img src='" & UploadDir & theFolder(i).Name & "' width='140' height='100' border='0'></a>")
                Else
                    Response.Write("<img src='" & UploadDir & theFolder(i).Name & "' width='140' height='100' border='2' Title='无用的上传文件'></a>")
                End If
            Case "swf"
                If isUsed(i) Then
                    Response.Write("<img src='images/filetype_flash.gif' width='140' height='100' border='0'></a>")
                Else
                    Response.Write("<img src='images/filetype_flash.gif' width='140' height='100' border='2' Title='无用的上传文件'></a>")
                End If
            Case "wmv", "avi", "asf", "mpg"
                If isUsed(i) Then
                    Response.Write("<img src='images/filetype_media.gif' width='140' height='100' border='0'></a>")
                Else
                    Response.Write("<img src='images/filetype_media.gif' width='140' height='100' border='2' Title='无用的上传文件'></a>")
                End If
            Case "rm", "ra", "ram"
                If isUsed(i) Then
                    Response.Write("<img src='images/filetype_rm.gif' width='140' height='100' border='0'></a>")
                Else
                    Response.Write("<img src='images/filetype_rm.gif' width='140' height='100' border='2' Title='无用的上传文件'></a>")
                End If
            Case "rar"
                Response.Write("<img src='images/filetype_rar.gif' width='140' height='100' border='0'></a>")
            Case "zip"
                Response.Write("<img src='images/filetype_zip.gif' width='140' height='100' border='0'></a>")
            Case "exe"
                Response.Write("<img src='images/filetype_exe.gif' width='140' height='100' border='0'></a>")
            Case Else
                If isUsed(i) Then
                    Response.Write("<img src='images/filetype_other.gif' width='140' height='100' border='0'></a>")
                Else
                    Response.Write("<img src='images/filetype_other.gif' width='140' height='100' border='2' Title='无用的上传文件'></a>")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Uses the uppercased extension, so a ".png" file gives "PNG" followed by the image label, and
    ''' unknown types get the generic file label.
    ''' </summary>
    Function GetFileTypeName(ByVal i As Integer)
        Dim ftype = theFolder(i).Extension.Trim(".").ToUpper()
        Select Case ftype
            Case "JPG", "GIF", "BMP", "PNG"
                Return ftype & " 图像"
            Case "SWF"
                Return "FLASH 文件"
            Case "WMV", "AVI", "ASF", "MPG"
                Return ftype & " 媒体文件"
            Case "RM", "RA", "RAM"
                Return ftype & " 媒体文件"
            Case "RAR", "ZIP"
                Return ftype & " 压缩文件"
            Case "EXE"
                Return "可执行文件"
            Case Else
                Return ftype & " 文件"
        End Select
    End Function

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
