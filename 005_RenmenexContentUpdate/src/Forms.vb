Public Class Forms
    Inherits CUCollection

    Private Const classid As Integer = CUClass.Form
    Private mParentObj As Obj

#Region "Properties"

	Property ParentObj() As Obj
		Get
			Return mParentObj
		End Get
		Set(ByVal Value As Obj)
			mParentObj = Value
			' Assigning a parent queries the database for its children at once; a Nothing parent
			' fails on its Id.
			loadChildren()
		End Set
	End Property

#End Region
#Region "Methods"


    ''' Loads all children from DB
	Private Sub loadChildren()
		Dim rsCh As SqlClient.SqlDataReader

		rsCh = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
		While rsCh.Read
            ' Arguments are evaluated left to right, so Me.Count already includes the form just
            ' added, unless the base Add rejected it.
            ObjAdmin.fillChildObject(mParentObj, Me.Add(rsCh("objName").ToString(), rsCh("obj_id")), rsCh, Me.Count)
		End While

		rsCh.Close()
    End Sub

    ''' Adds a form to the collection
    ''' create new class with parameters and then Adds to collection
    ''' <returns>Returns the added form.</returns>
    Public Function Add(ByVal objName As String, ByVal objId As Integer) As Form
        Return Add(objName, objId, classid)
    End Function

    ''' Adds a form to the collection with class
    ''' create new class with parameters and then Adds to collection
    ''' <returns>Returns the added form.</returns>
    Public Function Add(ByVal objName As String, ByVal objId As Integer, ByVal classId As Integer) As Form
		Dim newForm As New Form

		newForm.Load(objId, objName, classId, False, DateTime.MinValue, DateTime.MinValue)
		Try
			' An ArgumentException from the base Add is swallowed, so the form is still returned
			' even though it was not stored.
			MyBase.Add(newForm, Trim(objName))
		Catch ex As ArgumentException
		End Try

        Return newForm
    End Function
#End Region
#Region "Collection Accessories"

	Default Public ReadOnly Property Item(ByVal index As Integer) As Form
		Get
			Return CType(MyBase.Item(index), Form)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As Form
		Get
			Dim objForm As Form
			Try
				objForm = CType(MyBase.Item(key), Form)
			Catch ex As ArgumentException
				' If the key lookup throws ArgumentException, a new, unloaded Form is returned
				' instead of Nothing.
				objForm = New Form
			End Try
			Return objForm
		End Get
	End Property
#End Region
End Class
