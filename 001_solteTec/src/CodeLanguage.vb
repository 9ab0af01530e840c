''' <summary>
''' A language bit (1 or 2) is combined with a kind bit (16 or 32), e.g. VbAspx = 32 Or 1 = 33.
''' </summary>
Public Enum CodeLanguage
    VB = 1
    Code = 16
    VbCode = Code Or VB
    Aspx = 32
    VbAspx = Aspx Or VB
    CSharp = 2
    CSharpCode = Code Or CSharp
    CShartAspx = Aspx Or CSharp
    ' Names the three sample tags (003, 004, 006) return from Language. Each is VbAspx plus a
    ' bit of its own, so DynamicTag compiles them as VB from ASPX-style sources and ToString
    ' gives the name back when Admin_SQLTag stores it in T_Language.
    文章内容 = 64 Or VbAspx
    SQL = 128 Or VbAspx
    NETVB = 256 Or VbAspx
End Enum
