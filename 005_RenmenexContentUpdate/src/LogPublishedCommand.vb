Imports Renmenex.Utility

''' <summary>
''' Data for one publish log entry. A new instance counts as published, not marked to delete,
''' not deleted, with Normal status.
''' </summary>
Public Class LogPublishedCommand

    ''' <summary>
    ''' The four integer IDs start at 0, and their setters accept any value. An ID that was never
    ''' assigned reads as 0 and cannot be told apart from an explicit 0.
    ''' </summary>
    Private _classId As Integer
    Private _objectId As Integer
    Private _webId As Integer
    Private _languageId As Integer
    Private _fileName As String
    Private _filePath As String
    Private _templatePath As String
    ''' <summary>
    ''' The path fields start as empty strings, while FileName, FilePath and TemplatePath start
    ''' as Nothing, so null checks differ between them.
    ''' </summary>
    Private _languagePath As String = String.Empty
    Private _urlPath As String = String.Empty
    Private _ftpPath As String = String.Empty
    Private _sourcePath As String = String.Empty
    Private _targetPath As String = String.Empty
    ''' <summary>
    ''' The three flags are stored independently, and setting one never changes another.
    ''' Combinations such as Deleted True with Published True can therefore occur unless callers
    ''' keep the flags consistent.
    ''' </summary>
    Private _published As Boolean = True
    Private _toDelete As Boolean = False
    Private _deleted As Boolean = False
    Private _status As LogStatus = LogStatus.Normal
    ''' <summary>
    ''' Field initializers run when the object is constructed. UserId therefore holds
    ''' Identity.ContactId at construction time, not when the entry is written, unless it is set
    ''' explicitly.
    ''' </summary>
    Private _userId As Integer = Identity.ContactId
#Region "Public Property"
    ''' <summary>
    ''' Every property in this region passes straight through to its backing field, with no
    ''' validation, trimming or change notification. Values come back exactly as they were set.
    ''' </summary>
    Public Property ClassId() As Integer
        Get
            Return _classId
        End Get
        Set(ByVal value As Integer)
            _classId = value
        End Set
    End Property

    Public Property ObjectId() As Integer
        Get
            Return _objectId
        End Get
        Set(ByVal value As Integer)
            _objectId = value
        End Set
    End Property

    Public Property WebId() As Integer
        Get
            Return _webId
        End Get
        Set(ByVal value As Integer)
            _webId = value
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

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Public Property FilePath() As String
        Get
            Return _filePath
        End Get
        Set(ByVal value As String)
            _filePath = value
        End Set
    End Property


    Public Property TemplatePath() As String
        Get
            Return _templatePath
        End Get
        Set(ByVal value As String)
            _templatePath = value
        End Set
    End Property


    ''' <summary>
    ''' The setter stores Nothing when given Nothing, so the empty-string default only holds until
    ''' the first assignment. A caller that sets this from a null source gets Nothing back.
    ''' </summary>
    Public Property LanguagePath() As String
        Get
            Return _languagePath
        End Get
        Set(ByVal value As String)
            _languagePath = value
        End Set
    End Property


    Public Property UrlPath() As String
        Get
            Return _urlPath
        End Get
        Set(ByVal value As String)
            _urlPath = value
        End Set
    End Property


    ''' <summary>
    ''' UrlPath and FtpPath are separate fields with no link between them. Setting one leaves the
    ''' other at its previous value.
    ''' </summary>
    Public Property FtpPath() As String
        Get
            Return _ftpPath
        End Get
        Set(ByVal value As String)
            _ftpPath = value
        End Set
    End Property

    ''' <summary>
    ''' SourcePath and TargetPath are kept as given. They are not joined to FileName, and their
    ''' separators are not normalised.
    ''' </summary>
    Public Property SourcePath() As String
        Get
            Return _sourcePath
        End Get
        Set(ByVal value As String)
            _sourcePath = value
        End Set
    End Property

    Public Property TargetPath() As String
        Get
            Return _targetPath
        End Get
        Set(ByVal value As String)
            _targetPath = value
        End Set
    End Property


    Public Property Published() As Boolean
        Get
            Return _published
        End Get
        Set(ByVal value As Boolean)
            _published = value
        End Set
    End Property


    Public Property ToDelete() As Boolean
        Get
            Return _toDelete
        End Get
        Set(ByVal value As Boolean)
            _toDelete = value
        End Set
    End Property


    Public Property Deleted() As Boolean
        Get
            Return _deleted
        End Get
        Set(ByVal value As Boolean)
            _deleted = value
        End Set
    End Property


    ''' <summary>
    ''' Status does not depend on the flags above. Changing it leaves Published, ToDelete and
    ''' Deleted as they were.
    ''' </summary>
    Public Property Status() As LogStatus
        Get
            Return _status
        End Get
        Set(ByVal value As LogStatus)
            _status = value
        End Set
    End Property


    ''' <summary>
    ''' The getter only returns the stored field and never re-reads Identity.ContactId. A later
    ''' change to the current contact is therefore not reflected unless this setter is called with
    ''' the new value.
    ''' </summary>
    Public Property UserId() As Integer
        Get
            Return _userId
        End Get
        Set(ByVal value As Integer)
            _userId = value
        End Set
    End Property
#End Region
End Class
