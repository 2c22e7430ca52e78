' Collects the image child objects of a parent object. Assigning ParentObj reads the child rows
' from the database and adds one Image per row. Each image is loaded by id and keyed by its
' trimmed name, and every row is then passed to ObjAdmin.fillChildObject.
Imports System.Runtime.CompilerServices

Public Class Images
    Inherits CUCollection
    Private Const classid As Integer = CUClass.Image
    Private mParentObj As Obj

    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            mParentObj = Value
            ' The collection is not cleared first, so assigning another parent adds its images to
            ' the existing ones.
            loadChildren()
        End Set
    End Property

    Private Sub loadChildren()
        Dim drChildObjects As SqlClient.SqlDataReader
        drChildObjects = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
        Do While drChildObjects.Read
            ' Me.Count is read after the Add call, so it already includes the new image.
            ObjAdmin.fillChildObject(mParentObj, Add(drChildObjects.Item("objName").ToString, drChildObjects.Item("obj_id")), drChildObjects, Me.Count)
        Loop
        drChildObjects.Close()
    End Sub

    Public Overloads Function Add(ByVal objName As String, ByVal id As Integer) As Image
        Dim myimage As New Image
        myimage.Load(id, objName, classid, False, DateTime.MinValue, DateTime.MinValue)
        Try
            ' Exceptions from keyed insertion, such as a duplicate name, are swallowed. The loaded
            ' image is still returned.
            Add(myimage, Trim(objName))
        Catch ex As Exception

        End Try
        Return myimage
    End Function

    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Image
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal key As String) As Image
        Get
            Dim myimage As Image
            Try
                myimage = MyBase.Item(key)
            Catch ex As ArgumentException
                ' A missing key returns a new empty Image instead of throwing.
                myimage = New Image
            End Try
            Return myimage
        End Get
    End Property

End Class
