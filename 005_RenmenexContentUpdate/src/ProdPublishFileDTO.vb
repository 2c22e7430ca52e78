''' <summary>
''' Represents parameters for webservice call
''' </summary>
Public Class WsPublishFileDTO
    ''' <summary>
    ''' Plain public fields; strings stay Nothing and integers 0 until assigned.
    ''' </summary>
    Public Source As String
    Public Destination As String
    Public ObjId As Integer
    Public Type As String
    Public FileName As String
    Public FilePath As String
    Public TemplatePath As String
    Public ClassId As Integer
    Public LanguageId As Integer
End Class

''' <summary>
''' Constants for resource types when publishing
''' </summary>
Public Class ProdPublishFileType
    ''' <summary>
    ''' Short codes for the resource type of a publish call.
    ''' </summary>
    Public Const TypeImage As String = "img"
    Public Const TypeDoc As String = "doc"
    Public Const TypeCertImg As String = "cert"
    Public Const ConfigImg As String = "conf"
End Class
