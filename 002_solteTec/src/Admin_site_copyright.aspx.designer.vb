Option Strict On
Option Explicit On

Partial Public Class Admin_Admin_site_copyright
End Class
