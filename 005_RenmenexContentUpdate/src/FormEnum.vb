''' <summary>
''' Forward Page Type
''' </summary>
Public Enum UrlRewriteForwardingType
    ''' <summary>
    ''' 301 Moved Permanently
    ''' </summary>
    Type301 = 301

    ''' <summary>
    ''' 302 Found
    ''' </summary>
    Type302 = 302
End Enum

''' <summary>
''' Url Rewrite Status
''' </summary>
Public Enum UrlRewriteStatus
    ''' <summary>
    ''' Not use (Status when disable)
    ''' </summary>
    NotUse = 0

    ''' <summary>
    ''' Status when waiting for the amount of entries
    ''' </summary>
    Wait = 1

    ''' <summary>
    ''' Old Status=Wait; New Status=Status when ready to generate and publish a new entry
    ''' </summary>
    NewEntryToPublish = 2

    ''' <summary>
    ''' Old Status=NewEntryToPublish or Published; New Status=Status when ready to generate and publish a modified entry
    ''' </summary>
    ModifyReadyPublish = 3

    ''' <summary>
    ''' Old Status=NewEntryToPublish or ModifyReadyPublish; New Status=Status when successfully published
    ''' </summary>
    Published = 4

    ''' <summary>
    ''' Old Status=Published; New Status=Status when ready to publish a forward entry
    ''' </summary>
    ForwardEntryToPublish = 5

    ''' <summary>
    ''' Old Status=ForwardEntryToPublish; New Status=Status when successfully published a forward entry
    ''' </summary>
    ForwardEntryPublished = 6

    ''' <summary>
    ''' Status when ready to remove the forward entry.
    ''' </summary>
    ForwardEntryRemoveTime = 7

    ''' <summary>
    ''' Old Status=ForwardEntryRemoveTime; New Status=Status when successfully remove the forward entry.
    ''' </summary>
    ForwardEntryRemoved = 8

    ''' <summary>
    ''' Old Status=Published; New Status=Status when ready to publish a delete entry
    ''' </summary>
    DeletedEntryToPublish = 9

    ''' <summary>
    ''' Old Status=DeletedEntryToPublish; New Status=Status when successfully remove the entry.
    ''' </summary>
    EntryDeleted = 10
End Enum

''' <summary>
''' Url Rewrite Type (Rewrite Type when publish)
''' </summary>
Public Enum UrlRewriteType
    ''' <summary>
    ''' Not use (Type when disable)
    ''' </summary>
    NotUse = 0
    ''' <summary>
    ''' Active Page
    ''' </summary>
    ActivePage = 1
    ''' <summary>
    ''' Forward to other page by Javascript redirection
    ''' </summary>
    ForwardPage = 2
    ''' <summary>
    ''' Delete this page
    ''' </summary>
    DeletePage = 3
End Enum
