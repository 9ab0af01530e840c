Imports solteTec.DBMS

''' <summary>
''' Only calls the inherited Close; the class adds no other behavior.
''' </summary>
Public Class SMS_find
    Inherits MemberSmsPage


    Protected Sub Page_Loaded()
        Close()
    End Sub

End Class
