Option Strict On
Option Explicit On


Partial Public Class Connect
End Class
