''' <summary>
''' Describes one publish validation failure: the page and language it concerns and the name of the
''' field that failed. Both ids default to 0 and the field name to Nothing until set.
''' </summary>
Public Class PublishValidationDto
    Public Property PageId() As Integer
        Get
            Return _pageId
        End Get
        Set(ByVal value As Integer)
            _pageId = value
        End Set
    End Property


    Public Property LanguageId() As Integer
        Get
            Return _languageId
        End Get
        Set(ByVal value As Integer)
            _languageId = value
        End Set
    End Property


    Public Property InvalidFieldName() As String
        Get
            Return _invalidFieldName
        End Get
        Set(ByVal value As String)
            _invalidFieldName = value
        End Set
    End Property

    Private _pageId As Integer
    Private _languageId As Integer
    Private _invalidFieldName As String

End Class
