Imports Renmenex.Utility

''' <summary>
''' Typed collection of Survey objects that loads the surveys under a parent object.
''' </summary>
Public Class Surveys
    Inherits CUCollection

    ''' <summary>
    ''' Class id used when loading children and by the two-argument Add.
    ''' </summary>
    Private Const surveyClassId = CUClass.Survey
    Private mParentObj As Obj

    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal value As Obj)
            mParentObj = value
            ' A non-Nothing parent triggers loading straight away. Setting Nothing only clears the
            ' reference.
            If Not mParentObj Is Nothing Then
                loadChildren()
            End If
        End Set
    End Property

    Private Sub loadChildren()

        Dim dt As SqlClient.SqlDataReader


        dt = ObjAdmin.getChildObjectReader(mParentObj.Id, surveyClassId)
        Try
        Do While dt.Read
            ' Add runs before Count is read, so fillChildObject receives the count that already
            ' includes the new item.
            ObjAdmin.fillChildObject(mParentObj, Add(dt.Item("objName").ToString, dt.Item("obj_id")), dt, Count)

        Loop
        Finally
        ' Finally closes the reader even if filling a child throws.
        dt.Close()
        End Try


    End Sub

    Public Overloads Function Add(ByVal objName As String, ByVal objId As Integer) As Survey
        Return Add(objName, objId, surveyClassId)
    End Function


    Public Overloads Function Add(ByVal objName As String, ByVal id As Integer, ByVal classId As Integer) As Survey

        ' New Survey runs init, so this also reads the current request.
        Dim objSearchEngine As New Survey

        objSearchEngine.Load(id, objName, classId, False, Nothing, Nothing)

        ' The item is stored under its trimmed name.
        MyBase.Add(objSearchEngine, Trim(objName))
        Return objSearchEngine
    End Function

    Public Overloads ReadOnly Property Item(ByVal index As Integer) As Survey
        Get
            Return CType(MyBase.Item(index), Survey)
        End Get
    End Property


    Public Overloads ReadOnly Property Item(ByVal key As String) As Survey
        Get
            Dim r As Survey
            Try
                ' When the base lookup raises ArgumentException, a new empty Survey is returned
                ' and the exception is not passed on.
                r = CType(MyBase.Item(key), Survey)
            Catch objArg As ArgumentException
                r = New Survey
            End Try
            Return r
        End Get
    End Property

End Class
