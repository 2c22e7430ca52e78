' Rubric is an Obj held in Rubrics, a collection that fills itself with the class 2 children of a
' parent object as soon as ParentObj is set. NaviRubrics takes those rubrics and keeps only the
' ones meant for navigation.
Imports System.Data.SqlClient

Public Class Rubric
    Inherits Obj

    Public Sub New()
    End Sub

End Class

Public Class Rubrics
    Inherits CUCollection

    Const classid As Integer = 2

    Private mParentObj As Obj

    Public Sub New()

    End Sub

    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            mParentObj = Value
            ' Setting the parent queries and adds its child rubrics immediately.
            loadChildren()
        End Set
    End Property

    Private Sub loadChildren()
        Dim sdrGetChildObjects As SqlDataReader
        sdrGetChildObjects = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
        While sdrGetChildObjects.Read
            ' Each row is first added through Add. It is then passed to fillChildObject together
            ' with Count, which already includes the new rubric.
            ObjAdmin.fillChildObject(mParentObj, Add(sdrGetChildObjects("objName").ToString, CInt(sdrGetChildObjects("obj_id"))), sdrGetChildObjects, Count)
        End While
        sdrGetChildObjects.Close()
    End Sub

    Public Function Add(ByVal objName As String, ByVal id As Integer) As Rubric
        Dim objRubric As New Rubric
        objRubric.Load(id, objName, classid, False, Date.MinValue, Date.MinValue)
        ' The key is the trimmed name, so names that differ only in surrounding spaces share one
        ' key.
        MyBase.Add(objRubric, Trim(objName))
        Return objRubric
    End Function

    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Rubric
        Get
            Return CType(MyBase.Item(index), Rubric)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal key As String) As Rubric
        Get
            Try
                ' A missing key returns a new empty Rubric instead of failing, as long as the base
                ' collection reports the miss with an ArgumentException.
                Return CType(MyBase.Item(key), Rubric)
            Catch ex As ArgumentException
                Return New Rubric
            End Try
        End Get
    End Property

    Public ReadOnly Property NaviRubrics() As NaviRubrics
        Get
            Return New NaviRubrics(Me)
        End Get
    End Property
End Class

Public Class NaviRubrics
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal rubrics As Rubrics)
        MyBase.New()
        If rubrics Is Nothing Then
            Throw New ArgumentNullException("rubrics")
        End If
        For Each rubric As Rubric In rubrics
            ' Keeps only rubrics that are Navigable and whose Status_Obj is not 0, in the order of
            ' the source collection.
            If (rubric.Navigable) AndAlso (Not rubric.Status_Obj.Equals(0)) Then
                Me.List.Add(rubric)
            End If
        Next
    End Sub

    Default Public Property Item(ByVal index As Integer) As Rubric
        Get
            Return CType(List.Item(index), Rubric)
        End Get
        Set(ByVal Value As Rubric)
            List(index) = Value
        End Set
    End Property
    
End Class
