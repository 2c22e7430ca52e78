Imports System.Data.SqlClient

Public Class Fields
    Inherits CUCollection

    Private Const classid As Integer = CUClass.Field
    Dim mParentObj As Obj

    ''' <summary>
    ''' legt das Parentobjekt fest; d.h. unter welchem Obj liegen die Fields; bsp Dok1
    ''' </summary>
    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            mParentObj = Value
            loadChildren()
        End Set
    End Property

    ''' <summary>
    ''' laden der Children vom ParentObj
    ''' </summary>
    Private Sub loadChildren()
        Dim lReader As SqlDataReader
        lReader = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)

        While lReader.Read()
            ObjAdmin.fillChildObject(mParentObj, Add(lReader("objName").ToString(), lReader("obj_id")), lReader, Count)
        End While
        lReader.Close()
    End Sub

    Public Function Add(ByVal objName As String, ByVal id As Integer) As Field
        Dim lObj As New Field

        lObj.Load(id, objName, classid)
        Try
            MyBase.Add(lObj, Trim(objName))
        Catch ex As Exception
        End Try
        Return lObj
    End Function
    ''' <summary>
    ''' liefert das Feld mit dem Index; das Indexieren ist case sensitiv
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Field
        Get
            Dim lObj As New Field
            lObj = CType(MyBase.Item(index), Field)
            Return lObj
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal key As String) As Field
        Get
            Dim lObj As New Field
            Try
                lObj = CType(MyBase.Item(key), Field)

            Catch ex As System.ArgumentException
                lObj = New Field
            End Try
            Return lObj
        End Get
    End Property

End Class
