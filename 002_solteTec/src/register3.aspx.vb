Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Web
Imports ADODB
Imports solteTec.AppFun
Imports solteTec.DBMS
Imports solteTec.AppConst

''' <summary>
''' Writes the posted job-wish and contact fields into the logged-in person's row, then redirects to
''' main.aspx or, when modify is set, to modify.aspx.
''' </summary>
Public Class jobs_person_register3 : Inherits JobLoginPage
	Protected rs,modify
	Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
        Response.Buffer = True
        modify = IsTrue(Request("modify"))

        ' Quotes in PersonId are doubled so it fits inside the SQL string literal; this read-only
        ' recordset is only used for the two checks below.
        rs = Execute("select * from person where uname='" & Replace(PersonId, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' While gzjl is still null, the person is alerted and sent back in history, and nothing is
        ' saved.
        If IsNull(rs("gzjl").Value) Then
            Response.Write("<SCRIPT language=JavaScript>alert('用户非法操作，请按照顺序填写求职简历！');")
            Response.Write("javascript:history.go(-1)</SCRIPT>")
            Return
        End If
        ' Without modify, a row that already has a job is refused, so job data is only filled once
        ' outside edit mode.
        If Not modify AndAlso NotNull(rs("job").Value) Then
            Response.Write("<SCRIPT language=JavaScript>alert('你已经登录个人简历，请不要重复登录！');")
            Response.Write("javascript:history.go(-1)</SCRIPT>")
            Return
        End If

        Dim cname = Request("cname")
        ' With no cname in the request the page just renders and nothing is written.
        If IsNull(cname) Then Return
        Dim jobtype = Request("jobtype"), job = Request("job"), jobs = Request("jobs")
        Dim job1 = Request("job1"), job1s = Request("job1s"), job2 = Request("job2"), job2s = Request("job2s")
        Dim yuex = Request("yuex")
        ' Only otheryq and grzz go through htmlencode2; the other fields are stored as sent.
        Dim otheryq = htmlencode2(Request("otheryq"))
        Dim grzz = htmlencode2(Request("grzz"))

        Dim jtphone = Request("jtphone"), phone = Request("phone"), gzdd = Request("gzdd"), gzdd1 = Request("gzdd1"), gzdd2 = Request("gzdd2"), gzdd3 = Request("gzdd3"), gzdd4 = Request("gzdd4"), gzdd5 = Request("gzdd5")
        Dim posts = Request("posts"), callnum = Request("callnum"), email = Request("email"), emails = Request("emails"), shouji = Request("shouji")
        Dim oicq = Request("oicq"), workdate = Request("workdate"), http = Request("http"), address = Request("address")

        If yuex = "" Then yuex = "面议"
        If otheryq = "" Then otheryq = "无其他要求"
        If callnum = "" Then callnum = "未知"
        If oicq = "" Then oicq = "未知"
        If http = "" Then http = "http://"

        rs.close
        ' Reopened with an optimistic lock so the fields below can be assigned and saved by Update
        ' on the same person row.
        rs = Execute("select * from person where uname='" & Replace(PersonId, "'", "''") & "'", CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        rs("cname").Value = cname
        rs("jobtype").Value = jobtype
        rs("job").Value = job
        rs("jobs").Value = jobs
        rs("job1").Value = job1
        rs("job1s").Value = job1s
        rs("job2").Value = job2
        rs("job2s").Value = job2s
        rs("grzz").Value = grzz
        rs("gzdd1").Value = gzdd1
        rs("gzdd2").Value = gzdd2
        rs("gzdd3").Value = gzdd3
        rs("gzdd4").Value = gzdd4
        rs("gzdd5").Value = gzdd5
        rs("emails").Value = emails
        rs("shouji").Value = shouji
        rs("jtphone").Value = jtphone
        rs("posts").Value = posts
        rs("workdate").Value = workdate
        rs("yuex").Value = yuex
        rs("otheryq").Value = otheryq
        rs("phone").Value = phone
        rs("gzdd").Value = gzdd
        rs("callnum").Value = callnum
        rs("email").Value = email
        rs("oicq").Value = oicq
        rs("http").Value = http
        rs("address").Value = address
        ' idate is set to the time of this save, on both first entry and modification.
        rs("idate").Value = Now()
        rs.update
        rs.close
        
        ' Response.Redirect with only a URL also ends the response, so nothing after it runs.
        If Not modify Then
            Response.Redirect("main.aspx")
        Else
            Response.Redirect("modify.aspx")
        End If
	End Sub

    ''' <summary>
    ''' Builds rstr one character at a time: &lt;, &gt;, " and &amp; become entities, CR becomes
    ''' &lt;br&gt;, and tab becomes four spaces. A space becomes &amp;nbsp; when it is at either end
    ''' or beside another space or tab, and stays plain otherwise. Null input returns "".
    ''' </summary>
    Public Function htmlencode2(ByVal str)
        If IsNull(str) Then Return ""
        Dim l = Len(str), rstr = "", i
        Dim s As String
        For i = 1 To l
            s = mid(str, i, 1)
            If s = "<" Then
                rstr = rstr & "&lt;"
            ElseIf s = ">" Then
                rstr = rstr & "&gt;"
            ElseIf s = Chr(13) Then
                rstr = rstr & "<br>"
            ElseIf s = Chr(34) Then
                rstr = rstr & "&quot;"
            ElseIf s = "&" Then
                rstr = rstr & "&amp;"
            ElseIf s = " " Then
                ' Example: in "a  b" each space has a space neighbour, giving "a&nbsp;&nbsp;b",
                ' while "a b" keeps its single plain space; LF is passed through, so CRLF gives
                ' "<br>" plus LF.
                If ((i + 1 <= l) And (i - 1 > 0)) Then
                    If (Mid(str, i + 1, 1) = " ") Or (Mid(str, i + 1, 1) = Chr(9)) Or (Mid(str, i - 1, 1) = " ") Or (Mid(str, i - 1, 1) = Chr(9)) Then
                        rstr = rstr & "&nbsp;"
                    Else
                        rstr = rstr & " "
                    End If
                Else
                    rstr = rstr & "&nbsp;"
                End If
            ElseIf s = Chr(9) Then
                rstr = rstr & "    "
            Else
                rstr = rstr & Mid(str, i, 1)
            End If
        Next
        Return rstr
    End Function

	Protected Sub Page_Loaded()
        Close()
	End Sub
End Class
