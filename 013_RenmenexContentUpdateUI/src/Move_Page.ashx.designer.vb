Option Strict On
Option Explicit On


Partial Public Class MovePage
End Class
