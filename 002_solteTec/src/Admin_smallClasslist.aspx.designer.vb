Option Strict On
Option Explicit On

Partial Public Class Admin_Admin_smallClasslist
End Class
