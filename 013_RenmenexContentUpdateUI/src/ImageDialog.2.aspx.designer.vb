Partial Public Class ImageDialog
    Inherits System.Web.UI.Page

End Class
