Imports ADODB
''' <summary>
''' Each function sends one count query through DBMS.ExecScalar and returns its result, so every
''' caller gets a single value per call.
''' </summary>
Public Class Include_I_count
    Inherits BasePage

    ''' <summary>
    ''' The default of -1, or any negative value, counts every row of Asean_info; zero or above adds
    ''' an I_type filter, so info(2) counts only the rows where I_type=2.
    ''' </summary>
    Function info(Optional ByVal infoType As Integer = -1)
        Dim RS As Object
        RS = "select count(id) as strid from Asean_info"
        If infoType >= 0 Then
            RS = RS & " where I_type=" & infoType
        End If

        info = DBMS.ExecScalar(RS)

    End Function

    Function products()
        Dim RS As Object
        RS = "select count(id) as strid from Asean_Productscn"
        products = DBMS.ExecScalar(RS)
    End Function

    Function company()
        Dim RS As Object
        RS = "select count(id) as strid from Asean_Company"
        company = DBMS.ExecScalar(RS)
    End Function
    ''' <summary>
    ''' memberj, membery, members, memberf and membern share one query and differ only in the
    ''' M_Habitus value they count (11, 9, 6, 3 and 0).
    ''' </summary>
    Function memberj()
        Dim RS As Object
        RS = "select count(id) as strid from Asean_Member where M_Habitus=11"
        memberj = DBMS.ExecScalar(RS)

    End Function

    Function membery()
        Dim RS As Object
        RS = "select count(id) as strid from Asean_Member where M_Habitus=9"
        membery = DBMS.ExecScalar(RS)
    End Function

    Function members()
        Dim RS As Object
        RS = "select count(id) as strid from Asean_Member where M_Habitus=6"
        members = DBMS.ExecScalar(RS)
    End Function
    Function memberf()
        Dim RS As Object

        RS = "select count(id) as strid from Asean_Member where M_Habitus=3"
        memberf = DBMS.ExecScalar(RS)
    End Function
    Function membern()
        Dim RS As Object

        RS = "select count(id) as strid from Asean_Member where M_Habitus=0"
        membern = DBMS.ExecScalar(RS)
    End Function
    ''' <summary>
    ''' Sorting by id descending and taking the top row picks the member with the highest id; an
    ''' empty table returns the fixed text instead of a link.
    ''' </summary>
    Function membernew()
        Dim SQL, RS
        RS = DBMS.Execute("select top 1 M_userid,id from Asean_Member where 1=1 order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If RS.EOF Then
            SQL = "无最新会员"
        Else
            ' The link points to the member edit page under AppConst.ManagePath and uses the
            ' member's id and M_userid.
            SQL = "<a href=/" & AppConst.ManagePath & "/Member_manage_edit.aspx?id=" & RS("id").Value & ">" & RS("M_userid").Value & "</a>"
        End If
        RS.close
        RS = Nothing
        membernew = SQL
    End Function

    ''' <summary>
    ''' Only the current first row of the descending result is read, so at most one link comes back:
    ''' the highest-id member with M_Habitus=0, followed by a separator; with no match the result is
    ''' an empty string.
    ''' </summary>
    Function newmember()
        Dim SQL, RS
        SQL = ""
        RS = DBMS.Execute("select M_userid,id from Asean_Member where M_Habitus=0 order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If RS.recordcount <> 0 Then
            SQL = "<a href=/" & AppConst.ManagePath & "/Member_manage_edit.aspx?id=" & RS("id").Value & ">" & RS("M_userid").Value & "</a>&nbsp;|&nbsp;"
        End If
        RS.close
        RS = Nothing
        newmember = SQL
    End Function
End Class
