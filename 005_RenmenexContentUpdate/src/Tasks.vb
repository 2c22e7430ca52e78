''' <summary>
''' Wraps a Visual Basic Collection of Task objects. `Add` keys each task as "Task" &amp; Name &amp;
''' WorkflowTaskId; for example, Name "Mail" and id 7 give the key "TaskMail7". A second task with
''' the same key makes `Collection.Add` throw, and `Add` silently skips Nothing. The Integer
''' overloads of `Item` and `Remove` use the Collection's 1-based positions, while the Object and
''' String overloads look up by key. Enumeration yields tasks in insertion order.
''' </summary>
Public Class Tasks
    Implements IEnumerable

    Private mCol As Collection

    Public Sub Add(ByVal taskNew As Task)
        If taskNew IsNot Nothing Then
            mCol.Add(taskNew, "Task" & taskNew.Name & taskNew.WorkflowTaskId)
        End If
    End Sub

    Default ReadOnly Property Item(ByVal indexKey As Object) As Task
        Get
            Return mCol(indexKey)
        End Get
    End Property

    Default ReadOnly Property Item(ByVal itemindex As Integer) As Task
        Get
            Return mCol(itemindex)
        End Get
    End Property

    ReadOnly Property Count() As Integer
        Get
            Return mCol.Count()
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

    Public Sub Remove(ByVal indexKey As String)
        mCol.Remove(indexKey)
    End Sub

    Public Sub Remove(ByVal index As Integer)
        mCol.Remove(index)
    End Sub

    Public Sub New()
        mCol = New Collection
    End Sub
End Class
