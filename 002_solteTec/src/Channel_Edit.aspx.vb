' Handles the edit form for one channel row in Asean_channel, loading it for display and, when the
' form is posted back with "send", saving the changes before the page loads the record. Page_Load
' calls modify first, which writes the posted fields through a pessimistic dynamic recordset, then
' re-copies the shared "Article" page folder and its template folder into the channel's existing
' directory and redirects to the manage list. The record shown is kept in Rs, which Page_Loaded
' later closes along with the DBMS connection, so Page_Loaded relies on Page_Load having set Rs.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB
Imports solteTec.DBMS
Public Class Admin_Channel_edit
    Inherits AdminPurviewPage
    Protected Rs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Channel"
        End Get
    End Property

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The id falls back to 0 when absent; it is used both for the save check path and for the
        ' display query below.
        Dim id = IsNull(Request("id"), 0)

        If Not IsNull(Request("send")) Then
            ' modify ends in Response.Redirect(url), which by default ends the request, so after a
            ' successful save the display query below does not run.
            modify()
        End If

        Dim channelId As Long
        ' A failed parse leaves channelId at 0; for example id "abc" gives the query "id=0".
        Long.TryParse(CStr(id), channelId)
        Rs = Execute("select * from Asean_channel where id=" & channelId, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

    End Sub

    Sub modify()

        ' C_dir is read but never taken from the form here, so an edit cannot rename the channel
        ' directory that the folder copies below target.
        Dim oldc_dir, cFileExt_Item, cFileNameType, cHitsOfHot As Object
        Dim NewsListnum As Object = IsNull(Request.Form("NewsListnum"), 0)
        If NewsListnum <= 0 Then
            ShowAlertMessage("请输入分类列表显示条数。", "history.go(-1)", True)
        End If

        Dim cStep, path, path1, rsf, cStructureType As Object
        Dim classMoban As Object = IsNull(Request.Form("syclass"), 0)

        '扩展名
        cFileExt_Item = Replace(Trim(Request("FileExt_Item")), "'", "")

        '生成文件名方式
        cFileNameType = Replace(Trim(Request("FileNameType")), "'", "")

        '生成文件目录结构
        cStructureType = Replace(Trim(Request("StructureType")), "'", "")

        '热门点击率  
        cHitsOfHot = Replace(Trim(Request("HitsOfHot")), "'", "")

        '栏目排序
        cStep = Replace(Trim(Request("ordernum")), "'", "")

        Dim channelId As Long
        Long.TryParse(Request("id"), channelId)
        rsf = Execute("SELECT * from Asean_channel where id='" & channelId & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        oldc_dir = rsf("C_dir").Value
        rsf("c_name").Value = Request.Form("c_name")
        rsf("C_itemunit").Value = Request.Form("C_itemunit")

        rsf("C_sortname").Value = Request.Form("C_sortname")
        rsf("C_readme").Value = Request.Form("C_readme")
        rsf("C_keywords").Value = Request.Form("C_keywords")
        rsf("C_description").Value = Request.Form("C_description")

        rsf("StructureType").Value = cStructureType
        rsf("FileNameType").Value = cFileNameType
        rsf("FileExt_Item").Value = cFileExt_Item

        rsf("NewsListnum").Value = NewsListnum

        rsf("HitsOfHot").Value = cHitsOfHot
        rsf("Syclass").Value = classMoban


        rsf("ordernum").Value = cStep
        rsf("Isdisabled").Value = IsTrue(Request("Isdisabled"))
        rsf("nav").Value = Request.Form("nav")
        rsf.update()
        rsf.close()
        rsf = Nothing

        ' The saved C_dir (oldc_dir) is the destination, so the current "Article" files are copied
        ' again over the channel's folder under the site root.
        path = Server.MapPath("../") & "Article"
        path1 = Server.MapPath("../") & oldc_dir
        AppFun.CopyFolder(path, path1)

        ' The same refresh is repeated for the template tree under AppConst.TempletDir.
        path = System.IO.Path.Combine(AppConst.TempletDir, "Article")
        path1 = System.IO.Path.Combine(AppConst.TempletDir, oldc_dir)
        AppFun.CopyFolder(path, path1)

        Response.Redirect("channel_manage.aspx")
    End Sub

    Protected Sub Page_Loaded()
        ' Rs must have been assigned by Page_Load before this runs.
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
