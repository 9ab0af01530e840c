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
End Enum
