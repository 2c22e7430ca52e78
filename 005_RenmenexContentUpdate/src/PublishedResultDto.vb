''' <summary>
''' Wraps a single Boolean result, which reads False until a caller sets it.
''' </summary>
Public Class PublishedResultDto

    Public Property Result() As Boolean
        Get
            Return _result
        End Get
        Set(ByVal value As Boolean)
            _result = value
        End Set
    End Property

#Region "Private"
    Private _result As Boolean
#End Region

End Class
