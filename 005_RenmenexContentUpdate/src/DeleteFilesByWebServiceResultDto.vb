''' <summary>
''' Carries the outcome of one delete request as three integers: a published page id, an object id
''' and a status code. Both ids start at 0, and the status also defaults to 0, so an unset result
''' reads as all zeros.
''' </summary>
Public Class DeleteFilesByWebServiceResultDto

#Region "Private"
    Private _publishedPageId As Integer = 0
    Private _objId As Integer = 0
    Private _deleteStatus As Integer
#End Region

    Public Property PublishedPageId() As Integer
        Get
            Return _publishedPageId
        End Get
        Set(ByVal value As Integer)
            _publishedPageId = value
        End Set
    End Property


    Public Property ObjId() As Integer
        Get
            Return _objId
        End Get
        Set(ByVal value As Integer)
            _objId = value
        End Set
    End Property


    Public Property DeleteStatus() As Integer
        Get
            Return _deleteStatus
        End Get
        Set(ByVal value As Integer)
            _deleteStatus = value
        End Set
    End Property

End Class
