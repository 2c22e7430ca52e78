Option Strict On
Option Explicit On

Partial Public Class SelectionBasisObjectInfo

End Class
