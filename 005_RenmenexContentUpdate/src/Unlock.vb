' Loads the task's workflow object by the task's ObjId and clears its "locked" property. Any error
' is written to DevLog and ends the step.
Imports Renmenex.Labelling.Publishing
Imports Renmenex.Utility
Imports Renmenex.MessageHandler

Public Class Unlock
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Try
            WriteMessage("The Unlock is being processed...")
            Dim currentObj As Obj = Task.Workflow.Obj
            currentObj.Load(Task.ObjId)
            currentObj.Properties("locked").Value = ""
        Catch ex As Exception
            Call DevLog.Write("ContentUpdate.Unlock", ex.Message)
            Exit Sub
        End Try
    End Sub
End Class
