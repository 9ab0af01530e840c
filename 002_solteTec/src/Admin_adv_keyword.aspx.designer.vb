Option Strict On
Option Explicit On


Partial Public Class Admin_Admin_adv_keyword

    Protected menuid As Object

    Protected typeid As Object

    Protected menuname As Object

    Protected adsortname As Object

    Protected rs As Object

    Protected LngPage As Object
End Class
