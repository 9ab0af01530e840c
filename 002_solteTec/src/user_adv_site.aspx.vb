Imports solteTec.DBMS

Public Class user_user_adv_site : Inherits MemberLoginPage
    Protected Rs as ADODB.Recordset
    ''' <summary>
    ''' t_id keeps the previous row's type id between WriteClassName calls, so it starts empty.
    ''' </summary>
    Protected id_tmp,t_id
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Ordering by type id keeps each type's classes in adjacent rows, and WriteClassName relies on
    ' this.
    Rs = Execute("select Asean_adclass.S_sortname,Asean_adclass.S_typeid,Asean_adclass.id,Asean_adclass.S_jifeng,Asean_adtype.T_ad_typename,Asean_adtype.id as t_id from Asean_adclass left join Asean_adtype on(Asean_adclass.S_typeid=Asean_adtype.id) order by Asean_adtype.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    ''' <summary>
    ''' Opens the type cell only on the first row of a type group, with rowspan set to that type's
    ''' class count; with 3 classes the next two rows write only the closing tag.
    ''' </summary>
    Protected Sub WriteClassName()
        id_tmp=Rs.Fields("S_typeid").Value
        Dim id_num
        id_num=ExecScalar("select count(id) as tid from Asean_adclass where S_typeid="& id_tmp &"")
        If id_tmp <> t_id Then
            Response.Write("<td height=""28""  bgcolor=""#FFFFFF"" style=""padding-left:10px"" rowspan="& id_num &">")
        Else
            Response.write("")
        End If
        If id_tmp <> t_id Then
            Response.write(Rs.Fields("T_ad_typename").value)
        Else
            Response.write("")
        End If
        t_id=Rs.Fields("T_id").value
        Response.write("</td>")
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
