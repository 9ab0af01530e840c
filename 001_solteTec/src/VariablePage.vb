''' <summary>
''' Keeps a per-page dictionary of named values. GetVariable yields Nothing for unknown keys, and
''' SetVariable overwrites an existing key or adds a new one, so repeated sets never throw on
''' duplicates.
''' </summary>
Public Class VariablePage
    Inherits ClientPage

    Public Sub New()
        lstVariable = New Dictionary(Of String, Object)()
    End Sub

    Protected lstVariable As IDictionary(Of String, Object)

    Protected Function GetVariable(ByVal key As String) As Object
        If lstVariable.Keys.Contains(key) Then
            Return lstVariable(key)
        End If
        Return Nothing
    End Function
    Protected Sub SetVariable(ByVal key As String, ByVal val As Object)
        If lstVariable.Keys.Contains(key) Then
            lstVariable(key) = val
        Else
            lstVariable.Add(key, val)
        End If
    End Sub
End Class
