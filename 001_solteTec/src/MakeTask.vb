Imports System.Threading
Imports ADODB

''' <summary>表示一批需要生成的任务</summary>
Public Class MakeTask

#Region "生成任务管理"


    ''' <summary>
    ''' Holds the task state as a combination of MakeAction flags, starting at None. Activity bits
    ''' (AddEntity, MakeHtml, Finished) are set and cleared independently of the control bits
    ''' (Cancel, Suspend).
    ''' </summary>
    Dim currentAction As MakeAction
    ''' <summary>表示生成任务的操作枚举。</summary>
    <Flags()> Public Enum MakeAction
        None = 0
        ''' <summary>取消生成任务。</summary>
        Cancel = 1
        ''' <summary>暂停生成任务。</summary>
        Suspend = 2
        ''' <summary>正在枚举需要生成的页面。</summary>
        AddEntity = 4
        ''' <summary>正在生成页面。</summary>
        MakeHtml = 8
        ''' <summary>生成页面结束。</summary>
        Finished = 16
    End Enum

    ''' <summary>
    ''' makingList is the queue of pages still to generate. madeList collects pages already
    ''' processed. Each list is used as its own lock wherever the worker thread and callers touch it
    ''' together.
    ''' </summary>
    Dim makingList As IList(Of MakeEntity), madeList As IList(Of MakeEntity)

    ''' <summary>
    ''' These are the batch parameters stored by SetBatchTask and consumed by StartTaskCore. While
    ''' sqlSelect is set, StartTask enumerates the query before generating.
    ''' </summary>
    Dim channel, sqlSelect, pageName As String, overExists As Object, iType As Object

    ''' <summary>
    ''' 获取总共需要生成的页面数。
    ''' </summary>
    Public ReadOnly Property TotalCount() As Integer
        Get
            Return MadeCount + MakingCount
        End Get
    End Property
    ''' <summary>获取已经生成的页面个数。</summary>
    Public ReadOnly Property MadeCount() As Integer
        Get
            Return madeList.Count
        End Get
    End Property
    ''' <summary>获取等待生成的页面个数。</summary>
    Public ReadOnly Property MakingCount() As Integer
        Get
            Return makingList.Count
        End Get
    End Property
    ''' <summary>获取一个值，指示是否存在需要生成的任务（表示是否有生成任务可执行）。</summary>
    Public ReadOnly Property HasTask() As Boolean
        Get
            ' Reports true when pages are queued or when a batch query is still waiting to be
            ' enumerated.
            Return MakingCount <> 0 OrElse AppFun.NotNull(sqlSelect)
        End Get
    End Property
    Public ReadOnly Property IsBusy() As Boolean
        Get
            ' Returns false once the task is cancelled, suspended or finished, so StartTask can
            ' launch a new run. Otherwise it returns true while an enumeration or generation bit
            ' is set.
            If Not CanContinue OrElse IsFinished Then Return False Else Return (currentAction And (MakeAction.AddEntity Or MakeAction.MakeHtml)) <> 0
        End Get
    End Property

    Public ReadOnly Property IsSuspend() As Boolean
        Get
            Return (currentAction And MakeAction.Suspend) = MakeAction.Suspend
        End Get
    End Property

    Private ReadOnly Property CanContinue() As Boolean
        Get
            ' Returns true only when neither Cancel nor Suspend is set. Both worker loops check it
            ' before each step, so a request takes effect between pages.
            Return (currentAction And (MakeAction.Cancel Or MakeAction.Suspend)) = MakeAction.None
        End Get
    End Property

    Public ReadOnly Property IsCancel() As Boolean
        Get
            Return (currentAction And MakeAction.Cancel) = MakeAction.Cancel
        End Get
    End Property
    Public ReadOnly Property IsFinished() As Boolean
        Get
            ' IsFinished needs all three bits. StartMakeCore sets AddEntity and MakeHtml on entry
            ' and adds Finished only on a normal end, so a stopped run never reads as finished.
            Dim curValue As Object = MakeAction.AddEntity Or MakeAction.MakeHtml Or MakeAction.Finished
            Return (currentAction And curValue) = curValue
        End Get
    End Property
#End Region

#Region "生成页面方法"

    Private taskName As String
    ''' <summary>获取或设置生成任务的名称。</summary>
    Public Property Name() As String
        Get
            Return taskName
        End Get
        Set(ByVal value As String)
            taskName = value
        End Set
    End Property

    Public Sub New(ByVal taskName As String)
        ' Creates both lists here, because every count and the worker loops dereference them.
        Me.taskName = taskName : makingList = New List(Of MakeEntity)() : madeList = New List(Of MakeEntity)()
    End Sub

    Public Sub New(ByVal taskName As String, ByVal channel As String, ByVal pageName As String, ByVal sql As String, ByVal iType As Object, ByVal overExists As Boolean)
        Me.New(taskName)
        SetBatchTask(channel, pageName, sql, iType, overExists)
    End Sub

    Public Sub SetBatchTask(ByVal channel As String, ByVal pageName As String, ByVal sql As String, ByVal iType As Object, ByVal overExists As Boolean)
        ' Checks the page name before any batch field is overwritten.
        MakeHtml.ValidatePageName(pageName)
        Me.channel = channel : Me.pageName = pageName : sqlSelect = sql : Me.overExists = overExists : Me.iType = iType
    End Sub

    Public Sub StartTask()
        If IsBusy Then Exit Sub
        ' Clears Cancel, Suspend and Finished so that a stopped or completed task can run again.
        ' The activity bits are left for the worker to set.
        Me.currentAction = Me.currentAction And (Not (MakeAction.Cancel Or MakeAction.Suspend Or MakeAction.Finished))
        Dim th As Threading.Thread
        ' A pending query takes priority: its rows are queued first and then generated. Without a
        ' query, only the pages already queued are generated. In both cases the work runs on a new
        ' thread, so this method returns at once.
        If AppFun.NotNull(sqlSelect) Then
            th = New Threading.Thread(AddressOf StartTaskCore)
        Else
            th = New Threading.Thread(AddressOf StartMakeCore)
        End If
        th.Start()
    End Sub

    Private Sub StartTaskCore()
        Try
        Dim rst As Recordset = Nothing
        Me.currentAction = Me.currentAction Or MakeAction.AddEntity
        Try
            If AppFun.IsNull(channel) Then Throw New ArgumentNullException("频道类型不允许为空！")
            Dim tmp = AppConst.SiteRootPath & channel
            If Not IO.Directory.Exists(tmp) Then Throw New ArgumentOutOfRangeException("无效的频道类型！")
            ' Builds URL and file templates whose {0} is filled with each row's first column. For
            ' example, with channel "news", page "show" and id 5, the source becomes
            ' "news/show.aspx?id=5".
            Dim srcurl = channel & "/" & pageName & ".aspx?id={0}"
            Dim dests = channel & "/" & MakeHtml.GetColumnHtml(pageName, "{0}", iType, Nothing, Nothing)
            ' Clearing the queue here drops any pages queued before the batch starts. Records are
            ' then read read-only through DBMS.Execute.
            makingList.Clear() : rst = DBMS.Execute(sqlSelect, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            While Not rst.EOF AndAlso CanContinue
                Dim u = String.Format(srcurl, CObj(rst.Fields(0).Value)), s = String.Format(dests, CObj(rst.Fields(0).Value))
                Me.AddMakeEntity(u, s, overExists)
                rst.MoveNext()
            End While
        Finally
            If Not rst Is Nothing Then rst.Close() : rst = Nothing
            ' After a complete enumeration, the batch fields are cleared so a later StartTask goes
            ' straight to generation. Generation then continues on this same thread.
            If Me.CanContinue Then
                Me.sqlSelect = Nothing : Me.channel = Nothing : Me.pageName = Nothing
                StartMakeCore()
            Else
                ' A cancel or suspend during enumeration discards the partially built queue. The
                ' callback is then raised without generating anything.
                makingList.Clear()
                Me.currentAction = Me.currentAction And Not MakeAction.AddEntity
                Dim th As New Threading.Thread(MakeFinished)
                th.Start()
            End If
        End Try
        Catch ex As Exception
            AppFun.WriteException(ex)
            ' Logs the error and drops the activity bits so IsBusy stops reporting work, unless
            ' the run had already finished.
            If Not IsFinished Then Me.currentAction = Me.currentAction And Not (MakeAction.AddEntity Or MakeAction.MakeHtml)
        End Try
    End Sub

    ''' <summary>
    ''' This callback is started on a new thread at the end of every run. It has to be assigned
    ''' before StartTask is called.
    ''' </summary>
    Friend MakeFinished As ThreadStart
    ''' <summary>添加要生成的页面。</summary>
    ''' <param name="strUrl">要生成的页面地址(相对于网站的地址)。</param>
    ''' <param name="strFile">生成html文件存放的相对路径(相对于网站的路径)。</param>
    ''' <param name="strHtml">要保存到文件中的内容，可选。</param>
    ''' <param name="overwriteFile">如果文件存在是否覆盖原文件，默认为true。</param>
    ''' <param name="checkList">是否检查重复(相同页面会重复生成)。</param>
    Public Sub AddMakeEntity(ByVal strUrl As String, Optional ByVal strFile As String = Nothing, Optional ByVal overwriteFile As Boolean = True, Optional ByVal checkList As Boolean = False, Optional ByVal strHtml As String = Nothing)
        SyncLock makingList
            If checkList Then
                For Each m As MakeEntity In makingList
                    ' Duplicates are detected only by a case-insensitive URL match. File path and
                    ' content are ignored.
                    If String.Compare(m.Url, strUrl, True) = 0 Then Exit Sub
                Next
            End If
            makingList.Add(New MakeEntity(strUrl, strFile, strHtml, overwriteFile))
        End SyncLock
        ' The pause happens outside the lock, so the generating thread can take the list between
        ' additions.
        Threading.Thread.Sleep(10)
    End Sub
    ''' <summary>添加要生成的栏目页面。</summary>
    ''' <param name="channel">频道名。</param>
    ''' <param name="pageName">页面名称</param>
    ''' <param name="columnId">栏目编号。</param>
    ''' <param name="overwriteFile">如果文件存在是否覆盖原文件，默认为true。</param>
    ''' <param name="checkList">是否检查重复(相同页面会重复生成)。</param>
    Public Sub AddColumnEntity(ByVal channel As String, ByVal pageName As String, ByVal columnId As Object, Optional ByVal overwriteFile As Boolean = True, Optional ByVal checkList As Boolean = False)
        ' The column id is concatenated as is. MakeHtml.GetColumnHtml receives the same id to name
        ' the output file.
        Dim uri = channel & "/" & pageName & ".aspx?id=" & columnId
        Dim filePath = channel & "/" & MakeHtml.GetColumnHtml(pageName, columnId, Nothing, Nothing, Nothing)
        AddMakeEntity(uri, filePath, overwriteFile, checkList)
    End Sub

    Private Sub StartMakeCore()
        ' Resets Cancel and Suspend and marks both activity bits. This means the call from
        ' StartTaskCore also clears any request that arrived in between.
        Me.currentAction = (Me.currentAction And Not (MakeAction.Cancel Or MakeAction.Suspend)) Or MakeAction.AddEntity Or MakeAction.MakeHtml
        Try
            While makingList.Count > 0 AndAlso CanContinue
                Dim m As MakeEntity = Nothing
                SyncLock makingList
                    ' The count is checked again under the lock because Cancel can empty the list
                    ' after the loop test. The head item is only peeked, so it still counts as
                    ' pending and shows as current while it is made.
                    If makingList.Count = 0 Then Exit While
                    m = makingList(0)
                End SyncLock
                Try
                    m.Make()
                Catch ex As Exception When Not MakeHtml.ExceptionStop
                    AppFun.WriteException(Name & "：" & Me.channel & "：" & Me.pageName)
                    AppFun.WriteException(m.Url & "，" & m.HtmlUrl)
                    AppFun.WriteException(ex)
                End Try
                ' A page moves to madeList even when its Make call failed, so MadeCount counts
                ' processed pages rather than successful ones.
                SyncLock madeList
                    madeList.Add(m)
                End SyncLock
                SyncLock makingList
                    makingList.Remove(m)
                End SyncLock
                ' Throttles the run. With IntervalPages 20 and MakeSleep 3, the thread waits 3000
                ' ms after the 20th, 40th and later pages, and 50 ms after every other page.
                If MakeHtml.IntervalPages > 0 AndAlso _
                    MakeHtml.MakeSleep > 0 AndAlso madeList.Count Mod MakeHtml.IntervalPages = 0 Then
                    Threading.Thread.Sleep(MakeHtml.MakeSleep * 1000)
                Else
                    Threading.Thread.Sleep(50)
                End If
            End While
        Catch ex As Exception
            AppFun.WriteException(Name & "：" & Me.channel & "：" & Me.pageName)
            If MadeCount > 0 Then
                ' The last made page is logged as context, since the failing page is not known
                ' here.
                Dim m = madeList(MadeCount - 1)
                AppFun.WriteException(m.Url & "，" & m.HtmlUrl)
            End If
            AppFun.WriteException(ex)
            If MakeHtml.ExceptionStop Then Throw ex
        Finally
            ' A cancelled run resets the made count to zero. A suspended run keeps both lists, so
            ' ResumeTask continues with the remaining queue.
            If IsCancel Then madeList.Clear()
            ' A normal end sets Finished. A stop clears the activity bits so IsBusy turns false.
            If CanContinue Then currentAction = currentAction Or MakeAction.Finished Else currentAction = currentAction And Not (MakeAction.AddEntity Or MakeAction.MakeHtml)
            Dim th As New Thread(MakeFinished)
            th.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Builds an HTML progress report: a summary line, recently made pages on the left and upcoming
    ''' pages on the right.
    ''' </summary>
    Public Function GetProcessInfo() As String
        Dim info = "<div>当前任务： <font color='green'>{0}</font>，共有 <font color='red'><strong>{1}</strong></font> 个页面需要要生成，" & _
            "已生成 <font color='red'><strong>{2}</strong></font> 个页面，完成总进度的 <font color='red'><strong>{3:0.00%}</strong></font>。<br></div>" & vbCrLf
        Dim total = TotalCount, made = MadeCount
        ' An empty task reports 100%. For example, 2 made out of 8 gives 2/8, shown as 25.00%.
        info = String.Format(info, Name, total, made, IIf(total <= 0, 1.0, made / total))
        Dim temp = "<table width='100%'><tr><td width='50%' valign='top'>"
        '生成已经生成的页面
        SyncLock madeList
            ' Made pages are listed newest first, numbered by position, and capped at
            ' IntervalPages entries (at least one).
            Dim i = 0, j = madeList.Count
            While j >= 1
                i += 1
                temp &= vbCrLf & String.Format("第 {0} 个页面已生成，连接地址：<a href='{1}' target='_blank'>{1}</a><br>", j, madeList(j - 1).HtmlUrl)
                If i >= MakeHtml.IntervalPages Then Exit While
                j -= 1
            End While
        End SyncLock
        '生成正在生成的页面
        SyncLock makingList
            If makingList.Count > 0 Then
                ' The queue head is the page being generated, so its number is one more than the
                ' made count. Its source URL is linked under AppConst.SiteUrl.
                made += 1 : info &= String.Format("当前正在生成第 {3} 个页面：<a href='{2}/{0}' target='_blank'>{1}</a><div><br><br>", makingList(0).Url, makingList(0).HtmlUrl, AppConst.SiteUrl, made) & vbCrLf
                temp &= vbCrLf & "</td><td valign='top'>"
                ' The following queued pages continue the numbering. The j >= IntervalPages test
                ' caps how many are shown.
                For j As Integer = 1 To makingList.Count - 1
                    made += 1
                    temp &= vbCrLf & String.Format("即将生成的第 {0} 页面：<a href='{2}/{1}' target='_blank'>{1}</a><br>", made, makingList(j).Url, AppConst.SiteUrl)
                    If j >= MakeHtml.IntervalPages Then Exit For
                Next
            End If
        End SyncLock
        Return info & vbCrLf & temp & "</td></tr></table>"
    End Function
#End Region

#Region "手动管理生成进程"
    ''' <summary>取消生成任务。
    ''' 将任务设为取消状态，终止生成进程。</summary>
    Public Sub Cancel()
        ' Setting the flag stops the loops at their next check. Clearing the queue under its lock
        ' ensures no further page is taken.
        Me.currentAction = Me.currentAction Or MakeAction.Cancel
        SyncLock Me.makingList
            Me.makingList.Clear()
        End SyncLock
    End Sub
    ''' <summary>暂停生成任务。
    ''' 将任务设为暂停状态，任务可继续。</summary>
    Public Sub Suspend()
        ' Only sets the flag. Generation stops after the current page and keeps the queue, but a
        ' suspend during query enumeration discards the queue (see StartTaskCore).
        Me.currentAction = Me.currentAction Or MakeAction.Suspend
    End Sub
    ''' <summary>恢复生成任务。
    ''' 将任务设为非暂停状态，任务可继续。</summary>
    Public Sub ResumeTask(Optional ByVal startupMake As Boolean = True)
        ' Clears only Suspend. By default it then calls StartTask, which does nothing while IsBusy
        ' is still true.
        Me.currentAction = Me.currentAction And (Not MakeAction.Suspend)
        If startupMake Then Me.StartTask()
    End Sub
#End Region

End Class
