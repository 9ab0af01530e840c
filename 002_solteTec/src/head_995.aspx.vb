Imports solteTec.DBMS
Imports System.Web.UI.WebControls
Imports System.Web

Public Class Head_995
    Inherits solteTec.BasePage

    ''' <summary>
    ''' Each section tab gets an image name and a text colour, both reset on every load so exactly
    ''' one state applies per request; indexpic has no colour partner.
    ''' </summary>
    Protected infopic, infofont, Productspic, Productsfont, Companypic, Companyfont, Shoppingfont, Shoppingpic, indexpic
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim PagePath, i, temp
        ' Split on "/" leaves an empty first item, so index 1 is the first path folder, e.g.
        ' "/products/list.aspx" gives "products".
        PagePath = Split(Request.FilePath, "/")
        ' A root page such as "/default.aspx" yields its file name here, so no section tab below
        ' matches it.
        temp = PagePath(1)
        ' Section names are matched ignoring case; "top1.gif" with white text marks the
        ' highlighted tab.
        If (String.Compare(temp, "info", True) = 0) Then
            infopic = "top1.gif"
            infofont = "#FFFFFF"
        Else
            infopic = "top2.gif"
            infofont = ""
        End If
        ' Each section check stands alone, so a folder matching none of the four names leaves
        ' every section tab on "top2.gif".
        If (String.Compare(temp, "products", True) = 0) Then
            Productspic = "top1.gif"
            Productsfont = "#FFFFFF"
        Else
            Productspic = "top2.gif"
            Productsfont = ""
        End If
        If (String.Compare(temp, "company", True) = 0) Then
            Companypic = "top1.gif"
            Companyfont = "#FFFFFF"
        Else
            Companypic = "top2.gif"
            Companyfont = ""
        End If
        If (String.Compare(temp, "shopping", True) = 0) Then
            Shoppingfont = "#FFFFFF"
            Shoppingpic = "top1.gif"
        Else
            Shoppingpic = "top2.gif"
            Shoppingfont = ""
        End If
        ' The home tab is highlighted only when temp passes AppFun.IsNull.
        If AppFun.IsNull(temp) Then
            indexpic = "top1.gif"
        Else
            indexpic = "top2.gif"
        End If
    End Sub
    ''' <summary>
    ''' Page_Load itself never uses DBMS; this method only calls its Close.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
