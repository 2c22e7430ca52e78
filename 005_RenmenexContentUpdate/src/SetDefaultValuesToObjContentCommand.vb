''' <summary>
''' Holds, with no logic, the values a caller supplies for one content record: an id, a language id,
''' name and title strings, and three optional dates. Each property is a plain get/set over its
''' field, so nothing checks that the appointment range is ordered, that the strings are filled in,
''' or that the id refers to an existing record.
''' </summary>
Public Class SetDefaultValuesToObjContentCommand
    Private _id As Integer
    Private _languageId As Integer
    Private _contentName As String
    Private _contentTitle As String
    ''' <summary>
    ''' The three dates are nullable, so a date that was never assigned reads as Nothing rather than
    ''' a default Date; readers must check HasValue before taking Value.
    ''' </summary>
    Private _dateContent As Date?
    Private _dateAppointmentFrom As Date?
    Private _dateAppointmentTo As Date?

    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Property LanguageId() As Integer
        Get
            Return _languageId
        End Get
        Set(ByVal value As Integer)
            _languageId = value
        End Set
    End Property

    Public Property ContentName() As String
        Get
            Return _contentName
        End Get
        Set(ByVal value As String)
            _contentName = value
        End Set
    End Property

    Public Property ContentTitle() As String
        Get
            Return _contentTitle
        End Get
        Set(ByVal value As String)
            _contentTitle = value
        End Set
    End Property

    Public Property DateContent() As Date?
        Get
            Return _dateContent
        End Get
        Set(ByVal value As Date?)
            _dateContent = value
        End Set
    End Property

    Public Property DateAppointmentFrom() As Date?
        Get
            Return _dateAppointmentFrom
        End Get
        Set(ByVal value As Date?)
            _dateAppointmentFrom = value
        End Set
    End Property

    Public Property DateAppointmentTo() As Date?
        Get
            Return _dateAppointmentTo
        End Get
        Set(ByVal value As Date?)
            _dateAppointmentTo = value
        End Set
    End Property

End Class
