''' <summary>
''' Object class ids under the names the editors use (their holders were lost with another
''' version); the values are 005's CUClass.
''' </summary>
Public Class ObjectTypes
    ''' <summary>The form whose mail settings (Sender, Recipient, Subject, ButtonLabelling) the form editor edits.</summary>
    Public Const Sendmail As Integer = CUClass.Form
End Class

Public Class Enumerations
    Public Enum ObjectTypeEnum
        CUContainer = CUClass.Container
    End Enum
End Class

Public Class ClassID
    ''' <summary>The container that holds a document list's legend field and its files.</summary>
    Public Const DocumentList As CUClass = CUClass.Container
End Class

Namespace CU.Bo
    Public Enum ObjectType
        ''' <summary>A list's entries are containers (ObjAdmin.AddEntry returns one).</summary>
        Entry = CUClass.Container
    End Enum
End Namespace
