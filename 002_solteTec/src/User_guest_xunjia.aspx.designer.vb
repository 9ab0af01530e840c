Partial Public Class user_User_guest_xunjia
End Class
