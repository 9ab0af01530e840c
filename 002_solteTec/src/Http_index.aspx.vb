' Lists ad classes grouped under their ad types: Page_Load opens Rs over the classes joined to
' their types, highest type id first, and WriteClassName, used for the current row, writes the
' type cell only when the type changes, keeping the previous type in t_id between calls.
Imports System.Web.HttpServerUtility
Public Class AD_index
    Inherits BasePage
    Protected Rs, id_tmp, t_id
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Rs = dbms.Execute("select Asean_adclass.S_sortname,Asean_adclass.S_typeid,Asean_adclass.id,Asean_adclass.S_jifeng,Asean_adtype.T_ad_typename,Asean_adtype.id as t_id from Asean_adclass left join Asean_adtype on(Asean_adclass.S_typeid=Asean_adtype.id) order by Asean_adtype.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

    End Sub
    Protected Sub WriteClassName()

        id_tmp = Rs("S_typeid").Value
        ' tid counts the classes sharing this type and becomes the rowspan, so a type with 3
        ' classes gets one cell spanning 3 rows, and the next two calls write only the closing
        ' tag.
        Dim tid = dbms.ExecScalar("select count(id) as tid from Asean_adclass where S_typeid=" & id_tmp & "")
        If id_tmp <> t_id Then
            Response.Write("<td height=""28""  bgcolor=""#FFFFFF"" style=""padding-left:10px"" rowspan=" & tid & ">")
        Else
            Response.Write("")
        End If
        If id_tmp <> t_id Then
            Response.Write(System.Web.HttpUtility.HtmlEncode("" & Rs("T_ad_typename").Value))
        Else
            Response.Write("")
        End If
        t_id = Rs("T_id").Value
        Response.Write("</td>")

    End Sub

    Protected Sub Page_Loaded()
        Rs.close()
        Rs = Nothing
        dbms.Close()
    End Sub
End Class
