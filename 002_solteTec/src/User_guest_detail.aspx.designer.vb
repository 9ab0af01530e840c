Partial Public Class user_User_guest_detail
End Class
