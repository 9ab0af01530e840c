Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Include/GetCode.aspx: the security code for the sign-in forms (Admin_check, Install, user_login, sms_login...).
''' Keeps a short random code in Session("GetCode") and sends it drawn as a PNG image.
''' </summary>
Public Class Include_GetCode
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim code As String = New Random().Next(1000, 10000).ToString()
        Session("GetCode") = code
        Response.Clear()
        Response.ContentType = "image/png"
        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)
        Using bmp As New Bitmap(50, 20), g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold, GraphicsUnit.Pixel), ms As New IO.MemoryStream()
            g.Clear(Color.White)
            For i As Integer = 0 To code.Length - 1
                g.DrawString(code.Substring(i, 1), f, Brushes.Black, 2 + i * 12, 1)
            Next
            bmp.Save(ms, ImageFormat.Png)
            ms.WriteTo(Response.OutputStream)
        End Using
        Response.End()
    End Sub
End Class
