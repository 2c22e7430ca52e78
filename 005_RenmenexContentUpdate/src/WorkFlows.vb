''' <summary>
''' Workflow collection
''' </summary>
Public Class Workflows
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' VB Collection: string keys are case-insensitive and integer positions start at 1.
    ''' </summary>
    Private mCol As Collection

    ''' <summary>
    ''' Adds a new workflow to the collection
    ''' </summary>
    ''' <param name="workflowName">New workflow name</param>
    ''' <param name="id">Id of the workflow</param>
    Public Function Add(ByVal workflowName As String, ByVal id As Integer) As Workflow

        ' objId and languageId default to 0.
        Return Add(workflowName, id, 0, 0)

    End Function

    ''' <summary>
    ''' Adds a new workflow to the collection
    ''' </summary>
    ''' <param name="workflowName">New workflow name</param>
    ''' <param name="id">Id of the workflow</param>
    ''' <param name="objId">object id of the workflow</param>
    Public Function Add(ByVal workflowName As String, ByVal id As Integer, ByVal objId As Integer, ByVal languageId As Integer) As Workflow

        Dim workflow As Workflow = New Workflow()
        workflow.Id = id
        workflow.ObjId = objId
        workflow.LanguageId = languageId
        'tasks
        workflow.Load()

        ' workflowName is the key; a name already present throws ArgumentException, after Load
        ' has already run.
        mCol.Add(workflow, workflowName, Nothing, Nothing)
        'return the object created 
        Add = workflow
        workflow = Nothing

    End Function

    ''' <summary>
    ''' Same as the four-argument Add, but also sets EventId before Load.
    ''' </summary>
    Public Function Add(ByVal workflowName As String, ByVal id As Integer, ByVal objId As Integer, ByVal languageId As Integer, ByVal eventid As Integer) As Workflow

        Dim workflow As Workflow = New Workflow()
        workflow.Id = id
        workflow.ObjId = objId
        workflow.LanguageId = languageId
        workflow.EventId = eventid
        'tasks
        workflow.Load()

        mCol.Add(workflow, workflowName, Nothing, Nothing)
        'return the object created 
        Add = workflow
        workflow = Nothing

    End Function

    ''' <summary>
    ''' Returns a workflow 
    ''' </summary>
    ''' <param name="indexKey">Name der gesuchten Workflow</param>
    ''' <returns>Ein Workflow</returns>
    Default Public ReadOnly Property Item(ByVal indexKey As Object) As Workflow

        Get
            ' indexKey may be a name or a 1-based position; an unknown key throws.
            Item = CType(mCol.Item(indexKey), Workflow)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        GetEnumerator = mCol.GetEnumerator

    End Function
    Public Sub Remove(ByVal indexKey As String)
        mCol.Remove(indexKey)
    End Sub
    ''' <summary>
    ''' Removes by 1-based position in the collection, not by workflow Id.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        mCol.Remove(index)
    End Sub

    Public Sub New()

        mCol = New Collection

    End Sub

    Private Sub Class_Terminate_Renamed()

        mCol = Nothing

    End Sub

End Class
