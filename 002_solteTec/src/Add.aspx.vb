' Builds an admin page for picking a page tag and seeing how to fill in its parameters. On first
' load, reflection lists every public static AppFun method that carries a PageTagAttribute
' allowing the current channel; the dropdown shows the tag name and stores the method name as the
' value. When the selection changes, the method is found again by that name and its documentation
' member id is built from its parameter types. The compiled XML documentation file in bin is then
' queried for the member's summary, param and remarks elements, which drive the description and
' one HTML input row per parameter. A missing method or doc entry jumps to the err label, which
' clears the parameter area.
Imports System.Reflection
Imports System.Xml
Imports System.IO

Partial Public Class Admin_PageTags_Add
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Set on every request from the channel value, postbacks included.
    ''' </summary>
    Protected channelName As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load
        AppFun.CheckAdminLogin("", True)

        Dim channelID As String
        channelID = Me.Request("channel")
        Me.channelName = AppFun.GetChannelName(channelID)

        If Not Page.IsPostBack Then
            ' The empty value makes the later method lookup find nothing, so the err branch clears
            ' both areas without a warning.
            Me.txtTagName.Items.Add(New ListItem("------请选择标签------", ""))

            Dim appFunType As Type = GetType(AppFun)
            Dim methods As MethodInfo() = appFunType.GetMethods(BindingFlags.Static Or BindingFlags.Public)
            For Each method As MethodInfo In methods
                ' Inherited attributes are ignored, and only the first PageTagAttribute on a
                ' method is used.
                Dim attrs As PageTagAttribute() = DirectCast(method.GetCustomAttributes(GetType(PageTagAttribute), False), PageTagAttribute())
                If attrs IsNot Nothing AndAlso attrs.Length > 0 AndAlso attrs(0).CanInvokeBy(channelID) Then
                    Me.txtTagName.Items.Add(New ListItem(attrs(0).TagName, method.Name))
                End If
            Next
        End If

    End Sub


    Protected Sub txtTagName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTagName.SelectedIndexChanged
        Dim tagName As Object = Me.txtTagName.SelectedValue

        Dim assName As Object = GetType(AppFun).Assembly.GetName().Name
        ' The documentation file is named after the assembly: an assembly called Web gives
        ' bin/Web.xml. If it is missing, the handler exits and leaves both areas showing their
        ' previous content.
        Dim xmlFilePath As String = Path.Combine(AppConst.SiteRootPath, CStr("bin/" & assName & ".xml"))
        If Not File.Exists(xmlFilePath) Then
            Exit Sub
        End If

        Dim method As MethodInfo = GetType(AppFun).GetMethod(CStr(tagName), BindingFlags.Static Or BindingFlags.Public)
        If method Is Nothing Then
            GoTo err
        End If

        ' Builds the documentation id: for Foo(String, Int32) on a namespace-free AppFun it
        ' becomes "M:AppFun.Foo(System.String,System.Int32)".
        Dim xpathS As String = "M:" + GetType(AppFun).FullName + "." + method.Name + "("
        Dim params As ParameterInfo() = method.GetParameters()
        For Each param As ParameterInfo In params
            xpathS += param.ParameterType.ToString() + ","
        Next
        ' Drops the comma left after the last parameter type before closing the list.
        xpathS = xpathS.TrimEnd(","c) + ")"

        Dim xmlDoc As New XmlDocument()
        ' With no resolver, external entities and DTDs referenced by the file are not fetched
        ' during Load.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(xmlFilePath)
        Dim memberNode As XmlElement = CType(xmlDoc.SelectSingleNode("//doc/members/member[@name='" + xpathS + "']"), XmlElement)
        If memberNode Is Nothing Then
            GoTo err
        End If

        Dim summaryNode As XmlElement = CType(memberNode.SelectSingleNode("summary"), XmlElement)
        If summaryNode Is Nothing Then
            Me.div_methodDescribe.InnerHtml = ""
        Else
            ' InnerXml keeps child markup inside the summary, so it is written into the page as
            ' HTML.
            Me.div_methodDescribe.InnerHtml = summaryNode.InnerXml
        End If

        ' The counter alternates row colours: odd rows are white and even rows green, so the first
        ' parameter gets a white row.
        Dim i As Object = 0
        Dim html As String = "<table style=""width:790px;"" border=""0px"" cellpadding=""5"" cellspacing=""0"">" + vbCrLf
        For Each param As ParameterInfo In params
            i += 1
            If i Mod 2 = 0 Then
                html += "<tr bgcolor=""#e4ffe4"">"
            Else
                html += "<tr bgcolor=""#ffffff"">"
            End If

            ' Starts from the default compiled into the signature; a default attribute in the XML
            ' can replace it below.
            Dim paramDefault As Object = param.RawDefaultValue
            Dim paramOptions As String = ""
            Dim paramOpenwin As String = ""
            Dim paramSuffixhtml As String = ""
            Dim paramSelect As String = ""
            Dim paramCnName As String = param.Name
            ' The prefix is the only type information written into the markup. A String parameter
            ' named title gets "s_P_title", an Int32 named count gets "i_P_count", and a Boolean
            ' named flag gets "u_P_flag".
            Dim paramId As String = "P_" + param.Name
            If param.ParameterType.Equals(GetType(String)) Then
                paramId = "s_" + paramId
            ElseIf param.ParameterType.Equals(GetType(DateTime)) Then
                paramId = "s_" + paramId
            ElseIf param.ParameterType.Equals(GetType(Int32)) Then
                paramId = "i_" + paramId
            Else
                paramId = "u_" + paramId
            End If

            ' The summaryNode variable is reused to hold this parameter's param element.
            summaryNode = CType(memberNode.SelectSingleNode("param[@name='" + param.Name + "']"), XmlElement)
            If summaryNode IsNot Nothing Then
                ' The cnname attribute supplies the display label; when it is empty the parameter
                ' name is shown.
                paramCnName = AppFun.IsNull(summaryNode.GetAttribute("cnname"), param.Name)
                paramSelect = summaryNode.GetAttribute("select")
                paramOpenwin = summaryNode.GetAttribute("openwin")
                paramOptions = summaryNode.GetAttribute("options")
                ' The param element's own content is shown after the control as a suffix.
                paramSuffixhtml = summaryNode.InnerXml

                If summaryNode.HasAttribute("default") Then
                    ' The default text is converted to the parameter type, an enum by its name or
                    ' number. Text that cannot be converted throws.
                    If param.ParameterType.IsEnum Then
                        paramDefault = [Enum].Parse(param.ParameterType, summaryNode.GetAttribute("default"))
                    Else
                        paramDefault = Convert.ChangeType(summaryNode.GetAttribute("default"), param.ParameterType)
                    End If
                End If

            End If

            html += "<td style='width:140px;text-align: right'><strong>"
            ' The asterisk marks parameters that have no optional default.
            If Not param.IsOptional Then
                html += "*&nbsp;"
            End If
            html += paramCnName + "：</strong></td>" + vbCrLf
            html += "<td>" + vbCrLf

            ' The control kind is chosen in a fixed order: a select query, then an options list,
            ' then an openwin popup, and finally the parameter type. The query's first column
            ' gives the option value and its second column the option text.
            If Not AppFun.IsNull(paramSelect) Then
                html &= "<select width='300px' id='" & paramId & "' value='" & paramDefault & "' onchange='setTagScript();' >" & vbCrLf
                Dim rs As ADODB.Recordset = DBMS.Execute(paramSelect, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rs.EOF
                    html &= "<option value='" & rs.Fields(0).Value & "'>" & rs.Fields(1).Value & "</option>" & vbCrLf
                    rs.MoveNext()
                End While
                rs.Close()
                rs = Nothing
                html += "</select>" + vbCrLf
            ElseIf Not AppFun.IsNull(paramOptions) Then
                html &= "<select width='300px' id='" & paramId & "' value='" & paramDefault & "' onchange='setTagScript();' >" & vbCrLf
                ' Options use the form value;text separated by pipes, so "1;Yes|0;No" gives two
                ' options. Entries with fewer than two parts are skipped, and any parts after the
                ' second are ignored.
                Dim arr As String() = paramOptions.Split("|"c)
                For j As Integer = 0 To arr.Length - 1
                    Dim val As String() = arr(j).Split(";"c)
                    If val.Length >= 2 Then
                        html += "<option value='" + val(0) + "'>" + val(1) + "</option>" + vbCrLf
                    End If
                Next
                html += "</select>" + vbCrLf
            ElseIf Not AppFun.IsNull(paramOpenwin) Then
                html &= "<input width='300px' id='" & paramId & "' value='" & paramDefault & "' readonly />" & vbCrLf
                html += "<input type='button' id='btn_" + paramId + "' value=' … ' "
                ' The id is passed to openwin unquoted, so the script receives the element the
                ' browser exposes under that name, along with the URL and the param element's
                ' style attribute.
                html += "onclick=""openwin('" + paramOpenwin + "'," + paramId + ",'" + summaryNode.GetAttribute("style") + "');"" />" + vbCrLf
            Else
                If param.ParameterType.Equals(GetType(Boolean)) Then

                    ' Whether the box is checked follows the compiled default only, not the XML
                    ' default attribute.
                    If AppFun.IsTrue(param.RawDefaultValue) Then
                        html &= "<input type='checkbox' id='" & paramId & "' checked='" & paramDefault & "' onchange='setTagScript();' />" & vbCrLf
                    Else
                        html += "<input type='checkbox' id='" + paramId + "' onchange='setTagScript();' />" + vbCrLf
                    End If

                ElseIf param.ParameterType.IsEnum Then
                    html &= "<select width='300px' id='" & paramId & "' value='" & paramDefault & "' onchange='setTagScript();' >" & vbCrLf
                    ' Each option's value is the enum's numeric value and its text is the member
                    ' name, so member B = 5 gives value 5 and text B.
                    Dim vals As Object = [Enum].GetValues(param.ParameterType)
                    For Each val As Object In vals
                        html &= "<option value='" & CLng(val) & "'>" & val.ToString() & "</option>" & vbCrLf
                    Next
                    html += "</select>" + vbCrLf

                Else
                    ' Every other type gets a plain text box that runs checkInput on each
                    ' keypress.
                    html &= "<input width='300px' id='" & paramId & "' value='" & paramDefault & "'"

                    html += " onkeypress='checkInput(this);'"

                    html += " onchange='setTagScript();' />" + vbCrLf
                End If
            End If
            html += "<span>&nbsp;" + paramSuffixhtml + "<span></td>" + vbCrLf

            html += "</td></tr>" + vbCrLf
        Next

        ' A non-empty remarks element adds a final row under the input column.
        Dim remark As XmlNode = memberNode.SelectSingleNode("remarks")
        If remark IsNot Nothing AndAlso Not AppFun.IsNull(remark.InnerXml) Then
            html += "<tr><td></td><td>" + vbCrLf
            html += remark.InnerXml + vbCrLf
            html += "</td></tr>"
        End If

        html += "</table>" + vbCrLf

        Me.div_parameters.InnerHtml = html
        Exit Sub

' Reached when the method or its documentation member cannot be found. An empty selection clears
' the description; any other selection shows a warning that the tag may not work.
err:
        If AppFun.IsNull(tagName) Then
            Me.div_methodDescribe.InnerHtml = ""
        Else
            Me.div_methodDescribe.InnerHtml = "无法获取更详细的信息，您可能无法正常使用该标签。"
        End If

        Me.div_parameters.InnerHtml = ""
    End Sub

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
End Class
