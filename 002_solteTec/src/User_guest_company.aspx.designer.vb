Partial Public Class user_User_guest_company
End Class
