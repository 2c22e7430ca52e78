''' <summary>
''' Object class ids and related constants under the names the files use (the holders were lost
''' with another version's Utility). Ids that CUClass names take its values; the others are this
''' install's class rows in db/seed.sql.
''' </summary>
Public Class ClassName
    Public Const Page As Integer = CUClass.Page
    Public Const Image As Integer = CUClass.Image
    Public Const File As Integer = CUClass.File
    Public Const TextValue As Integer = CUClass.Field
    Public Const Post As Integer = CUClass.Entry
    Public Const Blog As Integer = CUClass.Blog
    Public Const BlogPage As Integer = CUClass.BlogPage
    Public Const ListObj As Integer = CUClass.ContentPageList
    Public Const EventList As Integer = 96
    Public Const ProdImage As Integer = 76
End Class

Public Class COID
    Public Const SubSite As Integer = CUClass.Web
    Public Const Page As Integer = CUClass.Page
    Public Const Container As Integer = CUClass.Container
    Public Const Entry As Integer = CUClass.Entry
    Public Const EMail As Integer = CUClass.Mail
    Public Const Newsletter As Integer = CUClass.Mail
    Public Const SearchIndex As Integer = 80
End Class

Public Class Classes
    Public Const Container As Integer = CUClass.Container
    Public Const Field As Integer = CUClass.Field
    Public Const Image As Integer = CUClass.Image
    Public Const File As Integer = CUClass.File
End Class

Public Class RelationChildClass
    Public Const Page As Integer = CUClass.Page
    Public Const Image As Integer = CUClass.Image
    Public Const File As Integer = CUClass.File
End Class

''' <summary>The file manager's download and campaign image folders.</summary>
Public Class ObjectClass
    Public Const CUS_DOWNLOAD As Integer = 62
    Public Const CUS_KAMPAGNE As Integer = 63
End Class

Public Class ObjectUtil
    Public Enum ObjectClass
        Report = 64
        Video = 65
    End Enum
End Class

Public Enum ObjectClasses
    Folder = CUClass.ObjectSet
    AttribTextarea = CUClass.Field
    AttribImage = CUClass.Image
    AttribReference = CUClass.File
    ContentField = 101
    AttribText = 102
End Enum

Public Class Enums
    Public Enum ObjectClasses
        Folder = CUClass.ObjectSet
        AttribTextarea = CUClass.Field
        AttribImage = CUClass.Image
        AttribReference = CUClass.File
        ContentField = 101
        AttribText = 102
    End Enum

    Public Enum PropertyType
        Label = 103
    End Enum

    Public Enum RelationStatus
        None = ContentUpdate.RelationStatus.None
        Changed = ContentUpdate.RelationStatus.Changed
        Limbo = ContentUpdate.RelationStatus.Limbo
        Published = ContentUpdate.RelationStatus.Published
        Deleted = ContentUpdate.RelationStatus.Deleted
    End Enum
End Class

''' <summary>The first parent relation of an object is its page.</summary>
Public Class ParentTypes
    Public Const ParPage As Integer = 1
End Class

''' <summary>obj_class_prop_field.lang_type: 0 a value per language, 1 one value for all.</summary>
Public Class LangType
    Public Const Language As Integer = 0
    Public Const Neutral As Integer = 1
End Class

Public Class ResourceDeleteStatus
    Public Const DeletedSuccess As Integer = LogStatus.DeletedSuccess
    Public Const DeletedError As Integer = LogStatus.DeletedFailure
    Public Const DeletedSuccessButMoveToOtherDirectory As Integer = 4
End Class

''' <summary>NL_DELIVERY.delivery_type of a test and of a real newsletter delivery.</summary>
Public Class ObjWorkflowAction
    Public Const createNewsletterDelivery As Integer = 1
    Public Const createTstDelivery As Integer = 2
End Class
