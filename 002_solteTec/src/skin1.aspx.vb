Imports ADODB

Public Class king_skin1
    Inherits BasePage

    ''' <summary>
    ''' Holds up to 20 companies whose member M_Habitus exceeds 3; Page_Load fills it and
    ''' Page_Loaded closes it.
    ''' </summary>
    Protected Rs As Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Rows are ordered by M_Habitus descending, then by newest company id.
        Rs = DBMS.Execute("SELECT TOP 20 Asean_Company.C_Name,Asean_Company.id,Asean_Company.C_mb,Asean_Company.C_userid, M_Habitus " & _
            "from Asean_Company left join Asean_Member on (Asean_Company.C_userid=Asean_Member.M_userid) " & _
            "where Asean_Member.M_Habitus>3 order by Asean_Member.M_Habitus desc, Asean_Company.id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    ''' <summary>
    ''' Closes Rs and the connection, so it must come after any markup that reads Rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
