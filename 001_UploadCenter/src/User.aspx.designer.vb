Option Strict On
Option Explicit On


Partial Public Class User
End Class
