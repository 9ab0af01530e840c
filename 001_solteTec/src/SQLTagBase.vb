Imports b2b.DBMS.Data
Imports ADODB

''' <summary>
''' Supplies the recordset that generated tag classes render from: they provide SQLSelect and
''' GetTagHtml, and their code reads rows through Field, List and EOF.
''' </summary>
Public MustInherit Class SQLTagBase
    Inherits DynamicTag

    Private rslist As Recordset

    Public MustOverride Function GetTagHtml() As String

    Public MustOverride ReadOnly Property SQLSelect() As String

    ''' <summary>
    ''' The query runs only while no recordset is held, and it is opened keyset and read-only, so
    ''' repeated calls inside one render reuse the same rows.
    ''' </summary>
    Private Sub ExecuteSQL()
        If rslist Is Nothing Then
            rslist = DBMS.Execute(Me.SQLSelect, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        End If
    End Sub

    ''' <summary>
    ''' Errors come back as text naming the tag instead of being thrown, and the Finally block
    ''' closes the recordset so the next render queries again.
    ''' </summary>
    Public Overrides Function GetContext() As String
        Try
            Me.ExecuteSQL()
            Return Me.GetTagHtml()
        Catch ex As Exception
            Return "执行动态SQL标签" & ChrW(8220) & Me.Name & ChrW(8221) & "出错：" & ex.Message
        Finally
            If Me.rslist IsNot Nothing Then
                Me.rslist.Close()
                Me.rslist = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' The recordset is left open here; a column name repeated in the result would make
    ''' Dictionary.Add throw.
    ''' </summary>
    Public Function GetFieldList() As Dictionary(Of String, DataTypeEnum)
        Me.ExecuteSQL()
        Dim d As New Dictionary(Of String, DataTypeEnum)()
        For i As Integer = 0 To Me.rslist.Fields.Count - 1
            d.Add(Me.rslist.Fields(i).Name, Me.rslist.Fields(i).Type)
        Next
        Return d
    End Function

    Public Function Field(ByVal fieldName As String) As Object
        ' State 1 is adStateOpen; names are compared case-insensitively, and DBNull, a closed
        ' recordset and an unknown name all give Nothing.
        If Me.rslist IsNot Nothing AndAlso Me.rslist.State = 1 Then
            For i As Integer = 0 To Me.rslist.Fields.Count - 1
                If String.Compare(Me.rslist.Fields(i).Name, fieldName, True) = 0 Then
                    If TypeOf Me.rslist.Fields(i).Value Is DBNull Then
                        Return Nothing
                    End If
                    Return Me.rslist.Fields(i).Value
                End If
            Next
        End If
        Return Nothing
    End Function

    Public ReadOnly Property List() As Recordset
        Get
            Return Me.rslist
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return Me.rslist.EOF
        End Get
    End Property
End Class
