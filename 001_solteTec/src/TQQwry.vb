''' <summary>
''' IP 地址归属地查询。
''' </summary>
''' <remarks>
''' 数据为网站目录下的 App_Data/QQWry.txt，每行一个地址段："起始IP 结束IP 地区"（空格分隔，
''' 地区可含空格，# 开头为注释）。按文件顺序取第一个包含该地址的段，查不到时为 "未知地区"。
''' 文件在第一次查询时读入。
''' </remarks>
Public Class TQQwry
    Public Const Unknown As String = "未知地区"

    ''' <summary>
    ''' Filled once by GetRanges under _lock and never reset, so edits to the data file are not seen
    ''' while the application domain lives.
    ''' </summary>
    Private Shared _ranges As List(Of IpRange)
    Private Shared ReadOnly _lock As New Object

    Private Class IpRange
        Public StartIP As UInteger
        Public EndIP As UInteger
        Public Place As String
    End Class

    ''' <summary>
    ''' 数据文件的物理路径
    ''' </summary>
    Public Shared ReadOnly Property DataFile() As String
        Get
            Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "QQWry.txt")
        End Get
    End Property

    ''' <summary>
    ''' 取得 IP 地址（如 "192.168.1.5"）所在地区
    ''' </summary>
    Public Shared Function ip2location(ByVal ip As String) As String
        Dim value As UInteger
        If Not TryParseIP(ip, value) Then Return Unknown
        ' Linear scan in file order; where ranges overlap, the earlier line wins.
        For Each range In GetRanges()
            If value >= range.StartIP AndAlso value <= range.EndIP Then Return range.Place
        Next
        Return Unknown
    End Function

    Private Shared Function GetRanges() As List(Of IpRange)
        SyncLock _lock
            ' A missing file still caches an empty list, so every lookup then returns Unknown.
            If _ranges Is Nothing Then
                Dim list As New List(Of IpRange)
                If IO.File.Exists(DataFile) Then
                    For Each line In IO.File.ReadAllLines(DataFile, System.Text.Encoding.UTF8)
                        line = line.Trim()
                        If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
                        ' Splitting into at most three parts keeps any spaces inside the place
                        ' name. Runs of spaces or tabs between the two addresses are skipped.
                        Dim parts = line.Split(New Char() {" "c, ControlChars.Tab}, 3, StringSplitOptions.RemoveEmptyEntries)
                        If parts.Length < 3 Then Continue For
                        Dim range As New IpRange
                        ' Lines whose addresses do not parse are dropped without notice.
                        If TryParseIP(parts(0), range.StartIP) AndAlso TryParseIP(parts(1), range.EndIP) Then
                            range.Place = parts(2).Trim()
                            list.Add(range)
                        End If
                    Next
                End If
                _ranges = list
            End If
            Return _ranges
        End SyncLock
    End Function

    ''' <summary>
    ''' 把点分的 IPv4 地址转为 32 位整数，便于比较
    ''' </summary>
    Private Shared Function TryParseIP(ByVal ip As String, ByRef value As UInteger) As Boolean
        ' Reset first, so a failed parse leaves 0 in value.
        value = 0
        If ip Is Nothing Then Return False
        Dim parts = ip.Trim().Split("."c)
        If parts.Length <> 4 Then Return False
        For Each part In parts
            Dim b As Byte
            If Not Byte.TryParse(part, b) Then Return False
            value = (value << 8) Or b
        Next
        Return True
    End Function
End Class
