' Admin index page on a SafePage base with an empty Load handler.
Option Strict Off
Option Explicit On

Imports System.Web.UI

Public Class Admin_Index
    Inherits SafePage
   
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
    End Sub
End Class
