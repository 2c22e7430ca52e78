Option Strict On
Option Explicit On

Partial Public Class PropertiesObjectInfo

End Class
