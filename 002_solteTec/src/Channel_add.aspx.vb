' Creates a new "Article" type channel from the add form. On action=save, Page_Load cleans the
' posted fields, checks that the chosen directory name stays inside both the site root and the
' template directory and does not already exist, then appends the row to Asean_channel. The new
' row's ID is then used to copy channel 1's active info and topic templates into the new channel,
' after which the "Article" page files and template folder are copied into the new directory and
' the browser is sent to the manage list. IsInFolder is the containment test behind the directory
' check.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB
Imports solteTec.DBMS
Public Class Admin_Channel_add
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Holds the next sort position, one past the largest ordernum, exposed to the page whether or
    ''' not a save happens.
    ''' </summary>
    Protected num As Integer

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Channel"
        End Get
    End Property

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        num = ExecScalar("SELECT MAX(ordernum) + 1 FROM Asean_Channel")

        If Request("action") = "save" Then
            Dim cc_name, cC_itemunit, cC_sortname, cC_readme, cC_keywords, cC_description, cC_dir, cNav As Object
            Dim classMoban, cFileExt_Item, cFileNameType, cStructureType, cHitsOfHot, cIsdisabled, cStep, NewsListnum As Object

            '栏目名称
            cc_name = Replace(Trim(Request("c_name")), "'", "")

            '栏目图片
            cC_itemunit = Replace(Trim(Request("C_itemunit")), "'", "")

            '栏目简短名称（用于欢迎界面等地方显示）
            cC_sortname = Replace(Trim(Request("C_sortname")), "'", "")

            '自由链接网址
            cC_readme = Replace(Trim(Request("C_readme")), "'", "")

            '栏目META关键字
            cC_keywords = Replace(Trim(Request("C_keywords")), "'", "")

            '栏目META内容
            cC_description = Replace(Trim(Request("C_description")), "'", "")

            '栏目目录名称
            cC_dir = Request("C_dir")

            '栏目导航
            cNav = Replace(Trim(Request("nav")), "'", "")

            '类别
            classMoban = Replace(Trim(Request("Syclass")), "'", "")

            '分类列表信息显示条数
            NewsListnum = IsNull(Request("NewsListnum"), 0)

            '扩展名
            cFileExt_Item = Replace(Trim(Request("FileExt_Item")), "'", "")

            '生成文件名方式
            cFileNameType = Replace(Trim(Request("FileNameType")), "'", "")

            '生成文件目录结构
            cStructureType = Replace(Trim(Request("StructureType")), "'", "")

            '热门点击率  
            cHitsOfHot = IsNull(Request("HitsOfHot"), 0)

            '栏目排序
            cStep = Replace(Trim(Request("ordernum")), "'", "")

            '是否隐藏
            cIsdisabled = IsTrue(Request("Isdisabled"))

            ' C_dir is taken raw, without the trim and quote stripping applied to the other
            ' fields; the IsInFolder checks below are what constrain it.
            Dim newsFolder As Object = Server.MapPath("../") & cC_dir

            If Not IsInFolder(Server.MapPath("../"), CStr(newsFolder)) _
               OrElse Not IsInFolder(AppConst.TempletDir, System.IO.Path.Combine(AppConst.TempletDir, CStr(cC_dir))) Then
                ShowAlertMessage("频道目录名称无效，请重新输入！！", "history.go(-1);", True)
            End If

            ' The existence test is only on the site-root folder, not on the template folder.
            If System.IO.Directory.Exists(newsFolder) Then
                ShowAlertMessage("频道目录已存在，请重新输入！！", "history.go(-1);", True)
            End If

            ' Opening the whole table with a keyset cursor and optimistic lock lets AddNew/Update
            ' insert the row and then read back its generated ID.
            Dim rs As Object = Execute("select * from Asean_channel", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            rs.AddNew()
            rs("c_name").Value = cc_name
            rs("C_itemunit").Value = cC_itemunit
            rs("C_sortname").Value = cC_sortname
            rs("C_readme").Value = cC_readme
            ' Empty link, keywords and description fields each default to the channel name.
            If cC_readme = "" Then rs("C_readme").Value = cc_name
            rs("ordernum").Value = cStep
            rs("C_keywords").Value = cC_keywords
            If cC_keywords = "" Then rs("C_keywords").Value = cc_name
            rs("C_description").Value = cC_description
            rs("C_description").Value = cC_description
            If cC_description = "" Then rs("C_description").Value = cc_name


            rs("C_dir").Value = cC_dir
            rs("nav").Value = cNav

            rs("StructureType").Value = cStructureType
            rs("FileNameType").Value = cFileNameType
            rs("FileExt_Item").Value = cFileExt_Item

            rs("NewsListnum").Value = NewsListnum

            rs("HitsOfHot").Value = cHitsOfHot
            rs("Syclass").Value = classMoban
            rs("Isdisabled").Value = cIsdisabled

            rs("Channeltype").Value = "Article"
            rs.Update()

            ' Read after Update so the value is the key the database assigned to the new row.
            Dim modelId As Object = rs("ID").Value
            rs.Close()

            '导入信息模型
            ExecNonQuery("INSERT INTO Asean_Article_Itemplet(N_templet, N_info, N_time, N_channelid, N_is)  " _
           & "SELECT N_templet, N_info, GetDate(), " & modelId & ", N_is FROM Asean_Article_Itemplet WHERE N_channelid=1 and N_is=1", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            '导入专题模型
            ExecNonQuery("INSERT INTO Asean_Article_templet(NT_title, NT_info, NT_time, NT_channelid, NT_true)  " _
            & "SELECT NT_title, NT_info, GetDate(), " & modelId & ", 1 FROM Asean_Article_templet WHERE NT_channelid=1 and NT_true=1", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            '创建频道目录
            Dim path As Object = Server.MapPath("../") & "Article"
            ' The root-level copy passes three file patterns, while the template copy below passes
            ' none.
            AppFun.CopyFolder(path, newsFolder, "*.aspx", "*.js", "*.css")

            '复制模板目录
            path = System.IO.Path.Combine(AppConst.TempletDir, "Article")
            ' newsFolder is reused to point at the new template directory for the second copy.
            newsFolder = System.IO.Path.Combine(AppConst.TempletDir, cC_dir)
            AppFun.CopyFolder(path, newsFolder)

            '跳转页面
            Response.Redirect("channel_manage.aspx", True)
        End If
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()

    End Sub

    ''' <summary>
    ''' Returns True only when target resolves to a path strictly below baseDir, compared
    ''' case-insensitively.
    ''' </summary>
    Private Shared Function IsInFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            Dim sep As Char = System.IO.Path.DirectorySeparatorChar
            Dim alt As Char = System.IO.Path.AltDirectorySeparatorChar
            ' An empty base resolves against the current directory.
            If String.IsNullOrEmpty(baseDir) Then baseDir = "."
            ' Both paths are normalised with exactly one trailing separator, so "C:\sitex" is not
            ' accepted as being under "C:\site".
            Dim root As String = System.IO.Path.GetFullPath(baseDir).TrimEnd(sep, alt) & sep
            Dim full As String = System.IO.Path.GetFullPath(target).TrimEnd(sep, alt) & sep
            ' Example: base "C:\site", target "C:\site\news" gives "C:\site\" and "C:\site\news\",
            ' longer and prefixed, so True; a target equal to the base has equal length, so an
            ' empty directory name gives False; "..\x" resolves outside the root, giving False.
            Return full.Length > root.Length AndAlso full.StartsWith(root, System.StringComparison.OrdinalIgnoreCase)
        Catch
            ' Paths that GetFullPath cannot resolve, such as ones with invalid characters, count
            ' as outside.
            Return False
        End Try
    End Function
End Class
