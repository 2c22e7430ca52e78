''' <summary>
''' The answers (class 45) below a question, one-based like Questions; AddObj keys by "Id" plus
''' the Id.
''' </summary>
Public Class Answers
    Inherits CUCollection
    Private Const classid As Integer = CUClass.Answer
    Private mParentObj As Obj

    ''' <summary>
    ''' Setting ParentObj loads the class-45 children at once, so it must be set before any item is
    ''' read.
    ''' </summary>
    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal value As Obj)
            mParentObj = value
            loadChildren()
        End Set
    End Property

    Private Sub loadChildren()
        ' Count is read after Add, so fillChildObject receives the new item's one-based position.
        Dim dr As Data.SqlClient.SqlDataReader = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
        Do While dr.Read
            Dim lcObj As Answer = Add(dr("objName").ToString, dr("obj_id"))
            ObjAdmin.fillChildObject(mParentObj, lcObj, dr, Count)
        Loop
        dr.Close()
    End Sub

    Public Overloads Function Add(ByVal objName As String, ByVal id As Integer) As Answer
        Dim lcAnswer As New Answer
        lcAnswer.Load(id, objName, classid)
        ' Items added here are keyed by the trimmed objName. AddObj keys by "Id" plus the Id, so
        ' how an answer was added decides which key finds it.
        Add(lcAnswer, Trim(objName))
        Return lcAnswer
    End Function

    Public Sub AddObj(ByVal answer As Obj)
        ' A Nothing answer is ignored instead of being added.
        If Not answer Is Nothing Then
            Add(answer, "Id" & answer.Id)
        End If
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Answer
        Get
            Return CType(MyBase.Item(index), Answer)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal key As String) As Answer
        Get
            Return CType(MyBase.Item(key), Answer)
        End Get
    End Property

End Class
