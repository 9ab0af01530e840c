''' <summary>
''' 标记可以在模板中调用的属性和函数（[SP:…]、[SF:…] 标签），以及标签生成器列出的标签。
''' </summary>
<AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property, AllowMultiple:=False)> _
Public Class PageTagAttribute
    Inherits Attribute

    ''' <summary>
    ''' Display name of the tag, which may be Nothing.
    ''' </summary>
    Private ReadOnly _tagName As String
    ''' <summary>
    ''' Comma-separated channel types; Nothing or empty means every channel.
    ''' </summary>
    Private ReadOnly _channels As String

    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal tagName As String)
        Me.New(tagName, Nothing)
    End Sub

    ''' <param name="channels">可以使用该标签的频道类型，以逗号分隔；为空表示所有频道。</param>
    Public Sub New(ByVal tagName As String, ByVal channels As String)
        _tagName = tagName
        _channels = channels
    End Sub

    ''' <summary>标签的中文名称。</summary>
    Public ReadOnly Property TagName() As String
        Get
            Return _tagName
        End Get
    End Property

    ''' <summary>该标签能否在指定类型的频道中使用。</summary>
    Public Function CanInvokeBy(ByVal channel As String) As Boolean
        ' An empty channel argument also allows the call.
        If String.IsNullOrEmpty(_channels) OrElse String.IsNullOrEmpty(channel) Then Return True
        ' Matching ignores case but not spaces. For example, channels "Trade, Job" with channel
        ' "job" returns False, because the list item is " job".
        Return Array.IndexOf(_channels.ToLower().Split(","c), channel.ToLower()) >= 0
    End Function
End Class
