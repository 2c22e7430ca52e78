''' <summary>
''' Holds, as plain state with no logic of its own, the values a caller hands over for one copy
''' request: client, contact, source, destination and destination-class ids, two definition values,
''' fifteen Boolean selectors, a source property id and a lock flag. Callers either use the
''' parameterless constructor and then fill properties one by one, or pass the seven ids to the
''' second constructor, which chains to the first before storing them. Every Boolean starts False
''' and every remaining integer starts at zero, so any selector the caller never sets reads as off.
''' </summary>
Public Class CopyContentPropertyCommand
    Private _clientId As Integer
    Private _contactId As Integer
    Private _sourceObjId As Integer
    Private _destinationObjId As Integer
    Private _destinationClassId As Integer
    Private _sourceDefinitionValue As Integer
    Private _destinationDefinitionValue As Integer
    ''' <summary>
    ''' The fifteen flags from here through _setCurrentContactAsVisitor are independent switches;
    ''' nothing in the class checks that a combination makes sense or that at least one of them is
    ''' on.
    ''' </summary>
    Private _setTitle As Boolean
    Private _setAppointment As Boolean
    Private _setAuthor As Boolean
    Private _setDossiers As Boolean
    Private _setOrigin As Boolean
    Private _setProjects As Boolean
    Private _setPublisher As Boolean
    Private _setResponsible As Boolean
    Private _setTags As Boolean
    Private _setThemes As Boolean
    Private _setType As Boolean
    Private _setAccess As Boolean
    Private _setCurrentContactAsAuthor As Boolean
    Private _setCurrentContactAsOwner As Boolean
    Private _setCurrentContactAsVisitor As Boolean
    ''' <summary>
    ''' Unlike the seven ids above, this value is not a parameter of the full constructor, so it
    ''' stays 0 until its property is assigned.
    ''' </summary>
    Private _sourcePropertyBasicId As Integer
    Private _isLock As Boolean

    ''' <summary>
    ''' Assigns through the property setters, which only write the same fields, and every value
    ''' listed equals its type default, so dropping a line would not change the result; ContactId,
    ''' SourceObjId, DestinationObjId, DestinationClassId and IsLock are not listed yet also start
    ''' at 0 or False.
    ''' </summary>
    Public Sub New()
        ClientId = 0
        SourceDefinitionValue = 0
        DestinationDefinitionValue = 0
        SetTitle = False
        SetAppointment = False
        SetAuthor = False
        SetDossiers = False
        SetOrigin = False
        SetProjects = False
        SetPublisher = False
        SetResponsible = False
        SetTags = False
        SetThemes = False
        SetType = False
        SetAccess = False
        SetCurrentContactAsAuthor = False
        SetCurrentContactAsOwner = False
        SetCurrentContactAsVisitor = False
        SourcePropertyBasicId = 0
    End Sub

    ''' <summary>
    ''' Example: New CopyContentPropertyCommand(5, 7, 10, 20, 3, 1, 2) gives ClientId 5, ContactId
    ''' 7, SourceObjId 10, DestinationObjId 20, DestinationClassId 3, SourceDefinitionValue 1,
    ''' DestinationDefinitionValue 2, every flag False, SourcePropertyBasicId 0 and IsLock False.
    ''' </summary>
    Public Sub New(
    ByVal clientId As Integer,
    ByVal contactId As Integer,
    ByVal sourceObjId As Integer,
    ByVal destinationObjId As Integer,
    ByVal destinationClassId As Integer,
    ByVal sourceDefinitionValue As Integer,
    ByVal destinationDefinitionValue As Integer)
        ' Visual Basic requires a chained constructor call to be the first statement; because it
        ' runs first, the zeros it writes to ClientId and the definition values are overwritten
        ' below rather than the reverse.
        Me.new
        ' Writes the backing fields directly, which matches assigning through the properties
        ' because the setters do nothing else; no value is range-checked, so zero or negative ids
        ' pass through unchanged.
        _clientId = clientId
        _contactId = contactId
        _sourceObjId = sourceObjId
        _destinationObjId = destinationObjId
        _destinationClassId = destinationClassId
        _sourceDefinitionValue = sourceDefinitionValue
        _destinationDefinitionValue = destinationDefinitionValue
    End Sub

    ''' <summary>
    ''' This and every property below is a plain get/set over its backing field with no validation,
    ''' so any value may still be changed after construction.
    ''' </summary>
    Public Property ClientId() As Integer
        Get
            Return _clientId
        End Get
        Set(ByVal value As Integer)
            _clientId = value
        End Set
    End Property

    Public Property ContactId() As Integer
        Get
            Return _contactId
        End Get
        Set(ByVal value As Integer)
            _contactId = value
        End Set
    End Property

    Public Property SourceObjId() As Integer
        Get
            Return _sourceObjId
        End Get
        Set(ByVal value As Integer)
            _sourceObjId = value
        End Set
    End Property

    Public Property DestinationObjId() As Integer
        Get
            Return _destinationObjId
        End Get
        Set(ByVal value As Integer)
            _destinationObjId = value
        End Set
    End Property

    Public Property DestinationClassId() As Integer
        Get
            Return _destinationClassId
        End Get
        Set(ByVal value As Integer)
            _destinationClassId = value
        End Set
    End Property

    Public Property SourceDefinitionValue() As Integer
        Get
            Return _sourceDefinitionValue
        End Get
        Set(ByVal value As Integer)
            _sourceDefinitionValue = value
        End Set
    End Property

    Public Property DestinationDefinitionValue() As Integer
        Get
            Return _destinationDefinitionValue
        End Get
        Set(ByVal value As Integer)
            _destinationDefinitionValue = value
        End Set
    End Property

    ''' <summary>
    ''' The flag properties only record the choice; acting on it is left to whatever code reads the
    ''' command.
    ''' </summary>
    Public Property SetTitle() As Boolean
        Get
            Return _setTitle
        End Get
        Set(ByVal value As Boolean)
            _setTitle = value
        End Set
    End Property

    Public Property SetAppointment() As Boolean
        Get
            Return _setAppointment
        End Get
        Set(ByVal value As Boolean)
            _setAppointment = value
        End Set
    End Property

    Public Property SetAuthor() As Boolean
        Get
            Return _setAuthor
        End Get
        Set(ByVal value As Boolean)
            _setAuthor = value
        End Set
    End Property

    Public Property SetDossiers() As Boolean
        Get
            Return _setDossiers
        End Get
        Set(ByVal value As Boolean)
            _setDossiers = value
        End Set
    End Property

    Public Property SetOrigin() As Boolean
        Get
            Return _setOrigin
        End Get
        Set(ByVal value As Boolean)
            _setOrigin = value
        End Set
    End Property

    Public Property SetProjects() As Boolean
        Get
            Return _setProjects
        End Get
        Set(ByVal value As Boolean)
            _setProjects = value
        End Set
    End Property

    Public Property SetPublisher() As Boolean
        Get
            Return _setPublisher
        End Get
        Set(ByVal value As Boolean)
            _setPublisher = value
        End Set
    End Property

    Public Property SetResponsible() As Boolean
        Get
            Return _setResponsible
        End Get
        Set(ByVal value As Boolean)
            _setResponsible = value
        End Set
    End Property

    Public Property SetTags() As Boolean
        Get
            Return _setTags
        End Get
        Set(ByVal value As Boolean)
            _setTags = value
        End Set
    End Property

    Public Property SetThemes() As Boolean
        Get
            Return _setThemes
        End Get
        Set(ByVal value As Boolean)
            _setThemes = value
        End Set
    End Property

    Public Property SetType() As Boolean
        Get
            Return _setType
        End Get
        Set(ByVal value As Boolean)
            _setType = value
        End Set
    End Property

    Public Property SetAccess() As Boolean
        Get
            Return _setAccess
        End Get
        Set(ByVal value As Boolean)
            _setAccess = value
        End Set
    End Property

    Public Property SetCurrentContactAsAuthor() As Boolean
        Get
            Return _setCurrentContactAsAuthor
        End Get
        Set(ByVal value As Boolean)
            _setCurrentContactAsAuthor = value
        End Set
    End Property

    Public Property SetCurrentContactAsOwner() As Boolean
        Get
            Return _setCurrentContactAsOwner
        End Get
        Set(ByVal value As Boolean)
            _setCurrentContactAsOwner = value
        End Set
    End Property

    Public Property SetCurrentContactAsVisitor() As Boolean
        Get
            Return _setCurrentContactAsVisitor
        End Get
        Set(ByVal value As Boolean)
            _setCurrentContactAsVisitor = value
        End Set
    End Property

    Public Property SourcePropertyBasicId() As Integer
        Get
            Return _sourcePropertyBasicId
        End Get
        Set(ByVal value As Integer)
            _sourcePropertyBasicId = value
        End Set
    End Property

    ''' <summary>
    ''' Neither constructor touches this flag, so its False starting value comes solely from the
    ''' Boolean default.
    ''' </summary>
    Public Property IsLock() As Boolean
        Get
            Return _isLock
        End Get
        Set(ByVal value As Boolean)
            _isLock = value
        End Set
    End Property

End Class
