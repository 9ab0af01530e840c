Option Strict On
Option Explicit On

Partial Public Class Admin_ShowMakeInfo
End Class
