''' <summary>
''' Typed collection of Question objects loaded as children of a parent object. Assigning ParentObj
''' immediately reads the child rows and adds one Question per row, copying the survey Id onto each
''' one when the parent is a Survey.
''' </summary>
Public Class Questions
    Inherits CUCollection
    Private Const classid As Integer = 44
    Private mParentObj As Obj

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
        Dim dr As Data.SqlClient.SqlDataReader = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
        Try
        Do While dr.Read
            ' The Question is loaded and returned even when the name is already taken, so it still
            ' gets filled here but is not stored in the collection.
            Dim lcObj As Question = Add(dr("objName").ToString, dr("obj_id"))
            ObjAdmin.fillChildObject(mParentObj, lcObj, dr, Count)
            If TypeOf mParentObj Is Survey Then
                lcObj.SurveyId = (CType(mParentObj, Survey)).Id
            End If
        Loop
        Finally
        dr.Close()
        End Try
    End Sub

    Public Overloads Function Add(ByVal objName As String, ByVal id As Integer) As Question
        Dim lcquestion As New Question
        lcquestion.Load(id, objName, classid)
        Try
            ' The trimmed name is the key; the ArgumentException for a duplicate key is swallowed.
            Add(lcquestion, Trim(objName))
        Catch ex As ArgumentException
        End Try
        Return lcquestion
    End Function

    Public Sub AddObj(ByVal question As Obj)
        If Not question Is Nothing Then
            Add(question, "Id" & question.Id)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Question
        Get
            Return CType(MyBase.Item(index), Question)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As Question
        Get
            Try
                Return CType(MyBase.Item(key), Question)
            Catch ex As ArgumentException
                ' A missing key returns a fresh empty Question instead of throwing; its
                ' constructor still reads the current request.
                Return New Question
            End Try
        End Get
    End Property

End Class
