''' <summary>
''' Defines the numeric codes the program compares and stores for exchange actions, content classes,
''' FTP server choice, file storage, logging, object and file-operation results, and relations.
''' ExchangeActionStatus and ExchangeActionType have no explicit values, so they count from zero in
''' declaration order and shift if a member is inserted or moved. Several enums give one value two
''' names, and converting such a value to text may yield either name.
''' </summary>
Public Enum ExchangeActionStatus
    None
    [New]
    Modified
    Deleted
    Published
End Enum

Public Enum ExchangeActionType
    All
    Save
    Delete
    Generate
End Enum

''' <summary>
''' Values are explicit and out of order, such as Mail 23 between File 9 and Thread 10, so each
''' number stands on its own and must not be renumbered.
''' </summary>
Public Enum CUClass
    Web = 1
    Rubric = 2
    Page = 3
    Container = 4
    Field = 5
    Image = 6
    ObjectSet = 7
    Trash = 8
    File = 9
    Mail = 23
    Thread = 10
    Entry = 11
    Link = 12
    DateField = 14
    RSSFeed = 40
    Survey = 43
    Question = 44
    Answer = 45
    Delivery = 21
    Outbox = 22
    HOPN = 50
    Form = 54
    Contact = 31
    Course = 25
    Statistic = 61
    Tool = 15
    Archiv = 24
    Product = 71
    ProductCategory = 72
    ProductDownloadType = 73
    ProductList = 74
    ContactVoting = 75
    Blog = 90
    BlogPage = 91
    Author = 92
    Theme = 93
    BlogTag = 94
    ContentPageList = 95
    ' Another version's names (029).
    ContentList = ContentPageList
    ''' <summary>
    ''' VLHDossiers is the only negative code and None is 0, so a test for a positive value excludes
    ''' both.
    ''' </summary>
    VLHDossiers = -1
    Area = 300
    None = 0
End Enum

Public Enum FTPServerOption
    Main = 0
    Alternative = 1
    Both = 2
End Enum

Public Enum FileStoreStatus
    FileSystem = 0
    Database = 1
End Enum

Public Enum LogStatus
    Normal = 1
    DeletedFailure = 2
    DeletedSuccess = 3
End Enum

Public Enum ObjectStatus
    InActive = 0
    Active = 1
End Enum

Public Enum PublicFileOperationCODE
    NONE = 0
    CREATE_FAILED = 1
    CREATE_SUCCESS = 2
    RENAME_FAILED = 3
    RENAME_SUCCESS = 4
    PHYSYCAL_DIRECTORY_EXIST = 5
    DIRECTORY_EXIST = 6
    DIRECTORY_CREATED_BY_ANOTHER = 7
    INVALID_DIRNAME = 8
    ACCESS_DENIED = 9
    FILE_RENAME_FAILED = 10
    FILE_NAME_INVALID = 11
    FILE_NAME_DUPLICATE = 12
    FILE_NAME_IDENTICAL = 13
End Enum

Public Enum RelationMode
    None = 0
    Normal = 3
    FromDetailPage = 5
    DontChangeName = 6
    ShadowCopy = 8
    FromPartLibrary = 9
    ' Another version's name (029).
    Link = ShadowCopy
End Enum

Public Enum RelationStatus
    None = 0
    Changed = 1
    Limbo = 2
    Published = 3
    Deleted = 9
    ''' <summary>
    ''' Modified equals Changed (1), so once stored the two cannot be told apart.
    ''' </summary>
    Modified = Changed
    ' Another version's names (029).
    WaitingForFirstPublish = None
    Good = Published
    ' Another version's name (045).
    AutomaticallyAdd = Changed
End Enum

Public Enum RelationType
    None = 0
    Hierarchical = 1
    Master = 2
    Inheriting = 3
    ' Another version's names of the two relations a part's children hang on.
    PARENT_CHILD = Hierarchical
    RELATION = Master
    StructuredData = Hierarchical
    UnStructuredData = Master
    Normal = Hierarchical
End Enum

''' <summary>
''' Indiviual Content Status
''' </summary>
Public Enum UpdateIndividualContentStatus
    ''' <summary>
    ''' Plain Text
    ''' </summary>
    PlainText = 0

    ''' <summary>
    ''' HTML Text
    ''' </summary>
    HtmlText = 1

    ''' <summary>
    ''' Plain Text and HTML Text
    ''' </summary>
    Both = 2
End Enum
