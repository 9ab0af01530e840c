Public Class shopping_sendform
    Inherits ChannelPage
End Class
