' Maintains ad categories through the "action" query value: add inserts a category, edit renames
' and recolours one, and del removes a category by name together with its ads. Ads refer to a
' category by its name string in their type column, not by id. For that reason edit carries the
' new name over to existing ads, and del finds the ads by name. After add or edit, the full
' category list is loaded in id order for display, and Page_Loaded later closes it and the
' connection.
Imports ADODB
Imports System
Imports System.Web
Imports System.Web.UI.WebControls

Public Class Admin_Classad_type
    Inherits AdminPurviewPage
    Protected Rs As Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Classad"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim id, action, typename, oldname
        id = Request.QueryString("id")
        action = Request.QueryString("action")
        ' The name is trimmed and then used for add, for the rename in edit, and as the lookup key
        ' in del.
        typename = Trim(Request("name"))
        Select Case action
            Case "add"
                Rs = DBMS.Execute("select * from Asean_classadtype", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                Rs.AddNew()
                Rs.Fields("name").Value = typename
                Rs.Fields("indexid").Value = Trim(Request("indexid"))
                Rs.Fields("indexshow").Value = Trim(Request("indexshow"))
                ' colorshow selects one of four colour presets, each writing the same four colour
                ' fields. Any other value writes no colours on add, and on edit it leaves the
                ' stored colours as they were.
                If Request("colorshow") = "1" Then
                    Rs.Fields("trcolor").Value = "#ffe8e8"
                    Rs.Fields("tdcolor").Value = "#dd91a5"
                    Rs.Fields("titlecolor").Value = "#990000"
                    Rs.Fields("telcolor").Value = "#ff0000"
                End If
                If Request("colorshow") = "2" Then
                    Rs.Fields("trcolor").Value = "#f7ffe1"
                    Rs.Fields("tdcolor").Value = "#92dcb9"
                    Rs.Fields("titlecolor").Value = "#009900"
                    Rs.Fields("telcolor").Value = "#246838"
                End If
                If Request("colorshow") = "3" Then
                    Rs.Fields("trcolor").Value = "#e6faff"
                    Rs.Fields("tdcolor").Value = "#91b9dd"
                    Rs.Fields("titlecolor").Value = "#0066cc"
                    Rs.Fields("telcolor").Value = "#0066cc"
                End If
                If Request("colorshow") = "4" Then
                    Rs.Fields("trcolor").Value = "#ffe1fb"
                    Rs.Fields("tdcolor").Value = "#b021c5"
                    Rs.Fields("titlecolor").Value = "#cc33cc"
                    Rs.Fields("telcolor").Value = "#990099"
                End If
                Rs.Update()
                Rs.Close()
                Rs = Nothing
            Case "edit"
                ' Val keeps only the leading numeric part of the id: "12abc" gives 12, and "abc"
                ' gives 0.
                Rs = DBMS.Execute("select * from Asean_classadtype where id=" & Val(CStr(id)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                ' The old name is captured before it is overwritten, because the update below
                ' needs it to find the ads still filed under that name.
                oldname = Rs.Fields("name").Value
                Rs.Fields("name").Value = typename
                Rs.Fields("indexid").Value = Trim(Request("indexid"))
                Rs.Fields("indexshow").Value = Trim(Request("indexshow"))
                If Request("colorshow") = "1" Then
                    Rs.Fields("trcolor").Value = "#ffe8e8"
                    Rs.Fields("tdcolor").Value = "#dd91a5"
                    Rs.Fields("titlecolor").Value = "#990000"
                    Rs.Fields("telcolor").Value = "#ff0000"
                End If
                If Request("colorshow") = "2" Then
                    Rs.Fields("trcolor").Value = "#f7ffe1"
                    Rs.Fields("tdcolor").Value = "#92dcb9"
                    Rs.Fields("titlecolor").Value = "#009900"
                    Rs.Fields("telcolor").Value = "#246838"
                End If
                If Request("colorshow") = "3" Then
                    Rs.Fields("trcolor").Value = "#e6faff"
                    Rs.Fields("tdcolor").Value = "#91b9dd"
                    Rs.Fields("titlecolor").Value = "#0066cc"
                    Rs.Fields("telcolor").Value = "#0066cc"
                End If
                If Request("colorshow") = "4" Then
                    Rs.Fields("trcolor").Value = "#ffe1fb"
                    Rs.Fields("tdcolor").Value = "#b021c5"
                    Rs.Fields("titlecolor").Value = "#cc33cc"
                    Rs.Fields("telcolor").Value = "#990099"
                End If
                Rs.Update()
                Rs.Close()
                Rs = Nothing
                ' Renames the category on every ad that used the old name; concatenating "" turns
                ' a Null old name into an empty string before Replace.
                DBMS.ExecNonQuery("update Asean_classad set type='" & Replace(typename, "'", "''") & "' where type='" & Replace(oldname & "", "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Case "del"
                ' Removes the category by name, then every ad filed under that name together with
                ' its valderix_message rows.
                DBMS.ExecNonQuery("delete from Asean_classadtype where name = '" & Replace(typename, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                ' A static cursor supplies the RecordCount that bounds the loop below.
                Rs = DBMS.Execute("select * from Asean_classad where type = '" & Replace(typename, "'", "''") & "'", CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
                If Not Rs.EOF Then
                    Dim i As Integer
                    Dim adid
                    For i = 1 To Rs.RecordCount
                        ' The id is read before Delete so it is still available for the message
                        ' cleanup.
                        adid = Rs.Fields("adid").Value
                        Rs.Delete()
                        Rs.Update()
                        DBMS.ExecNonQuery("delete from valderix_message where adid =" & adid & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                        Rs.MoveNext()
                        ' Leaves the loop as soon as the cursor runs past the last row, whatever
                        ' RecordCount said.
                        If Rs.EOF Then Exit For
                    Next
                    Rs.Close()
                    Rs = Nothing
                End If
                ' Redirect ends the response, so a delete never reaches the list load below.
                Response.Redirect("Classad_type.aspx")
        End Select
        ' Runs after add or edit, so the page shows the updated category table.
        Rs = DBMS.Execute("select * from Asean_classadtype order by id", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub
    ''' <summary>
    ''' Closes the list recordset loaded at the end of Page_Load, then the connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
