Imports AppDictionary
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

''' <summary>
''' Each request runs Page_Load, which first saves a posted edit if there is one, then loads the
''' record shown on the page into the field rs.
''' </summary>
Public Class Admin_star_detail
    Inherits AdminPurviewPage

    Protected rs As Object

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Company"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        ' Saving before the select below means the reloaded record already holds the new values.
        If Request("send") <> "" Then
            modify()
        End If
        ' Val turns a missing or non-numeric id into 0, and "12abc" into 12.
        rs = DBMS.Execute("select * from Aldano_star where star_id=" & Val(Request.QueryString("id")), adOpenKeyset, adLockReadOnly)
    End Sub

    Sub modify()
        Dim rs As Object
        ' The local rs hides the field. The key comes from "send" with single quotes doubled. The
        ' static cursor with optimistic lock lets the row be written through Update.
        rs = DBMS.Execute("SELECT * from Aldano_star where star_id='" & Replace(Request("send"), "'", "''") & "'", adOpenStatic, adLockOptimistic)

        rs("star_name").Value = Trim(Request.Form("name"))
        ' Post, picture and content are overwritten only when the posted value is non-blank. Name
        ' is always overwritten, even with an empty string.
        If Trim(Request.Form("post")) <> "" Then rs("star_post").Value = Trim(Request.Form("post"))
        If Trim(Request.Form("picture")) <> "" Then rs("star_pic").Value = Trim(Request.Form("picture"))
        If Trim(Request.Form("content")) <> "" Then rs("star_intro").Value = Trim(Request.Form("content"))
        ' CInt raises an error if "pass" is empty or not numeric, so the row is not updated.
        rs("star_pass").Value = CInt(Request.Form("pass"))
        rs("star_date").Value = Now
        rs.update()
        rs.close()
        rs = Nothing
        ' The script alerts and then redirects in the browser, while Page_Load still runs its
        ' select on the server.
        Response.Write("<script language=""javascript"">alert(""修改成功！"");window.location=""Company_star.aspx""</script>")
    End Sub


    ''' <summary>
    ''' Closes the field recordset and the connection, so Page_Load must already have set rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
