''' <summary>
''' Stores data about one client session: the client id, username and session key, the browser
''' details taken from the request, the location fields, and nullable begin, end and creation dates.
''' The class has no logic, and every member is an auto-property.
''' </summary>
Public Class Session
    Public Property ClientId As Integer
    Public Property Username As String
    Public Property SessionKey As String

    Public Property IpAddress As String
    Public Property UserAgent As String
    Public Property LanguageBrowser As String
    Public Property OS As String
    Public Property Browser As String
    Public Property IsMobile As Boolean

    Public Property LocationCountry As String
    Public Property LocationArea As String
    Public Property LocationCity As String

    Public Property DateBeginAccess As Date?
    Public Property DateEndAccess As Date?
    Public Property DateCreated As Date?
End Class
