''' <summary>
''' The areas (class 300) below an object, one-based like the other child collections.
''' </summary>
Public Class Areas
    Inherits CUCollection
    Private Const classid As Integer = CUClass.Area
    Private mParentObj As Obj

    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal value As Obj)
            ' The setter immediately reads the area children and adds each as a plain Obj keyed by
            ' its trimmed objName. Count, read after Add, gives fillChildObject the new item's
            ' position.
            mParentObj = value
            Dim dr As Data.SqlClient.SqlDataReader = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
            Do While dr.Read
                Dim lcObj As New Obj
                lcObj.Load(dr("obj_id"), dr("objName").ToString, classid)
                Add(lcObj, Trim(dr("objName").ToString))
                ObjAdmin.fillChildObject(mParentObj, lcObj, dr, Count)
            Loop
            dr.Close()
        End Set
    End Property

End Class
