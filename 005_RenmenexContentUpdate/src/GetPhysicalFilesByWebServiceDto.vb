''' <summary>
''' Carries a success flag, a message and a dictionary from string keys to lists of strings.
''' Documents has no default, so it is Nothing until assigned and must be checked before
''' enumerating. IsSuccess defaults to False.
''' </summary>
Public Class GetPhysicalFilesByWebServiceDto
    Public Property IsSuccess() As Boolean
        Get
            Return _isSuccess
        End Get
        Set(ByVal value As Boolean)
            _isSuccess = value
        End Set
    End Property


    Public Property Message() As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            _message = value
        End Set
    End Property


    Public Property Documents() As Dictionary(Of String, List(Of String))
        Get
            Return _documents
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of String)))
            _documents = value
        End Set
    End Property

#Region "Private"
    Private _isSuccess As Boolean
    Private _message As String
    Private _documents As Dictionary(Of String, List(Of String))
#End Region

End Class
