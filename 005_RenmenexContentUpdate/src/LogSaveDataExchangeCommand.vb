' Plain set of values describing one data-exchange log entry for a web and its object ids held in
' one string. The three dates are Nullable, so stages not yet reached can stay unset.
Imports Renmenex.Utility

Public Class LogSaveDataExchangeCommand

#Region "Public Property"
    Public Property ClientId As Integer
    Public Property WebId As Integer
    Public Property ObjIds As String
    Public Property LiveUrl As String
    Public Property LivePath As String
    Public Property FileExtention As String
    Public Property Status As ExchangeActionStatus
    Public Property GenerationDate As Nullable(Of DateTime)
    Public Property PublishDate As Nullable(Of DateTime)
    Public Property DeleteDate As Nullable(Of DateTime)
#End Region
End Class
