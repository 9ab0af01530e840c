Imports System.Web.UI
Imports ADODB

Public Class Admin_SQLTag_GetFields
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AppFun.CheckAdminLogin("Ghtml", True)
        Dim sql As String = Me.Request("sql")
        Dim args As String = AppFun.IsNull(Me.Request("args"), "")
        ' Empty args gives a one-element array holding "".
        Dim argList As String() = args.Split(",")

        Try
            Dim fieldList As Dictionary(Of String, DataTypeEnum) = DynamicTag.GetSQLFieldList(sql, argList)
            Dim buff As String = ""
            For Each fieldName As String In fieldList.Keys
                buff &= "," & fieldName
            Next
            ' Example: fields ID and Name build ",ID,Name", and the trim gives "ID,Name".
            Response.Write(buff.Trim(","))
        Catch ex As Exception
            ' On failure the caller gets the error text instead of the field list.
            Response.Write(ex.Message)
        End Try

    End Sub

End Class
