''' <summary>
''' Numbers listing kinds 1 to 6, with -1 meaning all of them.
''' </summary>
Public Enum InfoType
    所有 = -1
    供应 = 1
    求购 = 2
    合作 = 3
    代理 = 4
    库存 = 5
    加工 = 6
End Enum
