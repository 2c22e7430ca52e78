Option Strict On
Option Explicit On

Partial Public Class NewsletterCategoriesObjectInfo

End Class
