Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ADODB
Imports Microsoft.CSharp

''' <summary>
''' Base for tags whose classes are generated from a text template and compiled at run time; callers
''' pass positional arguments through SetParams and the generated code reads them back with Input.
''' </summary>
Public MustInherit Class DynamicTag
    Private _args As Object()
    Private _argsType As Dictionary(Of String, Type)

    Public MustOverride Function GetContext() As String

    Public MustOverride ReadOnly Property Name() As String

    Public MustOverride ReadOnly Property Language() As CodeLanguage

    ''' <summary>
    ''' Compiles to a dll that is later moved into bin and returns "TypeFullName, AssemblyFullName",
    ''' the assembly-qualified form that can be handed to Type.GetType to load the tag again.
    ''' </summary>
    Public Shared Function Build(ByVal tagnName As String, ByVal sqlselect As String, ByVal html As String, ByVal lng As CodeLanguage) As String
        Dim strClassName As String = ""
        Dim assemblyFile As Reflection.Assembly = DynamicTag.BuildCore(tagnName, sqlselect, html, lng, False, strClassName).CompiledAssembly
        Return assemblyFile.GetType(strClassName).FullName & ", " & assemblyFile.FullName
    End Function

    Private Shared Function BuildCore(ByVal tagnName As String, ByVal sqlselect As String, ByVal html As String, ByVal lng As CodeLanguage, ByVal generateInMemory As Boolean, ByRef strClassName As String) As CompilerResults
        Dim objCode As CodeDomProvider
        ' Language flags are tested bitwise with the VB bit checked first, so it wins when both
        ' bits are set; GetTempletScript applies the same rule, which keeps the provider and the
        ' template language in step.
        If (lng And CodeLanguage.VB) = CodeLanguage.VB Then
            objCode = New Microsoft.VisualBasic.VBCodeProvider()
        Else
            If (lng And CodeLanguage.CSharp) <> CodeLanguage.CSharp Then
                Throw New NotSupportedException()
            End If
            objCode = New CSharpCodeProvider()
        End If
        Dim objParams As New CompilerParameters()
        Dim objTypeBase As Type = GetType(SQLTagBase)
        Dim strBinPath As String = Path.Combine(AppConst.SiteRootPath, "bin")
        objParams.ReferencedAssemblies.Add("System.dll")
        objParams.ReferencedAssemblies.Add(Path.Combine(strBinPath, "b2b.Base.dll"))
        objParams.ReferencedAssemblies.Add(Path.Combine(strBinPath, "Interop.ADODB.dll"))
        objParams.ReferencedAssemblies.Add(Path.Combine(strBinPath, "Interop.CDO.dll"))
        objParams.ReferencedAssemblies.Add("System.Configuration.dll")
        objParams.ReferencedAssemblies.Add("System.Web.dll")
        objParams.ReferencedAssemblies.Add("System.Xml.dll")
        objParams.GenerateExecutable = False
        objParams.GenerateInMemory = generateInMemory
        Dim strPath As String = Path.Combine(strBinPath, "TEMP")
        ' Non-word characters are removed to make a legal class name, so a tag named "News List"
        ' compiles as class ST_NewsList.
        strClassName = "ST_" & System.Text.RegularExpressions.Regex.Replace(tagnName, "\W", "")
        Dim strFile As String = Path.Combine(strBinPath, "b2b." & strClassName & ".dll")
        Dim i As Integer = 1
        ' Picks the first dll name not already in bin: b2b.ST_NewsList.dll, then
        ' b2b.ST_NewsList.1.dll, b2b.ST_NewsList.2.dll and so on, so earlier builds are never
        ' overwritten.
        While File.Exists(strFile)
            strFile = Path.Combine(strBinPath, "b2b." & strClassName & "." & i & ".dll")
            i += 1
        End While
        Dim strSQLSFile As String = Path.Combine(strPath, "b2b." & strClassName & ".sql")
        Dim strHtmlFile As String = Path.Combine(strPath, "b2b." & strClassName & ".html")
        ' Only persisted builds embed the SQL and html; the resource names follow the file names
        ' (b2b.<class>.sql and .html), which is exactly what GetScript looks up at run time.
        If Not generateInMemory Then
            ' Mono unloads the application (aborting this request) as soon as a dll lands in bin, before the
            ' page has saved the tag: compile into bin/TEMP and move the dll into bin afterwards.
            objParams.OutputAssembly = Path.Combine(strPath, Path.GetFileName(strFile))
            AppFun.WriteTextFile(strSQLSFile, sqlselect)
            AppFun.WriteTextFile(strHtmlFile, html)
            ' Add resource
            objParams.EmbeddedResources.Add(strSQLSFile)
            objParams.EmbeddedResources.Add(strHtmlFile)
        End If
        Dim strScript As String = GetTempletScript(strClassName, lng, sqlselect, html, tagnName)
        Dim strScriptFilePath As String = Path.Combine(strPath, strClassName & ".vb")
        AppFun.WriteTextFile(strScriptFilePath, strScript)
        Dim objResult As System.CodeDom.Compiler.CompilerResults = objCode.CompileAssemblyFromFile(objParams, strScriptFilePath)
        ' The temporary source and resource files are removed whether or not the compile
        ' succeeded.
        File.Delete(strScriptFilePath)
        If Not generateInMemory Then
            File.Delete(strSQLSFile)
            File.Delete(strHtmlFile)
        End If

        If Not objResult.Errors.HasErrors Then
            If Not generateInMemory Then PublishLater(objParams.OutputAssembly, strFile)
            Return objResult
        End If
        ' All compiler messages are joined into one exception, so a failed build never yields
        ' CompilerResults to the caller.
        Dim str As New StringBuilder()
        For Each objErr As CompilerError In objResult.Errors
            str.Append(objErr.ErrorText)
        Next
        Debug.WriteLine(str.ToString())
        Throw New Exception("编译错误: " & str.ToString())
    End Function

    ''' <summary>Moves the compiled dll into bin a second later, or when the application unloads first.</summary>
    Private Shared Sub PublishLater(ByVal tempFile As String, ByVal binFile As String)
        ' The lock and both existence checks make the second of the two triggers a no-op once the
        ' file has been moved.
        Dim publish As EventHandler = Sub(sender, e)
                                          SyncLock GetType(DynamicTag)
                                              Try
                                                  If File.Exists(tempFile) AndAlso Not File.Exists(binFile) Then File.Move(tempFile, binFile)
                                              Catch ex As Exception
                                                  AppFun.WriteException(ex)
                                              End Try
                                          End SyncLock
                                      End Sub
        ' Whichever comes first, the one-second delay or the unload of the domain, publishes the
        ' dll.
        AddHandler AppDomain.CurrentDomain.DomainUnload, publish
        Threading.ThreadPool.QueueUserWorkItem(Sub(state)
                                                   Threading.Thread.Sleep(1000)
                                                   publish(Nothing, EventArgs.Empty)
                                               End Sub)
    End Sub

    ''' <summary>
    ''' For VbAspx, markup becomes a function body; for example, the line &lt;p&gt;&lt;%= x
    ''' %&gt;&lt;/p&gt; ends up as strVal = strVal &amp; vbCrLf &amp; "&lt;p&gt;" &amp; x &amp;
    ''' "&lt;/p&gt;".
    ''' </summary>
    Private Shared Function ConvertScript(ByVal strScript As String, ByVal lng As CodeLanguage) As String
        If (lng And CodeLanguage.VbAspx) = CodeLanguage.VbAspx Then
            ' Must run before the next pattern, which would also match "<%=" blocks and turn them
            ' into statements.
            strScript = Regex.Replace(strScript, "<%\s*=(.+?)\s*%>", New MatchEvaluator(AddressOf replaceInnerScript1))
            strScript = Regex.Replace(strScript, "<%\s*(.+?)\s*%>", New MatchEvaluator(AddressOf replaceInnerScript2))
            ' Doubles quotes in the literal text only; quotes inside code blocks were already
            ' swapped for the marker, so they survive and are restored two steps later.
            strScript = strScript.Replace("""", """""")
            ' Every line not starting with @ is appended as a string literal; lines starting with
            ' @ came from <% %> blocks and stay as code.
            strScript = Regex.Replace(strScript, "^\s*([^@\s].+?)\s*$", vbTab & "strVal = strVal & vbCrLf & ""$1""", RegexOptions.Multiline)
            strScript = strScript.Replace("[" & ChrW(8220) & "]", """")
            ' Removes the @ marker so those statement lines are emitted as plain code.
            strScript = Regex.Replace(strScript, "^\s*@", "", RegexOptions.Multiline)
            strScript = "Dim strVal As String = """"" & vbCrLf & strScript & vbCrLf & "Return strVal"
        ElseIf (lng And CodeLanguage.VbCode) = CodeLanguage.VbCode Then
            ' In VbCode, each ChrW(8220) and ChrW(8221) character is replaced by a concatenation
            ' that rebuilds it with ChrW at run time.
            strScript = strScript.Replace(ChrW(8220), """ & ChrW(8220) & """).Replace(ChrW(8221), """ & ChrW(8221) & """)
        End If

        Return strScript
    End Function

    ''' <summary>
    ''' Compiles in memory without touching bin, runs one render with the given arguments and
    ''' returns the output.
    ''' </summary>
    Public Shared Function GetContext(ByVal tagnName As String, ByVal sqlselect As String, ByVal html As String, ByVal args As Object(), ByVal lng As CodeLanguage) As String
        Dim strClassName As String = ""
        Dim tag As SQLTagBase = TryCast(BuildCore(tagnName, sqlselect, html, lng, True, strClassName).CompiledAssembly.CreateInstance(strClassName), SQLTagBase)
        tag.SetParams(args)
        Return tag.GetContext()
    End Function

    Public Function GetScript(ByVal resFileExt As String) As String
        Dim strScript As String = ""
        ' Resolves the resource embedded by BuildCore, e.g. GetScript(".sql") on ST_NewsList reads
        ' b2b.ST_NewsList.sql; the leading dot is optional.
        Dim resFile As String = "b2b." & Me.GetType().Name & "." & resFileExt.Trim().Trim("."c)

        Using source As Stream = Me.GetType().Assembly.GetManifestResourceStream(resFile)
            Using sr As New StreamReader(source, System.Text.Encoding.Default)
                strScript = sr.ReadToEnd()
            End Using
        End Using
        Return strScript
    End Function

    Public Shared Function GetSQLFieldList(ByVal sqlselect As String, ByVal ParamArray args As Object()) As Dictionary(Of String, DataTypeEnum)
        Dim strClassName As String = ""
        ' With an empty tag name the class is just "ST_"; the tag is only compiled to run the
        ' query and read its column names and types.
        Dim tag As SQLTagBase = TryCast(DynamicTag.BuildCore("", sqlselect, "", CodeLanguage.VbAspx, True, strClassName).CompiledAssembly.CreateInstance(strClassName), SQLTagBase)
        tag.SetParams(args)
        Return tag.GetFieldList()
    End Function

    ''' <summary>
    ''' The template is a resource named after SQLTagBase's namespace plus ".VB.txt" or
    ''' ".CSharp.txt", and its [TC:...] placeholders are matched case-insensitively.
    ''' </summary>
    Private Shared Function GetTempletScript(ByVal className As String, ByVal lng As CodeLanguage, ByVal sqlselect As String, ByVal html As String, ByVal tagName As String) As String
        Dim objTypeBase As Type = GetType(SQLTagBase)
        Dim objAssBase As System.Reflection.Assembly = objTypeBase.Assembly
        Dim name As String = objTypeBase.Namespace
        If (lng And CodeLanguage.VB) = CodeLanguage.VB Then
            name &= ".VB.txt"
        Else
            If (lng And CodeLanguage.CSharp) <> CodeLanguage.CSharp Then
                Throw New NotSupportedException()
            End If
            name &= ".CSharp.txt"
        End If
        Dim strScript As String
        Using source As Stream = objAssBase.GetManifestResourceStream(name)
            Using sr As New StreamReader(source)
                strScript = sr.ReadToEnd()
                strScript = Regex.Replace(strScript, "\[TC:Class\]", className, RegexOptions.IgnoreCase)
                strScript = Regex.Replace(strScript, "\[TC:Name\]", tagName, RegexOptions.IgnoreCase)
                strScript = Regex.Replace(strScript, "\[TC:Language\]", lng.ToString(), RegexOptions.IgnoreCase)
                strScript = Regex.Replace(strScript, "\[TC:Html\]", DynamicTag.ConvertScript(html, lng), RegexOptions.IgnoreCase)
                ' The SQL is always converted as VbAspx, whatever language was chosen for the
                ' html.
                strScript = Regex.Replace(strScript, "\[TC:SQLSelect\]", DynamicTag.ConvertScript(sqlselect, CodeLanguage.VbAspx), RegexOptions.IgnoreCase)
            End Using
        End Using
        Return strScript
    End Function

    Private Shared Function replaceInnerScript1(ByVal match As Match) As String
        ' Turns an expression block into a closing literal, the expression and a reopening
        ' literal, using the marker in place of quotes so step 111 leaves them alone.
        Return "[" & ChrW(8220) & "] & " & match.Groups(1).Value.Replace("""", "[" & ChrW(8220) & "]") & " & [" & ChrW(8220) & "]"
    End Function

    Private Shared Function replaceInnerScript2(ByVal match As Match) As String
        ' Puts a statement block on its own @ lines, splitting on colons so each statement gets a
        ' separate line.
        Return vbCrLf & "@" & match.Groups(1).Value.Replace(":", vbCrLf & "@").Replace("""", "[" & ChrW(8220) & "]") & vbCrLf
    End Function

    Public Sub SetParams(ByVal args As Object())
        Me._args = args
    End Sub

    ''' <summary>
    ''' Returns Nothing when no arguments were set or the index is out of range, so with two
    ''' arguments Input(2) and Input(-1) both give Nothing.
    ''' </summary>
    Public Function Input(ByVal index As Integer) As Object
        If Me._args Is Nothing Then
            Return Nothing
        End If
        If index < 0 OrElse index >= Me._args.Length Then
            Return Nothing
        End If
        Return Me._args(index)
    End Function
End Class
