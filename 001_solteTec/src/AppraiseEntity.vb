''' <summary>
''' 会员信用评价统计：收到的好评、中评、批评条数（Asean_appraise，按 A_userid）。
''' </summary>
''' <remarks>
''' A_appraise 的取值：1 好评（发表评价时的默认值），2 中评，3 批评。
''' 统计语句与 mb_add_link.aspx.vb 的 GetAppraise 相同。
''' </remarks>
Public Class AppraiseEntity
    Public Const GoodCode As Integer = 1
    Public Const GeneralCode As Integer = 2
    Public Const BadCode As Integer = 3

    Private _good, _general, _bad As Integer

    ''' <summary>
    ''' 全部评价
    ''' </summary>
    Public Sub New(ByVal userid As Object)
        Me.New(userid, 0)
    End Sub

    ''' <summary>
    ''' 最近 days 天内的评价；days 小于等于 0 时统计全部
    ''' </summary>
    Public Sub New(ByVal userid As Object, ByVal days As Integer)
        _good = Count(userid, GoodCode, days)
        _general = Count(userid, GeneralCode, days)
        _bad = Count(userid, BadCode, days)
    End Sub

    Private Shared Function Count(ByVal userid As Object, ByVal type As Integer, ByVal days As Integer) As Integer
        Dim sql = "select count(id) from Asean_appraise where A_userid=? and A_appraise IN (?)"
        ' 不限天数时不加时间条件，未填 A_time 的评价也计入。
        If days > 0 Then
            sql &= " and A_time>=?"
        End If
        Dim value = DBMS.ExecCommand(sql, userid & "", type, Date.Today.AddDays(-days))(0).Value
        If AppFun.IsNull(value) Then Return 0
        Return CInt(value)
    End Function

    ''' <summary>
    ''' 好评条数
    ''' </summary>
    Public ReadOnly Property Good() As Integer
        Get
            Return _good
        End Get
    End Property

    ''' <summary>
    ''' 中评条数
    ''' </summary>
    Public ReadOnly Property General() As Integer
        Get
            Return _general
        End Get
    End Property

    ''' <summary>
    ''' 批评条数
    ''' </summary>
    Public ReadOnly Property Bad() As Integer
        Get
            Return _bad
        End Get
    End Property

    ''' <summary>
    ''' 评价总数
    ''' </summary>
    Public ReadOnly Property Total() As Integer
        Get
            Return _good + _general + _bad
        End Get
    End Property

    ''' <summary>
    ''' 好评率（显示文本），如 "85.71%"；没有评价时为 "0%"
    ''' </summary>
    Public ReadOnly Property GoodRate() As String
        Get
            If Total = 0 Then Return "0%"
            Return (_good / Total).ToString("0.##%")
        End Get
    End Property
End Class
