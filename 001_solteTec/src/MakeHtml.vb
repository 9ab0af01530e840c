' Queues and runs jobs that turn the site's dynamic .aspx pages into static .html files, and
' schedules a daily rebuild of all of them. Builders such as MakeAllIndex, AddClassTask,
' AddAllChannelByColumn and MakeArticle describe the work as MakeTask objects, mostly a SQL query
' of IDs plus a page prefix. They append these to the shared makingTask queue through AddTask or
' AddTaskList. StartupMakeHtml starts the first runnable task at the head of the queue, and every
' queued task gets StartupMakeHtml as its MakeFinished delegate so work can move on task by task.
' StartupMakeTime arms a one-shot timer from the MakeHtmlTime setting, and GetColumnHtml supplies
' the static file-name scheme used both for generating and for deleting pages.
Imports System.ComponentModel
Imports System.Timers
Imports System.IO
Imports solteTec.Common.FunctionClass.AppFun
Imports System.Threading

Public Class MakeHtml

    ''' <summary>
    ''' 每页生成的间隔秒数
    ''' </summary>
    Public Shared MakeSleep As Integer = 2

    ''' <summary>
    ''' 生成页码时的页间隔
    ''' </summary>
    Public Shared IntervalPages As Integer = 10
    Public Shared ExceptionStop As Boolean = False


#Region "自动生成时间"


    ''' <summary>
    ''' One-shot timer for the next scheduled full rebuild; Nothing whenever no valid time is
    ''' configured, which IsUsable relies on.
    ''' </summary>
    Private Shared mkTimer As Timers.Timer

    ''' <summary>
    ''' Reads the configured time of day, puts it on today's date, and arms the timer for the next
    ''' occurrence; with an empty or unparsable setting it drops the timer and leaves the active
    ''' flag off.
    ''' </summary>
    Public Shared Sub StartupMakeTime()
        ' Cleared first so that either early return below leaves the flag False; it is set True
        ' only once the timer is armed.
        SetActive(False)

        Dim tmStr As String
        Dim tmRet As DateTime
        Dim timeResolve As Object

        tmStr = AppConst.GetValue("MakeHtmlTime", Nothing)
        If IsNull(tmStr) Then
            Reset()
            Return
        End If

        ' The setting holds only a time, so today's date is prefixed before parsing, e.g. "03:00"
        ' becomes today's date followed by " 03:00".
        tmStr = DateTime.Today.ToString("yyyy-MM-dd") & " " & tmStr

        timeResolve = DateTime.TryParse(tmStr, tmRet)
        If Not timeResolve Then
            Reset()
            Return
        End If


        ' A time already past, or less than 10 seconds ahead, moves to tomorrow, e.g. setting
        ' 03:00 at 10:00 gives tomorrow 03:00; this also keeps the interval at 10 seconds or more.
        If tmRet <= DateTime.Now.AddSeconds(10) Then
            tmRet = tmRet.AddDays(1)
        End If
        ' The handler is attached only when a new timer is created; Reset sets the field to
        ' Nothing, so a later call builds a fresh timer and attaches it again.
        If mkTimer Is Nothing Then
            mkTimer = New Timers.Timer()
            AddHandler mkTimer.Elapsed, AddressOf mkTimer_Elapsed
        End If

        ' Whole seconds until the target, converted to milliseconds, e.g. 17 hours gives
        ' 61,200,000.
        mkTimer.Interval = DateDiff(DateInterval.Second, DateTime.Now, tmRet) * 1000
        ' Fires once; mkTimer_Elapsed re-arms it through StartupMakeTime, which rereads the
        ' setting, so a changed time takes effect on the next cycle.
        mkTimer.AutoReset = False
        mkTimer.Enabled = True

        SetActive(True)
    End Sub


    ''' <summary>
    ''' Closes and releases the timer so that IsUsable no longer sees an armed timer.
    ''' </summary>
    Private Shared Sub Reset()
        If mkTimer Is Nothing Then Return
        mkTimer.Close()
        mkTimer.Dispose()
        mkTimer = Nothing
    End Sub
    ''' <summary>
    ''' Runs on a timer thread: stops the timer, queues the full rebuild, then schedules the next
    ''' day's run.
    ''' </summary>
    Private Shared Sub mkTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)
        mkTimer.Enabled = False
        MakeAll()
        StartupMakeTime()
    End Sub

    '定时生成时，重新生成所有键值对应的网页文件
    '包括：
    '首页、全部栏目、全部商机信息
    Private Shared Sub MakeAll()
        ' Every builder here is called with startup off, so nothing runs until StartupMakeHtml at
        ' the end; the call order fixes the queue order: home pages, column pages, detail pages,
        ' then articles.
        MakeAllIndex(False)
        AddClassTask("Info", "商业机会", Nothing, False)
        AddClassTask("Products", "产品展厅", Nothing, False)
        AddClassTask("Shopping", "订购中心", Nothing, False)
        AddClassTask("Company", "企业大全", Nothing, False)
        AddInfoClassTask(False)
        ' Each detail task is driven by a query returning the IDs of the records whose pages it
        ' renders.
        AddTask(New MakeTask("生成所有商机信息", "Info", FilePrefix_Detail, "SELECT id FROM Asean_Info WHERE i_unit>0", Nothing, True), False)
        AddTask(New MakeTask("生成所有产品信息", "Products", FilePrefix_Detail, "SELECT id FROM Asean_Productscn WHERE P_safe=0 AND P_unit>0 AND isprice=0", Nothing, True), False)
        AddTask(New MakeTask("生成所有订购信息", "Shopping", FilePrefix_Detail, "SELECT id FROM Asean_Productscn WHERE P_safe=0 AND P_unit>0 AND isprice=1", Nothing, True), False)
        AddTask(New MakeTask("生成所有企业信息", "Company", FilePrefix_Detail, "SELECT id FROM Asean_Company", Nothing, True), False)
        AddTask(New MakeTask("生成所有分类信息", "Classad", FilePrefix_Detail, "SELECT Adid As ID FROM Asean_classad", Nothing, True), False)
        MakeArticle(Nothing, False, False)
        StartupMakeHtml()
    End Sub


