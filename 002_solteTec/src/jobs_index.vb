''' <summary>
''' Builds the channel home page. Page_Load opens two recordsets: the ten newest persons with a
''' filled job field and the twenty newest rows of SQL_works. The members marked PageTag supply
''' scalar counts and two HTML tables built from those recordsets. NewPersons and NewWorks each read
''' their recordset through to EOF, so they must run after Page_Load. Each can produce rows only
''' once per request. Page_Loaded closes both recordsets and then the connection.
''' </summary>
Public Class jobs_index
    Inherits TempletPage
    ''' <summary>
    ''' rs holds persons and rsw holds job postings. Both live from Page_Load to Page_Loaded.
    ''' </summary>
    Protected rs, rsw As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在提供提示栏
        rs = DBMS.Execute("select top 10 * from person where IsNull(job,'')<>'' order by id desc", 1, 1)
        rsw = DBMS.Execute("select top 20 * from SQL_works order by id desc", 1, 1)
    End Sub
    
    <PageTag()> Protected ReadOnly Property CompanyCount()
        Get
            ' Each count property runs its own scalar query every time it is read.
            Return DBMS.ExecScalar("select count(id) as cid from Asean_Company")
        End Get
    End Property
    <PageTag()> Protected ReadOnly Property WordCount()
        Get
            ' Counts Asean_works rows with a non-empty job. NewWorks lists from SQL_works instead.
            Return DBMS.ExecScalar("select count(id) as wid from Asean_works where IsNull(job,'')<>'' ")
        End Get
    End Property

    <PageTag()> Protected ReadOnly Property PersonCount()
        Get
            Return DBMS.ExecScalar("select count(id) as pid from person")
        End Get
    End Property
    <PageTag()> Protected ReadOnly Property JobCount()
        Get
            Return DBMS.ExecScalar("select count(id) as jid from person where IsNull(job,'')<>'' ")
        End Get
    End Property

    <PageTag()> Protected ReadOnly Property WorksboxCount()
        Get
            Return DBMS.ExecScalar("select count(id) as m1id from Asean_worksbox")
        End Get
    End Property
    <PageTag()> Protected ReadOnly Property PmailboxCount()
        Get
            Return DBMS.ExecScalar("select count(id) as m2id from pmailbox")
        End Get
    End Property

    <PageTag("视图链接", Nothing)> Protected Function NewPersons() As String
        ' With Resume Next, a failing statement is just skipped. A bad field therefore drops that
        ' piece of markup, and the function still returns the rest.
        On Error Resume Next
        NewPersons = ""
        NewPersons = NewPersons & "" & vbCrLf & "<table style=""width:98%; border-collapse: collapse"" border=""0"" align=""center"" cellpadding=""4"" cellspacing=""0"" bordercolor=""#111111"" id=""AutoNumber30"">"
        NewPersons = NewPersons & "" & vbCrLf & "<tr style=""background-color:#EFEFEF"">" & vbCrLf & "<td style=""width:15%"" align=""center"">姓　名</td>"
        NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:11%"" align=""center"">性别</td>"
        NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:15%"" align=""center"">学" & vbCrLf & "历</td>"
        NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:41%"" align=""center"">应" & vbCrLf & "聘 岗 位</td>"
        NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:15%"" align=""center"">登录日期</td>" & vbCrLf & "</tr>"

        ' Starts from the recordset's current position. With three matching persons the result is
        ' the header row plus three data rows.
        Do While Not rs.EOF
            NewPersons = NewPersons & "" & vbCrLf & "<tr>"
            ' Text fields are HTML-encoded, and the numeric id goes into the link as it is.
            NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:15%"" align=""center""><a href=""person.aspx?id=" & rs.Fields("id").Value & """ target=""_blank"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs.Fields("iname").Value)) & "</a></td>"
            NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:11%"" align=""center"">[" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs.Fields("sex").Value)) & "]</td>"
            NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:15%"" align=""center"">[" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs.Fields("edu").Value)) & "]</td>"
            NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:41%"" align=""center""><a href=""person.aspx?id=" & rs.Fields("id").Value & """ target=""_blank"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(rs.Fields("job").Value)) & "</a></td>"
            ' The short date format follows the server's current culture.
            NewPersons = NewPersons & "" & vbCrLf & "<td style=""width:15%"" align=""center"">" & FormatDateTime(rs.Fields("idate").Value, DateFormat.ShortDate) & "</td>"
            NewPersons = NewPersons & "" & vbCrLf & "</tr>"
            rs.MoveNext()
        Loop
        NewPersons = NewPersons & "" & vbCrLf & "</table>"
    End Function
    <PageTag("招聘职位", Nothing)> Protected Function NewWorks() As String
        On Error Resume Next
        NewWorks = ""
        NewWorks = NewWorks & "" & vbCrLf & "<table style=""width:98%; border-collapse: collapse"" border=""0"" align=""center"" cellpadding=""4"" cellspacing=""0"" bordercolor=""#111111"" id=""AutoNumber36"">"
        NewWorks = NewWorks & "" & vbCrLf & "<tr style=""background-color:#EFEFEF"">"
        NewWorks = NewWorks & "" & vbCrLf & "<td>　公司名称</td>"
        NewWorks = NewWorks & "" & vbCrLf & "<td style=""width:220"" align=""center"">招聘职位</td>" & vbCrLf & "<td style=""width:80"" align=""center"">发布日期</td>" & vbCrLf & "</tr>"

        Do While Not rsw.EOF
            NewWorks = NewWorks & "" & vbCrLf & "<tr>"
            ' The visible company name is passed through FixedLenText with 34 and "…", while the
            ' title attribute carries the full name.
            NewWorks = NewWorks & "" & vbCrLf & "<td>·<a href=""" & AppFun.GetCompanyUrl(rsw.Fields("coid").Value, rsw.Fields("uname").Value) & """ target=""_blank"" title=""" & rsw.Fields("c_name").Value & """>" & AppFun.FixedLenText(rsw.Fields("c_name").Value, 34, "…") & ""
            NewWorks = NewWorks & "" & vbCrLf & "</a></td>"
            ' The link passes both uname and id, the pair that jobs_job needs to find the posting.
            NewWorks = NewWorks & "" & vbCrLf & "<td style=""width:200"" align=""center""><a href=""job.aspx?uid=" & rsw.Fields("uname").Value & "&id=" & rsw.Fields("id").Value & """ target=""_blank"">" & rsw.Fields("job").Value & "</a></td>"
            NewWorks = NewWorks & "" & vbCrLf & "<td style=""width:80"" align=""center"">" & FormatDateTime(rsw.Fields("idate").Value, DateFormat.ShortDate) & "</td>"
            NewWorks = NewWorks & "" & vbCrLf & "</tr>"
            rsw.MoveNext()
        Loop
        NewWorks = NewWorks & "" & vbCrLf & "</table>"
    End Function
    Protected Sub Page_Loaded()
        ' Both recordsets are closed before the connection they came from.
        rs.Close()
        rs = Nothing
        rsw.Close()
        rsw = Nothing
       
        DBMS.Close()
    End Sub
End Class
