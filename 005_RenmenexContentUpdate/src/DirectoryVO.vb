''' <summary>
''' Holds a directory name and path. Neither is checked, and both stay Nothing until set.
''' </summary>
Public Class DirectoryVO
    Public Property DirectoryName() As String
        Set(ByVal value As String)
            _direcoryName = value
        End Set
        Get
            Return _direcoryName
        End Get
    End Property

    Public Property DirectoryPath() As String
        Set(ByVal value As String)
            _direcoryPath = value
        End Set
        Get
            Return _direcoryPath
        End Get
    End Property

    Private _direcoryName As String
    Private _direcoryPath As String
End Class
