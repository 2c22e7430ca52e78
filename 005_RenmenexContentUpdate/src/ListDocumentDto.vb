''' <summary>
''' Flat set of auto-implemented properties for one file record, with ids, file metadata and display
''' options and no logic; FileDate is nullable, so an absent date reads as Nothing rather than a
''' default Date.
''' </summary>
Public Class ListDocumentDto
    Public Property ListDocumentId As Integer
    Public Property ObjIdList As Integer
    Public Property ObjIdDocument As Integer
    Public Property UploadOrigin As Integer
    Public Property FileType As String
    Public Property FileSize As Integer
    Public Property FileDate As Date?
    Public Property Version As Integer
    Public Property LanguageId As Integer
    Public Property FileName As String
    Public Property FilePath As String
    Public Property Legend As String
    Public Property UsePdfBrowser As Boolean

End Class
