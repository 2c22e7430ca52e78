Option Strict On
Option Explicit On

Partial Public Class BrowseObjectInfo

End Class
