' Sends a site-wide search to the search page of the section chosen by I_type, passing the keyword
' along. For most sections AppConst.JtHtml picks a static .html page or a dynamic .aspx page.
' Exhibitions and classifieds always use one fixed target.
Imports System
Imports System.Web
Imports System.Web.UI

Public Class search
    Inherits solteTec.ChannelPage

    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim I_type = Request("I_type")
        ' Encoding the keyword once keeps spaces and ampersands from breaking every query string
        ' built below.
        Dim keyword = Server.UrlEncode(Request("keyword"))
        Select Case I_type
            Case 1'资讯
                If AppConst.JtHtml = True Then
                    ' Only the info search passes I_type on to the target page.
                    Response.Redirect("info/search.html?keyword=" & keyword & "&I_type=" & I_type)
                Else
                    Response.Redirect("info/search.aspx?keyword=" & keyword & "&I_type=" & I_type)
                End If
            Case 2'产品
                If AppConst.JtHtml = True Then
                    Response.Redirect("products/search.html?keyword=" & keyword & "")
                Else
                    Response.Redirect("products/search.aspx?keyword=" & keyword & "")
                End If
            Case 3'企业
                If AppConst.JtHtml = True Then
                    Response.Redirect("company/search.html?keyword=" & keyword & "")
                Else
                    Response.Redirect("company/search.aspx?keyword=" & keyword & "")
                End If
            Case 4'展会
                ' Exhibitions leave the site for an external search, whatever JtHtml says.
                Response.Redirect("http://www.expo-portal.example/Search.aspx?Field=Title&ClassID=&keyword=" & keyword & "")
            Case 5'招聘
                If AppConst.JtHtml = True Then
                    Response.Redirect("Jobs/search.html?keyword=" & keyword & "")
                Else
                    ' The dynamic jobs page reads the keyword as key and also gets stype and gzdd.
                    Response.Redirect("Jobs/search.aspx?stype=company&gzdd=noxz&key=" & keyword & "")
                End If
            Case 6'供求
                Response.Redirect("classad/search.aspx?item=全部&keyword=" & keyword & "")
            ' A numeric I_type outside 1 to 6 lands on the home page.
            Case Else
                Response.Redirect("index.html")
        End Select
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
