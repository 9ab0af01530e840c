''' <summary>
''' Loads one Asean_info row for the edit form, picked by the numeric "id" request value. When a
''' "send" value is present, Page_Load first runs Modify, which copies the posted fields into that
''' row and saves it. Because the save happens before the read, the rs field reflects the saved
''' values. Page_Loaded closes rs and the connection, so it relies on Page_Load having set rs.
''' </summary>
Public Class Admin_Info_manage_edit
    Inherits AdminPurviewPage

    Protected rs

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing item compares equal to the empty string here, so only a non-empty "send" value
        ' triggers the save.
        If Request.Item("send") <> "" Then
            Modify()
        End If
        
        ' Val then CLng reduce the id to a whole number, so "12abc" becomes 12 and a missing id
        ' becomes 0 instead of throwing.
        rs = DBMS.Execute("select * from Asean_info where id=" & CLng(Val(Request("id"))), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Sub Modify()
        ' Dynamic cursor and pessimistic lock let the field assignments be written back by Update;
        ' this local rs hides the page field.
        Dim rs = DBMS.Execute("SELECT * from Asean_info where id='" & CLng(Val(Request("id"))) & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        rs("I_type").Value = Request.Form("I_type")
        rs("I_title").Value = Request.Form("I_title")
        rs("I_BigClassId").Value = Request.Form("s1")
        rs("I_SmallClassId").Value = Request.Form("s2")
        rs("I_specification").Value = Request.Form("s3")
        rs("I_CountNumber").Value = Request.Form("I_CountNumber")
        rs("I_price").Value = Request.Form("I_price")
        rs("I_packageexplain").Value = Request.Form("I_packageexplain")
        rs("I_explain").Value = Request.Form("I_explain")
        rs("I_Userid").Value = Request.Form("I_Userid")
        rs.update()
        rs.close()
        rs = nothing
        ' history.go(-2) steps back past the form post to the page shown before the editor.
        Response.Write("<script language=""javascript"">alert(""修改成功！"");history.go(-2)</script>")


    End Sub
    Protected Sub Page_Loaded()
        rs.Close
        rs = nothing
        DBMS.close
    End Sub

End Class
