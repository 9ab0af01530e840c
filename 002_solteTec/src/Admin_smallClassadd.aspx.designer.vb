Option Strict On
Option Explicit On

Partial Public Class Admin_Admin_smallClassadd
End Class
