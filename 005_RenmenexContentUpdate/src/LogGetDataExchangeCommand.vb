' Plain set of filter values for reading data-exchange log entries. The dates are Nullable, so
' either end of the range can be left unset.
Imports Renmenex.Utility

Public Class LogGetDataExchangeCommand

#Region "Public Property"
    Public Property ClientId As Integer
    Public Property DateGetFrom As Nullable(Of DateTime)
    Public Property DateGetTo As Nullable(Of DateTime)
    Public Property GetParameter As String
    Public Property ErrorMessage As String
    Public Property Filenames As String
    Public Property Session As Session
#End Region
End Class
