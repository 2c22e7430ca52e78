''' <summary>
''' Holds the Link children of one parent object, keyed by trimmed object name. Assigning ParentObj
''' reads the parent's link rows, then adds and fills one Link per row. Items already present are
''' kept.
''' </summary>
Public Class Links
    Inherits CUCollection

    Private Const classid As Integer = CUClass.Link
    Private mParentObj As Obj
    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            mParentObj = Value
            loadChildren()
        End Set
    End Property
    Private Sub loadChildren()
        Dim dr As SqlClient.SqlDataReader
        dr = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
        While dr.Read
            ' Count is evaluated after Add, because the arguments run left to right.
            ObjAdmin.fillChildObject(mParentObj, Me.Add(dr("objName").ToString, CInt(dr("obj_id"))), dr, Count)
        End While
        dr.Close()
    End Sub
    Public Function Add(ByVal objName As String, ByVal id As Integer) As Link
        Dim temp As New Link
        temp.Load(id, objName, classid, False, Date.MinValue, Date.MinValue)

        ' If the base Add throws ArgumentException, the link is left out of the collection but is
        ' still returned and filled.
        Try
            MyBase.Add(temp, Trim(objName))
        Catch ex As ArgumentException
        End Try
        Return temp
    End Function
    Default Overloads ReadOnly Property Item(ByVal index As Integer) As Link
        Get
            Return DirectCast(MyBase.Item(index), Link)
        End Get
    End Property

    Default Overloads ReadOnly Property Item(ByVal key As String) As Link
        Get
            Dim l As Link
            ' When the base lookup throws ArgumentException, a new empty Link is returned instead.
            Try
                l = DirectCast(MyBase.Item(key), Link)

            Catch ex As ArgumentException
                l = New Link
            End Try
            Return l
        End Get
    End Property


End Class
