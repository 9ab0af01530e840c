Imports btBase.Data.ADOConfig
Imports btBase.Data
Imports btBase.String
Imports btBase.Cookies
Imports btBase.Math
Imports ADODB


''' <summary>
''' Lists the member's pictures from Asean_memberpic, SiteListnum per page, and handles bulk
''' deletion. When the query string has send=TotallyDel, TotallyDel runs before the listing query,
''' so the page that is shown no longer has the deleted rows. Page_Loaded closes Rs and then the
''' connection.
''' </summary>
Public Class user_User_products_photo
    Inherits MemberLoginPage
    Protected Rs As Recordset
    Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Send = Request.QueryString("send")
        Select Case Send
            Case "TotallyDel"
                Call TotallyDel()
        End Select
        Rs = DBMS.Execute("select * from Asean_memberpic Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' Order By Id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs.PageSize = SiteListnum
        If Rs.EOF = False Then
            Dim page = Int(Val(IsNull(Request("page"), "1")))
            If page < 1 Then page = 1
            If page > Rs.PageCount Then page = Rs.PageCount
            Rs.AbsolutePage = page
        End If
    End Sub


    Sub TotallyDel()
        '彻底删除
        On Error Resume Next
        Dim Rss, a, ImgUrl, SmallImgUrl
        a = Request.Form("id")
        ' The posted id field is a comma-separated list, so "12,15" handles two pictures. Each id
        ' only matches a row whose P_Userid is the cookie user.
        Dim Arr = Split(a, ",")
        Dim i
        Dim n As Integer = 0
        For i = 0 To UBound(Arr)
            ' Err is cleared for each id, so n counts only the ids where every step ran without
            ' error. An id that matches no row raises an error and is not counted.
            Err.Clear()
            Rss = DBMS.Execute("Select P_Filename,P_Filename_small,ID from Asean_memberpic where id=" & Val(Arr(i)) & " and P_Userid='" & Replace(CookieUserID, "'", "''") & "'", 2, 2)
            ' The full-size and small file names are both resolved under ../upload/info/, and each
            ' file is deleted only if it exists.
            ImgUrl = Server.MapPath("../upload/info/" & Rss("P_Filename").Value)
            SmallImgUrl = Server.MapPath("../upload/info/" & Rss("P_Filename_small").Value)
            If System.IO.File.Exists(ImgUrl) Then System.IO.File.Delete(ImgUrl) '删除图片
            If System.IO.File.Exists(SmallImgUrl) Then System.IO.File.Delete(SmallImgUrl) '删除缩图
            Rss.Delete()
            If Err.Number = 0 Then n = n + 1
            Rss.Close()
        Next i
        ShowAlertMessage("删除了 (" & n & ") 张图片！")
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
