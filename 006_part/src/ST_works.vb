' Renders rows from a SQL query as an HTML table of links, with the row limit taken from the first
' input; GetTagHtml reads List until EOF.
Imports solteTec
Imports System.Net


Public Class ST_works
    Inherits SQLTagBase

    Public Overrides Function GetTagHtml() As String
        Dim S As String = ""

        S &= vbCrLf & "<table>"

        ' Reads from the cursor's current position and leaves it at the end.
        While Not List.EOF
            ' Each value is HTML-encoded; id becomes the link target, and job becomes both the
            ' title and the label.
            S &= vbCrLf & "<tr><td><a href=""" & WebUtility.HtmlEncode(Convert.ToString(Field("id"))) & """ title=""" & WebUtility.HtmlEncode(Convert.ToString(Field("job"))) & """>" & WebUtility.HtmlEncode(Convert.ToString(Field("job"))) & "</a></td></tr>"
            List.MoveNext()
        End While
        S &= vbCrLf & "</table>"

        Return S
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "works"
        End Get
    End Property
    Public Overrides ReadOnly Property Language() As CodeLanguage
        Get
            Return solteTec.CodeLanguage.SQL
        End Get
    End Property


    Public Overrides ReadOnly Property SQLSelect() As String
        Get
            Dim S As String = ""
            Dim TopCount As Integer = 0

            ' Non-numeric input leaves TopCount at 0, so the query is SELECT TOP 0 and returns no
            ' rows.
            Integer.TryParse(Convert.ToString(Input(0)), TopCount)
            S &= vbCrLf & "SELECT TOP " & TopCount & " * FROM Aldano_works"

            Return S
        End Get
    End Property

End Class
