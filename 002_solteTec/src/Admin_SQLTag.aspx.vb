Imports System.IO
Imports System.Xml
Imports ADODB
Imports solteTec.SQLTagBase
Imports solteTec.AppDictionary

Public Class Admin_SQLTag
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Paged tag list read by the markup.
    ''' </summary>
    Protected rslist As Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim id As Integer = AppFun.IsNull(Me.Request("id"), 0)
        Dim act As String = LCase(Me.Request("action"))
        ' Row actions need a positive id: delete, or set IsUsable to 0 or 1.
        If id > 0 Then
            Select Case act
                Case "del"
                    ' Only the table row is removed; any compiled assembly in bin stays, and
                    ' RestoreDll can import it again.
                    Call DBMS.Execute("DELETE FROM Asean_SQLTag WHERE ID=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                Case "disable"
                    Call DBMS.Execute("UPDATE Asean_SQLTag SET IsUsable=0 WHERE ID=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                Case "enable"
                    Call DBMS.Execute("UPDATE Asean_SQLTag SET IsUsable=1 WHERE ID=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            End Select
        End If

        ' These actions don't depend on id and run before the list query, so restored rows show up
        ' at once.
        Select Case act
            Case "back"
                Backup()
            Case "rest"
                Restore()
            Case "restdll"
                RestoreDll()
        End Select

        rslist = DBMS.Execute("SELECT * FROM Asean_SQLTag", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        rslist.PageSize = AppConst.SiteListnum
        ' Page number defaults to 1 and is set only when rows exist.
        If Not rslist.EOF Then rslist.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
    End Sub

    ''' <summary>
    ''' Writes each tag row as a tag element with name, usable, type and language attributes plus
    ''' sql and html child text into App_Data\SQLTAG.dat, replacing any earlier file. T_Remark is
    ''' not included.
    ''' </summary>
    Sub Backup()
        Dim rs As Recordset = DBMS.Execute("SELECT * FROM Asean_SQLTag", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim xmlDom As New XmlDocument
        xmlDom.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><tags></tags>")

        While Not rs.EOF
            Dim xmlRow As XmlElement = xmlDom.CreateElement("tag")
            xmlRow.SetAttribute("name", rs.Fields("T_NAME").Value)
            xmlRow.SetAttribute("usable", rs.Fields("IsUsable").Value)
            xmlRow.SetAttribute("type", rs.Fields("T_Type").Value)
            xmlRow.SetAttribute("language", rs.Fields("T_Language").Value)
            Call AppendNode(xmlRow, "sql", rs.Fields("T_SQL").Value)
            Call AppendNode(xmlRow, "html", rs.Fields("T_HTML").Value)
            xmlDom.DocumentElement.AppendChild(xmlRow)
            rs.MoveNext()
        End While
        rs.Close()
        rs = Nothing

        Dim filePath = Path.Combine(AppConst.SiteRootPath, "App_Data\SQLTAG.dat")
        xmlDom.Save(filePath)
        ' Only the type name is backed up, not the compiled code, so the message asks for the dll
        ' files too.
        AppFun.ShowAlertMessage("标签备份成功，请注意保存 App_Data\SQLTAG.dat 文件及 bin\b2b.ST*.dll 文件！")
    End Sub

    ''' <summary>
    ''' Upserts by name: a matching row is overwritten, otherwise a new one is added.
    ''' </summary>
    Sub Restore()
        Dim filePath = Path.Combine(AppConst.SiteRootPath, "App_Data\SQLTAG.dat")

        If Not File.Exists(filePath) Then
            AppFun.ShowAlertMessage("无法找到 App_Data\SQLTAG.dat 文件，请确保您已经正确上传！")
            Return
        End If

        Dim xmlDom As New XmlDocument
        ' With no resolver, loading fetches nothing external that the file refers to.
        xmlDom.XmlResolver = Nothing
        xmlDom.Load(filePath)

        ' Only /tags/tag elements are read, matching the layout Backup writes.
        For Each xmlRow As XmlElement In xmlDom.SelectNodes("/tags/tag")
            Dim rs As Recordset = DBMS.Execute("SELECT * FROM Asean_SQLTag WHERE T_NAME='" & Replace(xmlRow.GetAttribute("name"), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            If rs.EOF Then rs.AddNew()

            rs.Fields("T_NAME").Value = xmlRow.GetAttribute("name")
            rs.Fields("IsUsable").Value = xmlRow.GetAttribute("usable")
            rs.Fields("T_Type").Value = xmlRow.GetAttribute("type")
            rs.Fields("T_Language").Value = xmlRow.GetAttribute("language")
            rs.Fields("T_SQL").Value = GetNodeInnerText(xmlRow, "sql")
            rs.Fields("T_HTML").Value = GetNodeInnerText(xmlRow, "html")
            rs.Update()
            rs.Close()
            rs = Nothing
        Next

        AppFun.ShowAlertMessage("标签恢复成功，请将 bin\b2b.ST*.dll 文件上传至 bin 目录下！")
    End Sub

    ''' <summary>
    ''' Scans bin for tag assemblies, creates each SQLTagBase type found, and inserts a row only for
    ''' names not yet in the table; existing rows are left alone. count counts inserts.
    ''' </summary>
    Sub RestoreDll()
        Dim count As Integer = 0
        Dim binPath = Path.Combine(AppConst.SiteRootPath, "bin")

        ' The pattern needs an underscore after "ST".
        For Each dllFile As String In Directory.GetFiles(binPath, "b2b.ST_*.dll")
            ' Any error in one file skips the rest of that file without notice; rows already
            ' inserted from it remain.
            Try
            Dim assembly = System.Reflection.Assembly.LoadFile(dllFile)

            If assembly Is Nothing Then Continue For

            For Each classType As Type In assembly.GetTypes()
                If GetType(solteTec.SQLTagBase).IsAssignableFrom(classType) Then
                    Dim tag As SQLTagBase = DirectCast(assembly.CreateInstance(classType.FullName), SQLTagBase)
                    Dim rs As Recordset = DBMS.Execute("SELECT * FROM Asean_SQLTag WHERE T_NAME='" & Replace(tag.Name, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

                    If rs.EOF Then
                        rs.AddNew()
                        rs.Fields("T_NAME").Value = tag.Name
                        ' Imported tags start enabled.
                        rs.Fields("IsUsable").Value = 1
                        ' Stored in the "type, assembly" comma form that the edit page splits to
                        ' find the dll file.
                        rs.Fields("T_Type").Value = classType.FullName & ", " & assembly.FullName
                        rs.Fields("T_Language").Value = tag.Language.ToString()
                        ' The SQL and HTML come back from the tag object through GetScript.
                        rs.Fields("T_SQL").Value = tag.GetScript("sql")
                        rs.Fields("T_HTML").Value = tag.GetScript("html")
                        rs.Update()
                        count += 1
                    End If

                    rs.Close()
                    rs = Nothing
                    tag = Nothing
                End If
            Next
            Catch ex As Exception
            End Try
        Next
        ' Reports how many new rows were inserted, then returns to the list.
        AppFun.ShowAlertMessage("共有" & count & "标签导入成功！", "Admin_SQLTag.aspx", True)
    End Sub

    Function GetNodeInnerText(ByVal xmlRow As XmlElement, ByVal nodeName As String) As String
        ' If the named child is missing, SelectSingleNode gives Nothing and this call throws,
        ' which stops a restore with earlier rows already saved.
        Return xmlRow.SelectSingleNode(nodeName).InnerText
    End Function
    Sub AppendNode(ByVal xmlRow As XmlElement, ByVal nodeName As String, ByVal innerText As String)
        Dim xmlNode As XmlElement = xmlRow.OwnerDocument.CreateElement(nodeName)
        ' InnerText escapes markup characters, so HTML templates survive the backup round trip as
        ' text.
        xmlNode.InnerText = innerText
        xmlRow.AppendChild(xmlNode)
    End Sub
End Class
