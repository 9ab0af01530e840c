Imports solteTec.DBMS
Imports solteTec.AppFun

''' <summary>
''' Declares no members, so subclasses get only what MemberSmsPage already provides.
''' </summary>
Public MustInherit Class ManageSmsPage ' "管理频道"的基类
    Inherits MemberSmsPage

End Class
