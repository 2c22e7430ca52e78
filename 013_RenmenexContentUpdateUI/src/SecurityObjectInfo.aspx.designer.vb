Option Strict On
Option Explicit On

Partial Public Class SecurityObjectInfo

End Class
