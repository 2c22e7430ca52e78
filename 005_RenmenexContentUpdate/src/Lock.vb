Imports Renmenex.Contact
Imports Renmenex.Utility

Public Class Lock
    Inherits ProcessBase

    ''' <summary>
    ''' Loads the task's object into the workflow object and sets its locked property to "1". Errors
    ''' are written to DevLog and rethrown.
    ''' </summary>
    Public Overrides Sub OnStart()
        Try
            WriteMessage("The Lock is being processed...")
            Dim currentObj As Obj = Task.Workflow.Obj
            currentObj.Load(Task.ObjId)
            currentObj.Properties("locked").Value = "1"
        Catch ex As Exception
            DevLog.Write("ContentUpdate.Lock", ex.Message)
            Throw
        End Try
    End Sub

End Class
