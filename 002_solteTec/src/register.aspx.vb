Imports System.Data.OleDb
Public Class jobs_person_register
    Inherits JobLoginPage
    Protected modify, rs As Object

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Response.Buffer = True
        ' The modify flag from the request decides two things below: whether the already-filled
        ' check applies, and which page the save redirects to.
        modify = IsTrue(Request("modify"))

        Dim bday
        ' Loads the signed-in user's row by PersonId, with single quotes doubled so that a name
        ' containing a quote stays inside the SQL literal.
        rs = Execute("select * from person where uname='" & Replace(PersonId, "'", "''") & "'", 3, 3)
       ' Outside modify mode, a non-null job column means the resume is already complete, so the
       ' script alerts and steps the browser back one page. Response.End then stops everything
       ' after it, including the save.
       If Not modify AndAlso NotNull(rs("job").Value) Then
                Response.Write("<SCRIPT language=JavaScript>alert('你已经登录个人简历，请不要重复登录！');")
           Response.Write("javascript:history.go(-1)</SCRIPT>")
           Response.End()
       end if
        ' The save block runs only when IsNull reports a bday value; otherwise Page_Load ends
        ' without writing anything.
        bday = Request("bday")
        If Not IsNull(bday) Then
            rs("iname").Value = Request("iname")
            rs("code").Value = Request("code")
            rs("mzhu").Value = Request("mzhu")
            rs("pic").Value = Request("pic")
            rs("guoji").Value = Request("guoji")
            rs("tizhong").Value = Request("tizhong")
            rs("shengao").Value = Request("shengao")
            rs("byday").Value = Request("byday")
            rs("edus").Value = Request("edus")
            rs("zym").Value = Request("zym")
            rs("hkb").Value = Request("hkb")
            rs("nianling").Value = Request("nianling")
            rs("marry").Value = Request("marry")
            rs("zzmm").Value = Request("zzmm")
            rs("zcheng").Value = Request("zcheng")
            rs("bday").Value = bday
            rs("sex").Value = Request("sex")
            rs("hka").Value = Request("hka")
            rs("zye").Value = Request("zye")
            rs("zyes").Value = Request("zyes")
            rs("zyms").Value = Request("zyms")
            rs("edu").Value = Request("edu")
            rs("school").Value = Request("school")
            ' Update writes all assigned columns at once, and the recordset is closed before
            ' redirecting. A new user goes on to register2.aspx, while an editor returns to
            ' modify.aspx.
            rs.update()
            rs.close()
                        if NOT modify then
                                Response.Redirect("register2.aspx")
                        else
                                response.redirect("modify.aspx")
                        end if
        End If
    End Sub

    ''' <summary>
    ''' Encodes text for HTML: &lt;, &gt;, double quote and &amp; become entities, a carriage return
    ''' becomes &lt;br&gt;, a tab becomes four spaces, and null gives an empty string.
    ''' </summary>
    Function htmlencode2(str)
        Dim n, l, c
        If IsNull(str) Then
            htmlencode2 = ""
            Exit Function
        End If
        l = Len(str)
        c = ""
        For n = 1 To l
            Select Case Mid(str, n, 1)
                Case "<"
                    c = c & "&lt;"
                Case ">"
                    c = c & "&gt;"
                Case chr(13)
                    c = c & "<br>"
                Case Chr(34)
                    c = c & "&quot;"
                Case "&"
                    c = c & "&amp;"
                Case " "
                    ' A space keeps its plain form only between two non-blank neighbours. In 'a
                    ' b' each of the two spaces touches the other and becomes &nbsp;, and a space
                    ' in the first or last position always becomes &nbsp;.
                    If n + 1 <= l And n - 1 > 0 Then
                        If Mid(str, n + 1, 1) = " " Or Mid(str, n + 1, 1) = Chr(9) Or Mid(str, n - 1, 1) = " " Or Mid(str, n - 1, 1) = Chr(9) Then
                            c = c & "&nbsp;"
                        Else
                            c = c & " "
                        End If
                    Else
                        c = c & "&nbsp;"
                    End If

                Case Chr(9)
                    c = c & "    "
                Case Else
                    c = c & Mid(str, n, 1)
            End Select
        Next
        htmlencode2 = c
    End Function

       ''' <summary>
       ''' Closes the recordset and the shared dbms connection once the page is done.
       ''' </summary>
       Protected Sub Page_Loaded()
                   rs.Close
                   rs=nothing
                   dbms.close()
   End Sub
End Class 
