''' <summary>
''' Collects the five newest records of the current channel type that have a photo and flag
''' Isphoto=1 into three protected pipe-delimited strings: image paths, detail URLs and titles.
''' Article channels are further limited to the current ChannelId.
''' </summary>
Public Class Article_Top_pic
    Inherits ChannelPage
    Protected funadpic As String
    Protected funadurl As String
    Protected funadtext As String


    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rs, SQL
        SQL = "select top 5 id,Title,Photo from Asean_" & ChannelType & " where Isphoto=1 and Photo<>'' "
        If LCase(ChannelType) = "article" Then SQL &= " and channelid=" & ChannelId
        SQL &= "order by inputtime desc"
        rs = DBMS.Execute(SQL, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not rs.eof
            ' Every value ends with "|". With two rows, funadpic becomes
            ' "UploadFiles/a.jpg|UploadFiles/b.jpg|", and the other two strings hold entries in
            ' the same order, so their Nth entries describe the same record.
            funadpic = funadpic & "UploadFiles/" & rs("Photo").Value & "|"  '取相对路径
            funadurl = funadurl & AppFun.GetDetailUrl(rs("id").Value, Nothing, Nothing, True) & "|"
            funadtext = funadtext & rs("Title").Value & "|"
            rs.movenext
        Loop
        rs.close
        rs = Nothing
    End Sub

    Protected Overrides ReadOnly Property CheckAccredit() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
