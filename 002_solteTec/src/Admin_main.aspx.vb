''' <summary>
''' Supplies the admin home page with server statistics and member summaries through public
''' functions called from its markup. Page_Load fills obj with four COM ProgID strings. The count
''' functions each run one scalar query through DBMS, while the member functions read the first row
''' of an ordered recordset and return ready-made HTML with the user id encoded.
''' </summary>
Public Class Admin_Admin_main
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Four slots, indexes 0 to 3, refilled with ProgID strings on every load.
    ''' </summary>
    Protected obj(3) As Object

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return ","
        End Get
    End Property

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        obj(0) = "Scripting.FileSystemObject"
        obj(1) = "Adodb.Connection"
        obj(2) = "JMail.SMTPMail"
        obj(3) = "CDONTS.NewMail"
    End Sub

    Public Function GetSiteSize() As Object
        ' Measures the folder one level above this page, and the result is divided by 1024 twice
        ' and labelled MB. For example, 3,670,016 becomes 3.5.
        Dim size As Object = AppFun.GetFolderSize(Server.MapPath("../"))
        Return "<font color=ff0000>约 " & Math.Round(size / 1024 / 1024, 2) & " MB</font>"
    End Function

    Public Function info() As Object
        Return DBMS.ExecScalar("select count(id) as strid from Asean_info")
    End Function

    Public Function Products() As Object
        Return DBMS.ExecScalar("select count(id) as strid from Asean_Productscn")
    End Function

    Public Function Company() As Object
        Return DBMS.ExecScalar("select count(id) as strid from Asean_Company")
    End Function

    Public Function News() As Object
        Return DBMS.ExecScalar("select count(id) as strid from Asean_article")
    End Function

    Public Function ManagerInfo(ByVal column As String) As Object
        ' Opens the whole admin table and reads the named column from whichever row the new
        ' recordset is positioned on, its first row.
        Return DBMS.Execute("select * from Asean_admin", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly).Fields(column).Value
    End Function

    Public Function MemberCount() As Object
        Return DBMS.ExecScalar("select count(id) as strid from Asean_Member")
    End Function

    Public Function MemberNew() As Object
        Dim rs As Object = DBMS.Execute("select top 1 M_userid,id from Asean_Member order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' BOF and EOF are both true only when the query returned no rows.
        If rs.BOF And rs.EOF Then
            Return "还没有会员"
        Else
            Return "<a href=Member_manage_edit.aspx?id=" & rs("id").Value & "&Strurl=admin_main.aspx>" & Server.HtmlEncode(Convert.ToString(rs("M_userid").Value)) & "</a>"
        End If
    End Function

    Public Function MemberTypeCount(ByVal habitus As Object) As Object
        ' The habitus value is passed as an argument for ExecScalar to place into {0}.
        Return DBMS.ExecScalar("select count(id) as strid from Asean_Member where M_Habitus={0}", habitus)
    End Function

    Public Function NewMember() As Object
        ' Descending id order puts the highest id with M_Habitus=0 first, and only that row is
        ' used. The trailing separator is kept in both branches.
        Dim rs As Object = DBMS.Execute("select M_userid,id from Asean_Member where M_Habitus=0 order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If rs.BOF And rs.EOF Then
            Return "暂无新会员&nbsp;|&nbsp;"
        Else
            Return String.Format("<a href=Member_manage_edit.aspx?id={0}&Strurl=admin_main.aspx>{1}</a>&nbsp;|&nbsp;", rs("id").Value, Server.HtmlEncode(Convert.ToString(rs("M_userid").Value)))
        End If
    End Function
End Class
