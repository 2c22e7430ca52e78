''' <summary>
''' Holds the Mail children of a parent object and loads them from the database when ParentObj is
''' assigned. loadChildren reads rows for the parent's Id and the Mail class, creates each Mail
''' through Add, then hands it to ObjAdmin.fillChildObject. The typed Item lookups cast base entries
''' back to Mail.
''' </summary>
Public Class Mails
    Inherits CUCollection

    Private Const classid As Integer = CUClass.Mail
    Private mParentObj As Obj
    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            mParentObj = Value
            ' Assigning reloads at once, so the parent needs a valid Id first.
            loadChildren()
        End Set
    End Property
    Private Sub loadChildren()
        Dim dr As SqlClient.SqlDataReader

        dr = ObjAdmin.getChildObjectReader(ParentObj.Id, classid)
        While dr.Read
            ' Count is read after Add has run, so it already includes this Mail.
            ObjAdmin.fillChildObject(mParentObj, Me.Add(dr("objName").ToString, CInt(dr("obj_id"))), dr, Count)

        End While
        dr.Close()
    End Sub
    Public Function Add(ByVal objName As String, ByVal id As Integer) As Mail
        Dim temp As New Mail
        temp.Load(id, objName, classid, False, Date.MinValue, Date.MinValue)

        Try
            MyBase.Add(temp, objName)
        Catch ex As ArgumentException
        End Try
        Return temp
    End Function
    Default Overloads ReadOnly Property Item(ByVal index As Integer) As Mail
        Get
            Return DirectCast(MyBase.Item(index), Mail)
        End Get
    End Property

    Default Overloads ReadOnly Property Item(ByVal key As String) As Mail
        Get
            Dim m As Mail
            Try
                m = DirectCast(MyBase.Item(key), Mail)

            Catch ex As ArgumentException
                ' A key lookup that raises ArgumentException returns a new blank Mail instead.
                m = New Mail
            End Try
            Return m
        End Get
    End Property
End Class
