Option Strict On
Option Explicit On


Partial Public Class Admin_Admin_adv_keywordedit

    Protected menuid As Object

    Protected typeid As Object

    Protected menuname As Object

    Protected adsortname As Object

    Protected rs As Object
End Class
