Imports ADODB
Public Class jobs_person_liebiao
    Inherits JobLoginPage
    Protected rs As Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The key is trimmed and its quotes doubled, then matched anywhere in job by the %...%
        ' pattern, so an empty key matches every row with a non-null job.
        Dim Key As Object = Replace(Trim(Request("key")), "'", "''")
        rs = DBMS.Execute("select * from SQL_works where job like '%" & Key & "%' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' With no match, the script alerts and steps the browser back one page.
        If rs.EOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('对不起，没有符合搜索条件的记录！');")
            Response.Write("javascript:history.go(-1)</SCRIPT>")
            Response.End()
        End If
        rs.PageSize = AppConst.SiteListnum
        ' No EOF guard is needed here because an empty result has already ended the response.
        rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
    End Sub
    ''' <summary>
    ''' Each character's code is raised by its 1-based position: "ab" (97, 98) becomes codes 98 and
    ''' 100, giving "bd".
    ''' </summary>
    Function encrypt(ByVal ecode) As Object
        Dim ecode2 As String
        Dim i
        ecode2 = ""
        For i = 1 To Len(ecode)
            ecode2 = ecode2 & Chr(Asc(Mid(ecode, i, 1)) + i)
        Next
        Return ecode2
    End Function
    ''' <summary>
    ''' Subtracting the same position offsets undoes encrypt, so decrypt(encrypt(s)) returns s.
    ''' </summary>
    Function decrypt(ByVal dcode) As Object
        Dim decode As String
        decode = ""
        For i As Integer = 1 To Len(dcode)
            decode = decode & Chr(Asc(Mid(dcode, i, 1)) - i)
        Next
        Return decode
    End Function
    ''' <summary>
    ''' Builds two characters per input character from Rnd, each code in 32..125, then drops every
    ''' single quote; empty input gives an empty string.
    ''' </summary>
    Public Function mistake(ByVal preString) As Object
        preString = Trim(preString)
        Dim numIn As Object
        numIn = Len(preString)
        Dim lowerBound As Object
        lowerBound = numIn
        Dim i As Object
        Randomize(numIn)
        Dim fiString As String
        fiString = ""
        For i = 1 To numIn
            ' Rnd with a negative argument reseeds it, so output depends only on the input; each
            ' seed chains the previous code and the last character, so a change to an earlier
            ' character alters all later output.
            lowerBound = Int(94 * Rnd(-Asc(Mid(preString, i, 1)) - lowerBound * Asc(Right(preString, 1)))) + 32
            fiString = fiString & Chr(lowerBound) & Chr(Int(94 * Rnd(-lowerBound)) + 32)
        Next
        Dim recoverString As Object
        recoverString = ""
        For i = 1 To Len(fiString)
            If (Mid(fiString, i, 1) <> "'") Then
                recoverString = recoverString + Mid(fiString, i, 1)
            End If
        Next
        Return recoverString
    End Function
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        Call DBMS.Close()
    End Sub
End Class
