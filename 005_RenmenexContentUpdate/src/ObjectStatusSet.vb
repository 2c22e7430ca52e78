' Sets the workflow object's Status_Obj to the integer in Task.Value1 when the task has no
' checkbox or its checkbox is ticked; any error is saved through CULog.
Imports System

Public Class ObjectStatusSet
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Try
            Dim currentObj As Obj = Task.Workflow.Obj
            Dim status_obj_data As String = Task.Value1

            ' check or change check box value 
            If (Not Task.CheckBox) Or Task.Checked Then

                Dim statvar As Integer
                ' TryParse accepts surrounding spaces, so " 1 " sets 1, while blank or non-numeric
                ' text such as "x" only writes the abort message.
                If status_obj_data.Trim = "" Or (Not Integer.TryParse(status_obj_data, statvar)) Then

                    ' task error
                    WriteMessage("Abort ObjectStatusSet: no status_obj 0/1 is set.")
                Else

                    Integer.TryParse(status_obj_data, statvar)

                    currentObj.Status_Obj = statvar
                    WriteMessage(currentObj.Id & " status_obj set to " & statvar)
                End If

            Else
                WriteMessage("Checkbox is not checked, task aborted.")
            End If

        Catch ex As Exception
            Renmenex.Utility.CULog.__SaveAsFile("ContentUpdate.ObjectStatusSet", ex.Message)
        End Try
    End Sub
End Class
