''' <summary>
''' Holds the page, parent page, publish web and language ids, plus ParentUrlRewrite.
''' </summary>
Public Class UrlRewritePageDto

    Public Property PublishWebId() As Integer
    Public Property ParentPageId() As Integer
    Public Property ParentUrlRewrite() As String
    Public Property LanguageId() As Integer
    Public Property PageId() As Integer

End Class
