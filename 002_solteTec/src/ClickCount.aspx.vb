Imports System.Web.HttpContext
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

Public Class Article_ClickCount
    Inherits ChannelPage

    ''' <summary>
    ''' Answers a script tag in Article_detail: it adds one to hits and returns JavaScript that
    ''' writes the new count.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        Dim rs, Id
        Id = Val(IsNull(Request("id"), 0))
        ' A missing, zero or non-numeric id ends with an empty response.
        If Id = 0 Then Response.End()

        rs = DBMS.Execute("SELECT id, hits FROM Aldano_" & ChannelType & " WHERE id=" & Id, adOpenDynamic, adLockPessimistic)
        If rs.eof Then rs.close() : Response.End()
        rs("hits").Value = IsNull(rs("hits").Value, 0) + 1

        rs.Update()
        Response.Write("document.write(""" & rs("hits").Value & """);")
        rs.close()
        rs = Nothing
    End Sub

    Protected Overrides ReadOnly Property CheckAccredit() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
