''' <summary>
''' Renders the tag named by the t request value through AppFun.DynamicExecute and writes the
''' result. Unless p is true, the output first passes through AppFun.ConvertHtmlToJS. Nothing is
''' written when AppFun.IsNull reports t as null or the result is Nothing.
''' </summary>
Public Class TagJS
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strResult As String
        Dim Per As Boolean = AppFun.IsTrue(Request("p"))
        Dim strTag As String = Request("t")

        If AppFun.IsNull(strTag) Then
        Else
            strResult = AppFun.DynamicExecute(strTag)
            If strResult Is Nothing = False Then
                If Per = False Then
                    strResult = AppFun.ConvertHtmlToJS(strResult)
                End If
                Response.Write(strResult & vbCrLf)
            End If
        End If
    End Sub
End Class
