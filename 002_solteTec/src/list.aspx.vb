''' <summary>
''' Lists person rows whose uname or iname contains the "key" text, newest id first, in pages of
''' AppConst.SiteListnum rows. A "del" value first removes that user's rows from cfavorite, person,
''' pmailbox and pfavorite. Page_Loaded closes rs and the connection.
''' </summary>
Public Class Admin_Job_person_list
    Inherits AdminPurviewPage

    Protected Rs As ADODB.Recordset
    Protected key

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Jobs"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        key = trim(request("key"))
        if request("del")<>"" then
            ' cfavorite must go first because its subquery finds the ids through person, which the
            ' next statement deletes.
            DBMS.ExecCommand("delete from cfavorite where fuid in (select id from person where uname=?)", request("del"))
            dbms.execute("delete  from person where uname='"& Replace(request("del"), "'", "''") &"'",1,1)
            dbms.execute("delete  from pmailbox where reid='"& Replace(request("del"), "'", "''") &"'",1,1)
            dbms.execute("delete  from pfavorite where uname='"& Replace(request("del"), "'", "''") &"'",1,1)
        end if
        ' Doubled single quotes keep the key inside the SQL literal; an empty key gives '%%',
        ' which matches every non-null name.
        rs = DBMS.execute("select * from person where uname like '%" & Replace(key, "'", "''") & "%' or iname like '%" & Replace(key, "'", "''") & "%' order by id desc",1,1)
        rs.pagesize =AppConst.SiteListnum
        ' Setting AbsolutePage on an empty recordset raises an error, so the page is chosen only
        ' when rows exist.
        if not rs.eof then
            rs.absolutepage =appfun.isnull(request("page"),1)
        end if
    End Sub
    Protected Sub Page_Loaded()
        rs.close
        rs=nothing
        DBMS.close
    End Sub
End Class
