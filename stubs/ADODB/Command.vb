' Stand-in for the COM ADODB interop (Interop.ADODB.dll), backed by SQLite through Mono.Data.Sqlite.
' Command: a statement whose values are marked ? in its text and handed to Execute (ADO's Parameters array).
Namespace ADODB

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String

        ''' <summary>Runs CommandText with the values bound in order to its ? marks, as SQLite parameters; rows come back
        ''' in a Recordset as from Connection.Execute (closed when the statement returns none).</summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object = Nothing,
                                Optional ByVal Options As Integer = -1) As Recordset
            Dim rs As New Recordset()
            rs.Values = Array.ConvertAll(If(CType(Parameters, Object()), New Object() {}), Function(v) Recordset.ToDb(v, Nothing))
            rs.Open(CommandText, ActiveConnection)
            Return rs
        End Function
    End Class

End Namespace
