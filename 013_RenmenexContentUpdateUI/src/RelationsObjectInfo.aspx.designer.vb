Option Strict On
Option Explicit On

Partial Public Class RelationsObjectInfo

End Class
