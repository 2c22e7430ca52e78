''' <summary>
''' Holds one URL rewrite record: the web, page and language ids, the page name and live path, the
''' rewrite URL, and its status, type and forwarding settings. The nullable members keep "not set"
''' apart from 0 or False, while `Id`, `UndaObjectWebId`, `UndaObjectPageId` and `LanguageId`
''' default to 0 and the strings to Nothing. Every property only stores and returns its field, with
''' no validation, defaults or cross-field checks. Callers must therefore keep related values, such
''' as the forwarding target and removal date, consistent themselves.
''' </summary>
Public Class UrlRewriteDto
    Private mId As Int32
    Private mUndaObjectWebId As Int32
    Private mUndaObjectPageId As Int32
    Private mLanguageId As Int32
    Private mCodeRewriteStatusId As Int32?
    Private mCodeRewriteTypeId As Int32?
    Private mCodeRewriteForwardingTypeId As Int32?
    Private mObjectIdPageForwarding As Int32?
    Private mDateRemovingForwarding As DateTime?
    Private mPageName As String
    Private mPageLivePath As String
    Private mUrlRewrite As String
    Private mUserId As Int32?
    Private mIsForward As Boolean?
    Private mIsForwardPhysical As Boolean?
    Public Sub New()
    End Sub
    Public Property Id() As Int32
        Get
            Return mId
        End Get
        Set(ByVal value As Int32)
            mId = value
        End Set
    End Property
    Public Property UndaObjectWebId() As Int32
        Get
            Return mUndaObjectWebId
        End Get
        Set(ByVal value As Int32)
            mUndaObjectWebId = value
        End Set
    End Property
    Public Property UndaObjectPageId() As Int32
        Get
            Return mUndaObjectPageId
        End Get
        Set(ByVal value As Int32)
            mUndaObjectPageId = value
        End Set
    End Property
    Public Property LanguageId() As Int32
        Get
            Return mLanguageId
        End Get
        Set(ByVal value As Int32)
            mLanguageId = value
        End Set
    End Property
    Public Property CodeRewriteStatusId() As Int32?
        Get
            Return mCodeRewriteStatusId
        End Get
        Set(ByVal value As Int32?)
            mCodeRewriteStatusId = value
        End Set
    End Property
    Public Property CodeRewriteTypeId() As Int32?
        Get
            Return mCodeRewriteTypeId
        End Get
        Set(ByVal value As Int32?)
            mCodeRewriteTypeId = value
        End Set
    End Property
    Public Property CodeRewriteForwardingTypeId() As Int32?
        Get
            Return mCodeRewriteForwardingTypeId
        End Get
        Set(ByVal value As Int32?)
            mCodeRewriteForwardingTypeId = value
        End Set
    End Property
    Public Property ObjectIdPageForwarding() As Int32?
        Get
            Return mObjectIdPageForwarding
        End Get
        Set(ByVal value As Int32?)
            mObjectIdPageForwarding = value
        End Set
    End Property
    Public Property DateRemovingForwarding() As DateTime?
        Get
            Return mDateRemovingForwarding
        End Get
        Set(ByVal value As DateTime?)
            mDateRemovingForwarding = value
        End Set
    End Property
    Public Property PageName() As String
        Get
            Return mPageName
        End Get
        Set(ByVal value As String)
            mPageName = value
        End Set
    End Property
    Public Property PageLivePath() As String
        Get
            Return mPageLivePath
        End Get
        Set(ByVal value As String)
            mPageLivePath = value
        End Set
    End Property
    Public Property UrlRewrite() As String
        Get
            Return mUrlRewrite
        End Get
        Set(ByVal value As String)
            mUrlRewrite = value
        End Set
    End Property
    Public Property UserId() As Int32?
        Get
            Return mUserId
        End Get
        Set(ByVal value As Int32?)
            mUserId = value
        End Set
    End Property
    Public Property IsForward() As Boolean?
        Get
            Return mIsForward
        End Get
        Set(ByVal value As Boolean?)
            mIsForward = value
        End Set
    End Property
    Public Property IsForwardPhysical() As Boolean?
        Get
            Return mIsForwardPhysical
        End Get
        Set(ByVal value As Boolean?)
            mIsForwardPhysical = value
        End Set
    End Property
End Class
