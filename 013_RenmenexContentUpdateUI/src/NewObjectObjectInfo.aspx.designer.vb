Option Strict On
Option Explicit On

Partial Public Class NewObjectObjectInfo

End Class
