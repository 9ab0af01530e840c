' Maps category pages to custom template files listed in App_Data/ClassTemplet.xml as class
' elements whose id is "page.number" and whose text is a template file name. Redirect builds that
' key from the current page's file name and the first id-like query value, looks up the template,
' and checks that it exists under the template folder for the current channel directory. If it
' does, Redirect rewrites the path with Redirect=true added and transfers to the template.
' SetClassTemplet adds or overwrites entries and creates the document when the file is absent.
Imports System.Web
Imports System.Xml

''' <summary>行业分类自定义模板</summary>
Public Class ClassTemplet
    Inherits BasePage

    ''' <summary>获取配置文件路径</summary>
    Private Shared ReadOnly Property SettingFile() As String
        Get
            Return HttpContext.Current.Server.MapPath("~/App_Data/ClassTemplet.xml")
        End Get
    End Property

    ''' <summary>重定向至指定模板，返回是否已重定向</summary>
    Public Shared Function Redirect() As Boolean
        ' Any non-empty Redirect value returns here, and the transfer below adds Redirect=true, so
        ' the template page does not redirect again.
        If Not AppFun.IsNull(HttpContext.Current.Request.QueryString("Redirect")) Then Return False '防止循环重定向

        Dim classId = GetTempletId()
        If AppFun.IsNull(classId) Then AppFun.ShowErrorMessage("未指定行业分类代码！")

        Dim templet = GetClassTemplet(classId)
        If templet Is Nothing Then Return False '指定模板不存在

        ' For channel "product" and template "a.aspx" the path is "~/" & MBPath &
        ' "/product/a.aspx".
        templet = "~/" & AppConst.MBPath & "/" & GetChannel() & "/" & templet
        If Not IO.File.Exists(HttpContext.Current.Server.MapPath(templet)) Then Return False

        ' The query string is not empty here because the class id was read from it, so once its
        ' leading "?" is removed "&" can be appended.
        HttpContext.Current.RewritePath(templet, "", HttpContext.Current.Request.Url.Query.TrimStart("?"c) & "&Redirect=true", True)

        HttpContext.Current.Server.Transfer(templet)

        Return True
    End Function

    ''' <summary>
    ''' Query keys are tried in the order id, I_threeclassid, I_smallclassid, I_bigclassid, so
    ''' list.aspx?id=12 gives "list.12"; CInt throws on a non-numeric value.
    ''' </summary>
    Private Shared Function GetTempletId()
        Dim prefix = IO.Path.GetFileNameWithoutExtension(HttpContext.Current.Request.PhysicalPath)
        Dim value = HttpContext.Current.Request.QueryString("id")
        If Not AppFun.IsNull(value) Then Return prefix & "." & CInt(value)

        value = HttpContext.Current.Request.QueryString("I_threeclassid")
        If Not AppFun.IsNull(value) Then Return prefix & "." & CInt(value)

        value = HttpContext.Current.Request.QueryString("I_smallclassid")
        If Not AppFun.IsNull(value) Then Return prefix & "." & CInt(value)

        value = HttpContext.Current.Request.QueryString("I_bigclassid")
        If Not AppFun.IsNull(value) Then Return prefix & "." & CInt(value)

        Return Nothing
    End Function

    Public Shared Function GetChannel()
        Dim value = IO.Path.GetDirectoryName(HttpContext.Current.Request.PhysicalPath)

        ' Takes the last directory of the physical path, lower-cased, for example
        ' ".../Product/list.aspx" gives "product".
        Return IO.Path.GetFileNameWithoutExtension(value).ToLower
    End Function

    Public Shared Function GetClassTemplet(ByVal classId)
        If Not IO.File.Exists(SettingFile) Then Return Nothing

        Dim xml As New XmlDocument
        xml.Load(SettingFile)

        Dim node = xml.SelectSingleNode("//classes/class[@id='" & classId & "']")
        If node Is Nothing OrElse AppFun.IsNull(node.InnerText) Then Return Nothing

        ' An entry that names the current page's own file is ignored, so a page cannot be mapped
        ' to itself.
        If node.InnerText.ToLower = IO.Path.GetFileName(HttpContext.Current.Request.PhysicalPath) Then Return Nothing

        Return node.InnerText
    End Function

    Public Shared Sub SetClassTemplet(ByVal classId, ByVal templetName)
        Dim xml As New XmlDocument
        If IO.File.Exists(SettingFile) Then
            xml.Load(SettingFile)
        Else
            xml.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><classes></classes>")
        End If

        Dim root As XmlElement = xml.SelectSingleNode("classes")
        ' A missing entry is appended with the id, and an existing one is overwritten, so this
        ' method keeps one element per id.
        Dim node As XmlElement = xml.SelectSingleNode("//classes/class[@id='" & classId & "']")

        If node Is Nothing Then
            node = root.AppendChild(xml.CreateElement("class"))
            node.SetAttribute("id", classId)
        End If

        node.InnerText = templetName
        xml.Save(SettingFile)
    End Sub
End Class
