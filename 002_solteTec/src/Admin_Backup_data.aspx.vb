''' <summary>
''' Backs up or restores a SQL Server database to or from a disk file named in the posted form,
''' choosing the operation from the "act" request value and showing the outcome as an alert. Only
''' the "System" purview level may open the page. Before either statement runs, the posted file path
''' has its $dataname token replaced by the posted database name. Page_Loaded closes the shared DBMS
''' connection.
''' </summary>
Public Class Admin_Admin_Backup_data
    Inherits AdminPurviewPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sqlserver, sqlname, sqlpassword, backuptime, databasename, bak_file
        sqlserver = Trim(Request.Form("sqlserver"))
        sqlname = Trim(Request.Form("sqlname"))
        sqlpassword = Trim(Request.Form("sqlpassword"))
        backuptime = 30
        databasename = Trim(Request.Form("databasename"))
        bak_file = Trim(Request.Form("bak_file"))
        ' For example, "D:\bak\$dataname.bak" with database "shop" becomes "D:\bak\shop.bak".
        bak_file = Replace(bak_file, "$dataname", databasename)
        ' Any other "act" value, or none, runs nothing and shows no message.
        Select Case LCase(Request("act"))
            Case "backup"
                Try
                    ' Closing brackets are doubled inside the [..] identifier and single quotes
                    ' inside the N'..' literal, so each value stays within its delimiters.
                    DBMS.ExecNonQuery("BACKUP DATABASE [{0}] TO DISK=N'{1}'", Replace(databasename, "]", "]]"), Replace(bak_file, "'", "''"))
                    AppFun.ShowAlertMessage("数据库备份成功！")
                Catch ex As Exception
                    ' The failure text from the database is shown in red in place of the success
                    ' message.
                    AppFun.ShowAlertMessage("<font color=red>" & ex.Message & "</font>")
                End Try
            Case "restore"
                Try
                    DBMS.ExecNonQuery("RESTORE DATABASE [{0}] FROM DISK=N'{1}'", Replace(databasename, "]", "]]"), Replace(bak_file, "'", "''"))
                    AppFun.ShowAlertMessage("数据库恢复成功！")
                Catch ex As Exception
                    AppFun.ShowAlertMessage("<font color=red>" & ex.Message & "</font>")
                End Try
        End Select
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
