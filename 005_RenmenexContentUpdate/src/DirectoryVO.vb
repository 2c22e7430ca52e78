''' <summary>
''' Holds a directory's name and path as two independent strings, both Nothing until set; nothing
''' keeps them consistent with each other.
''' </summary>
Public Class DirectoryVO
    Public Property DirectoryName() As String
        Set(ByVal value As String)
            _directoryName = value
        End Set
        Get
            Return _directoryName
        End Get
    End Property

    Public Property DirectoryPath() As String
        Set(ByVal value As String)
            _directoryPath = value
        End Set
        Get
            Return _directoryPath
        End Get
    End Property

    Private _directoryName As String
    Private _directoryPath As String
End Class
