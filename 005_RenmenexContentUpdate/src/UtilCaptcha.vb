' Keeps captcha values per key in a list in application state, which all requests of the web
' application share. SetCaptcha prunes expired entries and adds a value only for a new key, and
' GetCaptcha looks a value up. Both hold CaptchaLock around every access to the list, and both
' need a current HTTP context.
Imports System.Web

Public Class CaptchaDto

    Public Property Key() As String
    Public Property Value() As String
    ''' <summary>
    ''' Set when the object is created, so an entry made at 10:00 expires at 10:30.
    ''' </summary>
    Public Property Expired() As Date = Date.Now.AddMinutes(30)

End Class

Public Class UtilCaptcha

    Private Const CaptchaKeyApp As String = "CaptchaKeyApp_"
    Private Shared ReadOnly CaptchaLock As New Object()

#Region " Captcha for a forum (+) "

#Region " Captcha array (+) "

    Public Shared Sub SetCaptcha(uniqueKey As String, val As String)
        SyncLock CaptchaLock

        RemoveExpiredCaptcha()

        Dim captchas As List(Of CaptchaDto)

        If HttpContext.Current.Application(CaptchaKeyApp) Is Nothing Then
            captchas = New List(Of CaptchaDto)

            HttpContext.Current.Application(CaptchaKeyApp) = captchas
        Else
            captchas = DirectCast(HttpContext.Current.Application(CaptchaKeyApp), List(Of CaptchaDto))
        End If

        ' A key that is already present keeps its first value and expiry, and the new value is
        ' dropped.
        If captchas.Any(Function(dto) dto.Key = uniqueKey) Then
            Return
        End If

        Dim newDto As New CaptchaDto()
        newDto.Key = uniqueKey
        newDto.Value = val

        captchas.Add(newDto)
        End SyncLock

    End Sub

    Public Shared Function GetCaptcha(uniqueKey As String) As String
        ' String.Empty is returned when there is no list or no entry for the key. Expiry is not
        ' checked here, so an expired entry can be found until the next SetCaptcha prunes it.
        Dim val As String = String.Empty
        SyncLock CaptchaLock

        If HttpContext.Current.Application(CaptchaKeyApp) IsNot Nothing Then

            Dim captchas As List(Of CaptchaDto) = DirectCast(HttpContext.Current.Application(CaptchaKeyApp), List(Of CaptchaDto))

            Dim originalVal As CaptchaDto = captchas.FirstOrDefault(Function(dto) dto.Key = uniqueKey)

            If originalVal IsNot Nothing Then
                val = originalVal.Value
            End If
        End If
        End SyncLock

        Return val

    End Function

    ''' <summary>
    ''' Called only inside CaptchaLock. The expired entries are copied to a list first, because
    ''' removing from captchas while the query enumerates it would throw.
    ''' </summary>
    Private Shared Sub RemoveExpiredCaptcha()

        If HttpContext.Current.Application(CaptchaKeyApp) IsNot Nothing Then

            Dim captchas As List(Of CaptchaDto) = DirectCast(HttpContext.Current.Application(CaptchaKeyApp), List(Of CaptchaDto))

            Dim expiredCaptchas As List(Of CaptchaDto) = (From dto As CaptchaDto In captchas Where dto.Expired < Date.Now).ToList()

            For Each expiredCaptcha As CaptchaDto In expiredCaptchas
                captchas.Remove(expiredCaptcha)
            Next expiredCaptcha

        End If
    End Sub

#End Region

#End Region

End Class