#End Region

    ''' <summary>
    ''' GetColumnHtml combines these prefixes into names of the form
    ''' prefix_id[_type][_view][_page].html.
    ''' </summary>
    Public Const FileExt As String = ".html"
    Public Const FileSplit As String = "_"
    Public Const FilePrefix_List As String = "list"
    Public Const FilePrefix_Sort As String = "sort"
    Public Const FilePrefix_Three As String = "three"
    Public Const FilePrefix_Detail As String = "detail"
    Public Const FilePrefix_Search As String = "search"

#Region "删除指定静态文件"
    ''' <summary>
    ''' 删除指定的静态html文件。
    ''' </summary>
    ''' <param name="channel">频道所在的目录。</param>
    ''' <param name="pageName">文件名。</param>
    ''' <param name="columnId">栏目ID。</param>
    ''' <param name="iType">信息类型。</param>
    Public Shared Sub DeleteHtmlPage(ByVal channel As String, ByVal pageName As String, ByVal columnId As Object, Optional ByVal iType As Object = Nothing)
        ' Builds the path from the site root, the channel folder and the file name without view or
        ' page, e.g. channel "Info", "list", column 5, type 1 gives Info\list_5_1.html.
        Dim deletingFile = Path.Combine(AppConst.SiteRootPath, channel)
        deletingFile = Path.Combine(deletingFile, GetColumnHtml(pageName, columnId, iType, Nothing, Nothing))

        If File.Exists(deletingFile) Then
            ' Clears attributes such as read-only first, since File.Delete fails on a read-only
            ' file.
            File.SetAttributes(deletingFile, FileAttributes.Normal)
            File.Delete(deletingFile)
        End If
    End Sub
#End Region

#Region "首页"

    ''' <summary>
    ''' Puts all home pages into a single task: six fixed channel index pages plus one index page
    ''' per enabled row of Asean_channel.
    ''' </summary>
    Public Shared Sub MakeAllIndex(Optional ByVal startupMake As Boolean = True)

        Dim entry As MakeTask = New MakeTask("生成所有频道首页")
        entry.AddMakeEntity("index.aspx", "index.html", True, False, Nothing)
        entry.AddMakeEntity("Info/index.aspx", "Info/index.html", True, False, Nothing)
        entry.AddMakeEntity("Company/index.aspx", "Company/index.html", True, False, Nothing)
        entry.AddMakeEntity("Products/index.aspx", "Products/index.html", True, False, Nothing)
        entry.AddMakeEntity("Shopping/index.aspx", "Shopping/index.html", True, False, Nothing)
        entry.AddMakeEntity("classad/index.aspx", "Classad/index.html", True, False, Nothing)

        Dim sql As String = "SELECT id, C_dir, Channeltype FROM Asean_channel WHERE Isdisabled=0"
        Dim rst As ADODB.Recordset = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        While Not rst.EOF
            Dim channelType As String, channelDir As String
            Dim channelId As Integer = rst.Fields("id").Value
            channelDir = rst.Fields("C_dir").Value
            channelType = LCase(rst.Fields("Channeltype").Value)
            ' Each enabled channel adds its folder's index page, e.g. C_dir "news" maps
            ' news/index.aspx to news/index.html.
            entry.AddMakeEntity(channelDir & "/index.aspx", channelDir & "/index.html", True, False, Nothing)
            rst.MoveNext()
        End While
        rst.Close()

        AddTask(entry, startupMake)
    End Sub

#End Region

#Region "Info,Products,Shopping,Company,classad"

    ''' <summary>
    ''' Regenerates one column page in four channels, plus the Info channel's version for each of
    ''' the six info types, all as a single task.
    ''' </summary>
    Public Shared Sub AddAllChannelByColumn(ByVal pageName As String, ByVal columnId As Object, Optional ByVal startupMake As Boolean = True)
        Dim staticPath
        Dim task As MakeTask = New MakeTask("生成所有频道栏目" & pageName & "." & columnId)

        staticPath = GetColumnHtml(pageName, columnId, Nothing, Nothing, Nothing)
        ' Begins with "/" so it can be appended to each channel folder, e.g. "list" and 7 give
        ' Info/list.aspx?id=7 mapped to Info/list_7.html.
        Dim dynamicPath = "/" & pageName & ".aspx?id=" & columnId

        task.AddMakeEntity("Info" & dynamicPath, "Info/" & staticPath, True, False, Nothing)
        task.AddMakeEntity("Company" & dynamicPath, "Company/" & staticPath, True, False, Nothing)
        task.AddMakeEntity("Products" & dynamicPath, "Products/" & staticPath, True, False, Nothing)
        task.AddMakeEntity("Shopping" & dynamicPath, "Shopping/" & staticPath, True, False, Nothing)

        ' The Info channel also gets one page per info type: the type value is appended as the
        ' i_type query value and also becomes the file-name type segment.
        dynamicPath = "Info/" & pageName & ".aspx?id=" & columnId & "&i_type="

        task.AddMakeEntity(dynamicPath & i_Type.供应, "Info/" & GetColumnHtml(pageName, columnId, i_Type.供应, Nothing, Nothing), True, False, Nothing)
        task.AddMakeEntity(dynamicPath & i_Type.求购, "Info/" & GetColumnHtml(pageName, columnId, i_Type.求购, Nothing, Nothing), True, False, Nothing)
        task.AddMakeEntity(dynamicPath & i_Type.合作, "Info/" & GetColumnHtml(pageName, columnId, i_Type.合作, Nothing, Nothing), True, False, Nothing)
        task.AddMakeEntity(dynamicPath & i_Type.代理, "Info/" & GetColumnHtml(pageName, columnId, i_Type.代理, Nothing, Nothing), True, False, Nothing)
        task.AddMakeEntity(dynamicPath & i_Type.库存, "Info/" & GetColumnHtml(pageName, columnId, i_Type.库存, Nothing, Nothing), True, False, Nothing)
        task.AddMakeEntity(dynamicPath & i_Type.加工, "Info/" & GetColumnHtml(pageName, columnId, i_Type.加工, Nothing, Nothing), True, False, Nothing)

        AddTask(task, startupMake)
    End Sub

    'iType  1 2 3 4 5 6
    '商机信息有6种类型，但其他为1种。目前仅商机信息分类，使用子栏目。
    '其他分类直接使用子栏目
    Public Shared Sub AddInfoClassTask(Optional ByVal startupMake As Boolean = True)
        ' Six info types times the three class levels per AddClassTask give 18 queued tasks,
        ' started at most once at the end.
        AddClassTask("Info", "供应商机", i_Type.供应, False)
        AddClassTask("Info", "求购商机", i_Type.求购, False)
        AddClassTask("Info", "合作商机", i_Type.合作, False)
        AddClassTask("Info", "代理商机", i_Type.代理, False)
        AddClassTask("Info", "库存商机", i_Type.库存, False)
        AddClassTask("Info", "加工商机", i_Type.加工, False)
        If (startupMake) Then StartupMakeHtml()
    End Sub

    ''' <summary>
    ''' Queues three tasks that render list_, sort_ and three_ pages for every ID in the big, small
    ''' and third-level class tables; each AddTask passes False so the queue starts only once.
    ''' </summary>
    Public Shared Sub AddClassTask(ByVal channel As String, ByVal channelName As String, Optional ByVal iType As Object = Nothing, Optional ByVal startupMake As Boolean = True)
        AddTask(New MakeTask("生成" & channelName & "大类栏目", channel, FilePrefix_List, "SELECT ID FROM Asean_BigClass", iType, True), False)
        AddTask(New MakeTask("生成" & channelName & "子类栏目", channel, FilePrefix_Sort, "SELECT ID FROM Asean_SmallClass", iType, True), False)
        AddTask(New MakeTask("生成" & channelName & "三类栏目", channel, FilePrefix_Three, "SELECT ID FROM Asean_ThreeClass", iType, True), False)
        If (startupMake) Then StartupMakeHtml()
    End Sub

#End Region

#Region "article"
    ''' <summary>
    ''' Queues article index, column and detail tasks for enabled channels, optionally limited to a
    ''' comma-separated ID list.
    ''' </summary>
    Public Shared Sub MakeArticle(Optional ByVal channelids As String = Nothing, Optional ByVal makeIndex As Boolean = True, Optional ByVal startupMake As Boolean = True)
        Dim sql As String = "SELECT id, C_dir, C_name,Channeltype FROM Asean_channel WHERE Isdisabled=0"
        If NotNull(channelids) Then
            Dim idList As New List(Of String)
            ' Only parts that parse as integers reach the SQL text, e.g. "3, x,5," becomes " AND
            ' ID IN (3,5)".
            For Each idPart As String In channelids.Trim(","c).Split(","c)
                Dim idValue As Integer
                If Integer.TryParse(idPart.Trim(), idValue) Then idList.Add(idValue.ToString())
            Next
            ' With no valid ID the filter becomes IN (0), which matches only a channel whose ID is
            ' 0.
            If idList.Count = 0 Then idList.Add("0")
            sql &= " AND ID IN (" & String.Join(",", idList) & ")"
        End If


        Dim rst As ADODB.Recordset
        Dim tasks As IList(Of MakeTask) = New List(Of MakeTask)

        '频道首页
        Dim entry As MakeTask

        Dim channelType As String, channelDir As String, channelName As String
        Dim channelId As Integer

        entry = New MakeTask("生成所有文章首页")
        ' The index task is always built and filled below, but it is queued only when makeIndex is
        ' True.
        If makeIndex Then tasks.Add(entry)

        rst = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        While Not rst.EOF
            channelId = rst.Fields("id").Value
            channelDir = rst.Fields("C_dir").Value
            channelType = LCase(rst.Fields("Channeltype").Value)
            channelName = rst.Fields("C_name").Value

            entry.AddMakeEntity(channelDir & "/index.aspx", channelDir & "/index.html", False, True, Nothing)

            '栏目
            sql = "SELECT ID FROM Asean_" & channelType & "bigclass" & IIf(channelType = "article", " WHERE Channelid=" & channelId, "")
            tasks.Add(New MakeTask("生成" & channelName & "栏目", channelDir, FilePrefix_List, sql, Nothing, True))

            '信息
            sql = "SELECT ID FROM Asean_" & channelType & " WHERE Deled=0 AND Passed=1 " & IIf(channelType = "article", " AND Channelid=" & channelId, "")
            tasks.Add(New MakeTask("生成" & channelName & "信息", channelDir, FilePrefix_Detail, sql, Nothing, True))

            rst.MoveNext()
        End While

        rst.Close()
        rst = Nothing
        AddTaskList(tasks, startupMake)
    End Sub

#End Region

#Region "以下是其他任务管理"

    ''' <summary>
    ''' Shared work queue; index 0 is the task being run, reported by CurrentTask, and every change
    ''' is made under SyncLock on this list.
    ''' </summary>
    Private Shared makingTask As IList(Of MakeTask) = New List(Of MakeTask)


    Public Shared Sub AddTask(ByVal task As MakeTask, Optional ByVal startupMake As Boolean = True)
        ' Tasks with nothing to generate are dropped without being queued.
        If Not task.HasTask Then Return

        ' The delegate handed to the task is StartupMakeHtml, so when the task invokes it the next
        ' queued task can start.
        task.MakeFinished = New ThreadStart(AddressOf StartupMakeHtml)
        SyncLock makingTask
            makingTask.Add(task)
        End SyncLock
        If startupMake Then StartupMakeHtml()
    End Sub

    Public Shared Sub AddTaskList(ByVal tasks As IList(Of MakeTask), Optional ByVal startupMake As Boolean = True)
        Dim hasTask As Boolean = False
        For Each t As MakeTask In tasks
            If t.HasTask Then
                hasTask = True
                t.MakeFinished = New ThreadStart(AddressOf StartupMakeHtml)
                SyncLock makingTask
                    makingTask.Add(t)
                End SyncLock
            End If
        Next
        ' Starts the queue only if at least one task was actually added.
        If startupMake AndAlso hasTask Then StartupMakeHtml()
    End Sub

    ''' <summary>
    ''' Scans the queue at most once by its starting count: finished or cancelled heads are removed,
    ''' suspended ones rotate to the end, and the first runnable head is started and left in place.
    ''' E.g. [finished A, suspended B, C] becomes [C, B] with C started.
    ''' </summary>
    Public Shared Sub StartupMakeHtml()
        SyncLock makingTask

            Dim remainCount = makingTask.Count
            ' The count bound stops the loop when every task is suspended; each is rotated once,
            ' so the original order comes back and nothing starts.
            While remainCount > 0

                remainCount -= 1
                Dim task As MakeTask = makingTask(0)

                If task.IsFinished OrElse task.IsCancel Then
                    makingTask.RemoveAt(0)
                    Continue While
                End If

                If task.IsSuspend Then
                    makingTask.RemoveAt(0)
                    makingTask.Add(task)
                    Continue While
                End If
                task.StartTask()
                Return

            End While

        End SyncLock
    End Sub


    ''' <summary>
    ''' Case-insensitive: detail, list, sort and three pass, so "List" is accepted; any other name,
    ''' including the search prefix, throws.
    ''' </summary>
    Public Shared Sub ValidatePageName(ByVal pageName As String)
        If String.Compare(pageName, FilePrefix_Detail, True) = 0 Then
        ElseIf String.Compare(pageName, FilePrefix_List, True) = 0 Then
            Return
        ElseIf String.Compare(pageName, FilePrefix_Sort, True) = 0 Then
            Return
        ElseIf String.Compare(pageName, FilePrefix_Three, True) = 0 Then
            Return
        Else
            Throw New NotSupportedException("无效的页面类型：" & pageName)
        End If
    End Sub

    ''' <summary>
    ''' With cancelAll it walks from the last index down to 0, so removals never shift indices still
    ''' to be visited; otherwise only the head task is cancelled. Nothing here starts the next task.
    ''' </summary>
    Public Shared Sub Cancel(Optional ByVal cancelAll As Boolean = True)
        SyncLock makingTask
            If makingTask.Count = 0 Then Return
            Dim index As Integer = IIf(cancelAll, makingTask.Count - 1, 0)
            While index >= 0
                makingTask(index).Cancel()
                makingTask.RemoveAt(index)
                index -= 1
            End While
        End SyncLock
    End Sub

    Public Shared Sub Suspend(Optional ByVal suspendAll As Boolean = True)
        SyncLock makingTask
            If makingTask.Count = 0 Then Return
            ' Suspends either every task or only the head; suspended tasks stay queued and
            ' StartupMakeHtml rotates past them.
            Dim lastIndex = IIf(suspendAll, makingTask.Count - 1, 0)
            For index As Integer = 0 To lastIndex
                makingTask(index).Suspend()
            Next
        End SyncLock
    End Sub

    ''' <summary>Clears the suspended state of every queued task and starts the queue again.</summary>
    Public Shared Sub ResumeAll()
        SyncLock makingTask
            For Each t As MakeTask In makingTask
                t.ResumeTask(False)
            Next
        End SyncLock
        ' Called after the lock is released so a resumed head task can be started.
        StartupMakeHtml()
    End Sub

    Public Shared Sub SetActive(ByVal active As Boolean)
        ' Persisted flag that IsUsable falls back to when no timer is armed.
        AppConst.SetValue("MakeHtmlActive", active, False)
    End Sub

    ''' <summary>
    ''' Builds an HTML status fragment, e.g. 3 tasks with 1 suspended reports 3 tasks, 1 paused,
    ''' followed by the head task's progress text.
    ''' </summary>
    Public Shared Function GetMakeInfo()
        Dim info As String = "<div>共有 <font color='red'><strong>" & makingTask.Count & "</strong></font> 个生成任务。"
        Dim pausedCount
        SyncLock makingTask
            If makingTask.Count > 0 Then
                pausedCount = 0
                For Each t As MakeTask In makingTask
                    If t.IsSuspend Then pausedCount += 1
                Next
                If pausedCount > 0 Then info = info & "其中 <font color='red'><strong>" & pausedCount & "</strong></font> 个任务处理暂停状态。"
                info = info & CurrentTask.GetProcessInfo()
            End If
        End SyncLock
        info = info & "</div>"
        Return info
    End Function

#End Region

#Region "GetUriForColumn"

    Public Shared Function GetListHtml(ByVal bigClassId, Optional ByVal iType = Nothing, Optional ByVal view = Nothing, Optional ByVal page = Nothing) As String
        Return GetColumnHtml(FilePrefix_List, bigClassId, iType, view, page)
    End Function

    Public Shared Function GetSortHtml(ByVal smallClassId, Optional ByVal iType = Nothing, Optional ByVal view = Nothing, Optional ByVal page = Nothing) As String
        Return GetColumnHtml(FilePrefix_Sort, smallClassId, iType, view, page)
    End Function

    Public Shared Function GetThreeHtml(ByVal threeClassId, Optional ByVal iType = Nothing, Optional ByVal view = Nothing, Optional ByVal page = Nothing) As String
        Return GetColumnHtml(FilePrefix_Three, threeClassId, iType, view, page)
    End Function

    ''' <summary>
    ''' Uses IsNull's two-argument form to fall back to the detail prefix when no page name is
    ''' given.
    ''' </summary>
    Public Shared Function GetDetailHtml(ByVal detailId, Optional ByVal pageName = Nothing) As String
        Return GetColumnHtml(IsNull(pageName, FilePrefix_Detail), detailId, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Joins the parts with "_" and appends .html, skipping absent parts, e.g. ("list", 12, 1,
    ''' Nothing, 3) gives list_12_1_3.html.
    ''' </summary>
    Friend Shared Function GetColumnHtml(ByVal pageName, ByVal columnId, Optional ByVal iType = Nothing, Optional ByVal view = Nothing, Optional ByVal pageNum = Nothing) As String
        Dim ret
        ret = pageName & "_" & columnId

        If Not iType Is Nothing Then ret &= "_" & iType

        If Not view Is Nothing Then ret &= "_" & view

        ' Page 1 or an absent page adds no suffix, so the first page of a column is list_12_1.html
        ' rather than list_12_1_1.html.
        If Not pageNum Is Nothing AndAlso IsNull(pageNum, 1) > 1 Then ret &= "_" & pageNum

        ret &= FileExt

        Return ret
    End Function

#End Region

    ''' <summary>
    ''' 获取正在生成的任务。
    ''' </summary>
    Public Shared ReadOnly Property CurrentTask() As MakeTask
        Get
            ' The head of the queue is the task StartupMakeHtml last started.
            If makingTask.Count = 0 Then Return Nothing
            Return makingTask(0)
        End Get
    End Property

    ''' <summary>
    ''' True while any queued task reports itself busy.
    ''' </summary>
    Public Shared ReadOnly Property IsBusy() As Boolean
        Get
            SyncLock makingTask
                For Each t As MakeTask In makingTask
                    If t.IsBusy Then Return True
                Next
            End SyncLock
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Busy and heavily loaded: more than 10 queued tasks, or more than 50 items counted by the
    ''' head task's MakingCount.
    ''' </summary>
    Public Shared ReadOnly Property VeryBusy() As Boolean
        Get
            If Not IsBusy Then Return False
            If makingTask.Count > 10 Then Return True
            If CurrentTask.MakingCount > 50 Then Return True
            Return False
        End Get
    End Property

    Public Shared ReadOnly Property IsUsable() As Boolean
        Get
            ' Usable when a scheduled rebuild is armed, or otherwise when the persisted active
            ' flag is true.
            If mkTimer IsNot Nothing AndAlso mkTimer.Enabled Then Return True
            Return IsTrue(AppConst.GetValue("MakeHtmlActive", Nothing))
        End Get
    End Property

End Class
