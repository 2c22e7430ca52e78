Option Strict On
Option Explicit On

Partial Public Class WorkflowObjectInfo

End Class
