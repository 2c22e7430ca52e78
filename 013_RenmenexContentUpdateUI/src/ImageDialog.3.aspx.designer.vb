Partial Public Class ImageDialog

End Class
