Option Strict On
Option Explicit On

Partial Public Class LanguagesObjectInfo

End Class
