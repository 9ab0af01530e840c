''' <summary>程序中使用的枚举。</summary>
Public Class AppEnum
    ''' <summary>会员状态（Asean_Member.M_Habitus）。</summary>
    Public Enum what_Userhabitus
        ''' <summary>未通过邮件验证</summary>
        Confirm_Ed = 0
        ''' <summary>帐号被管理员停用</summary>
        Stop_User = 1
        ''' <summary>免费会员</summary>
        Common = 3
        ''' <summary>收费会员（金牌供应商）</summary>
        Finance_Ed = 11
    End Enum
End Class
