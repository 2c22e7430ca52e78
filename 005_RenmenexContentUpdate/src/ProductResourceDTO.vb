''' <summary>
''' Represents Resource data from webservice
''' </summary>
Public Class ProductResourceDTO
    ''' <summary>
    ''' Plain public fields with no validation; each stays Nothing until assigned.
    ''' </summary>
    Public Path As String
    Public Filename As String
    Public FileType As String
End Class
