Imports System.Data.SqlClient
Imports System.Configuration

Partial Public Class Admin_SQLPlus
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AppFun.CheckAdminLogin("", True)
    End Sub

    ''' <summary>
    ''' The text area's contents run as the command exactly as typed, and only the first result
    ''' table is bound; a statement that returns no rows leaves DS with no tables, so Tables(0)
    ''' throws and the catch shows that message.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim strConn As String
        strConn = ConfigurationManager.ConnectionStrings("Microsoft SQL Server").ConnectionString

        lblMessage.Text = ""
        Dim DbCon As New SqlConnection(strConn)
        Dim DbCmd As SqlCommand = DbCon.CreateCommand
        Dim Da As New SqlDataAdapter(DbCmd)
        Try
            DbCon.Open()
            DbCmd.CommandText = TextArea1.Value
            Dim DS As DataSet = New DataSet
            Da.Fill(DS)
            Me.GridView1.DataSource = DS.Tables(0)
            Me.GridView1.DataBind()
        Catch ex As Exception
            ' Any failure, from opening the connection to binding the grid, appears only as text
            ' in lblMessage, which each click clears first.
            lblMessage.Text = ex.Message
        Finally
            ' These run whether or not the query succeeded, releasing the adapter, command and the
            ' explicitly opened connection.
            Da.Dispose()
            DbCmd.Dispose()
            DbCon.Close()
            DbCon.Dispose()
        End Try
    End Sub
End Class
