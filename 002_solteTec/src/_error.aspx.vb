Imports System
Imports System.Web
Imports System.Web.UI
Public Class _error : Inherits Page
    Protected strError As String, homePage As String
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Errors are ignored from here on, so a missing cookie or referrer does not stop the page
        ' from rendering.
        On Error Resume Next
        Dim objErr As Exception = Server.GetLastError()
        ' Clearing the error stops ASP.NET from handling it further.
        Server.ClearError()
        If objErr Is Nothing Then
            strError = Server.UrlDecode(Request.Cookies("errormsg").Value)
        Else
            strError = objErr.Message
        End If
        ' Messages are separated by "|", and each non-empty part becomes one list item, so "a||b"
        ' gives two items.
        Dim arrErr As Object = strError.Split("|")
        Dim errRows As String
        strError = ""
        For Each errRows In arrErr
            If Not String.IsNullOrEmpty(errRows) Then strError &= "<li></li><font color='#000000'>" & errRows & "</font><br>"
        Next

        homePage = Request.ServerVariables("http_referer")
        Dim strUserPath, strManagePath
        strUserPath = "/" & LCase(AppConst.UserPath) & "/"
        strManagePath = "/" & LCase(AppConst.ManagePath) & "/"

        ' A referrer in the manage area links back to the admin main page, one outside the user
        ' area links to the site root, and any other referrer links to the user main page.
        If InStr(LCase(homePage), strManagePath) > 0 Then
            homePage = AppConst.SiteUrl & strManagePath & "/Admin_main.aspx"
        ElseIf InStr(LCase(homePage), strUserPath) = 0 Then
            homePage = AppConst.SiteUrl
        Else
            homePage = AppConst.SiteUrl & strUserPath & "/User_system_main.aspx"
        End If
    End Sub
End Class
