Imports Renmenex.ContentUpdate
Imports System.Web.UI


Partial Class DefaultD
    Inherits System.Web.UI.Page

End Class
