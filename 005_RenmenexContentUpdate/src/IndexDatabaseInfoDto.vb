''' <summary>
''' Carries one record's values as plain read/write properties over private backing fields, with no
''' validation, conversion or behaviour of its own. Until set, the integer properties hold 0, the
''' two strings (AnbieterId and Filename) hold Nothing, and the flags Deleted, Processed and Hide
''' hold False. The class neither loads nor saves itself, so callers fill and read every property
''' directly.
''' </summary>
Public Class IndexDatabaseInfoDto

    Private _mId As Integer
    Public Property Id() As Integer
        Get
            Return _mId
        End Get
        Set(ByVal value As Integer)
            _mId = value
        End Set
    End Property

    Private _mClientId As Integer
    Public Property ClientId() As Integer
        Get
            Return _mClientId
        End Get
        Set(ByVal value As Integer)
            _mClientId = value
        End Set
    End Property

    Private _mObjId As Integer
    Public Property ObjId() As Integer
        Get
            Return _mObjId
        End Get
        Set(ByVal value As Integer)
            _mObjId = value
        End Set
    End Property

    Private _mLanguageId As Integer
    Public Property LanguageId() As Integer
        Get
            Return _mLanguageId
        End Get
        Set(ByVal value As Integer)
            _mLanguageId = value
        End Set
    End Property

    Private _mClassId As Integer
    Public Property ClassId() As Integer
        Get
            Return _mClassId
        End Get
        Set(ByVal value As Integer)
            _mClassId = value
        End Set
    End Property

    Private _mContentBasicId As Integer
    Public Property ContentBasicId() As Integer
        Get
            Return _mContentBasicId
        End Get
        Set(ByVal value As Integer)
            _mContentBasicId = value
        End Set
    End Property

    ''' <summary>
    ''' AnbieterId is a String while every other identifier here is an Integer, so a caller cannot
    ''' assume it holds a number.
    ''' </summary>
    Private _mAnbieterId As String
    Public Property AnbieterId() As String
        Get
            Return _mAnbieterId
        End Get
        Set(ByVal value As String)
            _mAnbieterId = value
        End Set
    End Property

    ''' <summary>
    ''' FileStore is an Integer kept separately from Filename; this class does not combine the two
    ''' into a path.
    ''' </summary>
    Private _mFileStore As Integer
    Public Property FileStore() As Integer
        Get
            Return _mFileStore
        End Get
        Set(ByVal value As Integer)
            _mFileStore = value
        End Set
    End Property

    Private _mFilename As String
    Public Property Filename() As String
        Get
            Return _mFilename
        End Get
        Set(ByVal value As String)
            _mFilename = value
        End Set
    End Property

    Private _mDeleted As Boolean
    Public Property Deleted() As Boolean
        Get
            Return _mDeleted
        End Get
        Set(ByVal value As Boolean)
            _mDeleted = value
        End Set
    End Property

    Private _mProcessed As Boolean
    Public Property Processed() As Boolean
        Get
            Return _mProcessed
        End Get
        Set(ByVal value As Boolean)
            _mProcessed = value
        End Set
    End Property

    Private _mHide As Boolean
    Public Property Hide() As Boolean
        Get
            Return _mHide
        End Get
        Set(ByVal value As Boolean)
            _mHide = value
        End Set
    End Property

End Class
