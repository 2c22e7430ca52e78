''' <summary>
''' Holds the File children of a parent object: assigning ParentObj reads that parent's File rows
''' and adds one loaded File per row, keyed by name.
''' </summary>
Public Class Files
Inherits CUCollection

Const classid As Int32 = CUClass.File

Private mParentObj As Obj


Sub New()
End Sub

Public Property ParentObj() As Obj
    Get
        Return mParentObj
    End Get
    Set(ByVal value As Obj)
        mParentObj = value
        ' Loading runs on every assignment, and a Nothing parent fails at ParentObj.Id.
        loadChildren()
    End Set
End Property


Private Sub loadChildren()
    Dim NodeReader As System.Data.SqlClient.SqlDataReader = ObjAdmin.getChildObjectReader(ParentObj.Id, classid)
    'klassen durchlaufn bis EOF
    While NodeReader.Read
        ' Me.Count is read after Add runs, so the first new row passes 1.
        ObjAdmin.fillChildObject(mParentObj, Me.Add(NodeReader("objName").ToString, CInt(NodeReader("obj_id"))), NodeReader, Me.Count)
    End While
    NodeReader.Close()
End Sub


Public Overloads Function Add(objName As String, id As Integer) As File

    Dim f As File = New File
    f.Load(id, objName, classid, False, Nothing, Nothing)

    Try
        ' A duplicate name is dropped silently: the File is still returned but not stored.
        Me.Add(f, objName)
    Catch EX As ArgumentException

    End Try
    Return f
End Function

Default Public ReadOnly Property Item(ByVal index As Int32) As File
    Get
        Return CType(MyBase.Item(index), File)
    End Get
End Property


    Default Public ReadOnly Property Item(ByVal key As String) As File
        Get
            Try
                Return CType(MyBase.Item(key), File)
            Catch ex As ArgumentException
                ' A missing key yields a fresh empty File rather than an exception.
                Return New File
            End Try
        End Get
    End Property

End Class
