Option Strict On
Option Explicit On

Partial Public Class BrowseImage
End Class
