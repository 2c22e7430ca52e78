Option Strict On
Option Explicit On

Partial Public Class mailer
End Class
