Imports System.Data.OleDb
Public Class jobs_person_register2
    Inherits JobLoginPage
    Protected modify As Object
    Protected rs As ADODB.Recordset

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Response.Buffer = True
        modify = IsTrue(Request("modify"))
        ' The row is read here with arguments 1,1 only to check how far the user has got.
        rs = Execute("select * from person where uname='" & Replace(PersonId, "'", "''") & "'", 1, 1)
        ' A null iname means the first page was never saved, so the user is alerted and sent back,
        ' which makes that page a precondition for this one.
        If IsNull(rs.Fields("iname").Value) Then
            Response.Write("<SCRIPT language=JavaScript>alert('用户非法操作，请按照顺序填写求职简历！');")
            Response.Write("javascript:history.go(-1)</SCRIPT>")
            Response.End()
        End If
        ' This is the same duplicate check as on the first page and is skipped in modify mode.
        If Not modify AndAlso NotNull(rs.Fields("job").Value) Then
            Response.Write("<SCRIPT language=JavaScript>alert('你已经登录个人简历，请不要重复登录！');")
            Response.Write("javascript:history.go(-1)</SCRIPT>")
            Response.End()
        End If
        Dim gzjl
        ' The free-text fields gzjl, othertc and mubiao go through htmlencode2 before storage, so
        ' the stored text already carries entities and <br> tags.
        gzjl = htmlencode2(Request("gzjl"))
        If IsNull(gzjl) Then Exit Sub
        Dim language, languages, lanlevel, lanlevels
        language = Request("language")
        languages = Request("languages")
        lanlevel = Request("lanlevel")
        lanlevels = Request("lanlevels")

        Dim pthua '普通话
        pthua = Request("pthua")
        Dim rctype '人才类别
        rctype = Request("rctype")

        Dim computer
        computer = Request("computer")

        Dim othertc, mubiao
        othertc = htmlencode2(Request("othertc"))
        mubiao = htmlencode2(Request("mubiao"))
        Dim gznum
        gznum = Request("gznum")
        ' An empty other-skills entry, including an absent value that htmlencode2 turned into an
        ' empty string, is stored as a fixed placeholder text instead.
        If othertc = "" Then
            othertc = "无其他特长"
        End If
        ' The check recordset is closed and the row is fetched again with arguments 3,3, the same
        ' form the first page uses before assigning fields and calling Update.
        rs.Close()
        rs = Execute("select * from person where uname='" & Replace(PersonId, "'", "''") & "'", 3, 3)
        rs.Fields("gznum").Value = gznum
        rs.Fields("mubiao").Value = mubiao
        rs.Fields("gzjl").Value = gzjl
        rs.Fields("language").Value = language
        rs.Fields("languages").Value = languages
        rs.Fields("lanlevel").Value = lanlevel
        rs.Fields("lanlevels").Value = lanlevels
        rs.Fields("pthua").Value = pthua
        rs.Fields("rctype").Value = rctype
        rs.Fields("computer").Value = computer
        rs.Fields("othertc").Value = othertc
        ' After Update the recordset is closed; new users continue to register3.aspx and editors
        ' go back to modify.aspx.
        rs.Update()
        rs.Close()
        If not modify then 
                response.Redirect("register3.aspx")
        else
        Response.Redirect("modify.aspx")
        end if
    End Sub

    ''' <summary>
    ''' This is the same encoder as in register.aspx.vb; for example, ' x' yields '&amp;nbsp;x'
    ''' because the space has no left neighbour.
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
                    If n + 1 <= l And n - 1 > 0 Then
                        ' A lone space between two non-blank characters stays plain, so 'a b' is
                        ' output unchanged.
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

   Protected Sub Page_Loaded()
                       ' Closes the shared dbms connection once the page is done.
                       dbms.close()
   End Sub
End Class
