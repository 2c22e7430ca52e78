''' <summary>
''' Carries the outcome of a document publishing operation: a success flag, a list of object ids and
''' a message. The list field is never initialised here, so ObjIdDocuments stays Nothing until a
''' caller assigns a list.
''' </summary>
Public Class SyncPublishDocumentResult

    Private _isSuccess As Boolean
    Public Property IsSuccess() As Boolean
        Get
            Return _isSuccess
        End Get
        Set(ByVal value As Boolean)
            _isSuccess = value
        End Set
    End Property

    Private _objIdDocuments As List(Of Integer)
    Public Property ObjIdDocuments() As List(Of Integer)
        Get
            Return _objIdDocuments
        End Get
        Set(ByVal value As List(Of Integer))
            _objIdDocuments = value
        End Set
    End Property

    Private _message As String
    Public Property Message() As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            _message = value
        End Set
    End Property
End Class
