Imports System
Imports solteTec

''' <summary>
''' Tag whose HTML is the C_copyright field value, placed after a line break.
''' </summary>
Public Class ST_版权信息
    Inherits SQLTagBase

    Public Overrides Function GetTagHtml() As String
        Dim Strings As String = ""
        ' The result always starts with vbCrLf, so an empty C_copyright value still yields a
        ' two-character string rather than an empty one.
        Strings += vbcrlf
        '-----------------------------------
        Strings &= ""
        '-----------------------------------
        Strings &= Me.Field("C_copyright")
        Strings &= ""
        '-----------------------------------
        Return Strings
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "版权信息"
        End Get
    End Property

    Public Overrides ReadOnly Property Language() As solteTec.CodeLanguage
        Get
            Return CodeLanguage.NETVB
        End Get
    End Property

    Public Overrides ReadOnly Property SQLSelect() As String
        Get
            Dim SqlString As String = ""

            ' TOP 1 limits the query to one Asean_config row; without ORDER BY, which row comes
            ' back is up to the database.
            SqlString &= "
SELECT TOP 1 * FROM Asean_config"

            Return SqlString
        End Get
    End Property
End Class
