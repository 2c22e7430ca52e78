' Hides every OBJ_Files row belonging to the workflow object by setting Hide to 1, leaving the
' rows in place; nothing runs without an object whose Id is above 0, and the outcome or error
' message goes to WriteMessage.
Imports Renmenex.Utility
Imports Renmenex.Contact
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Public Class DeleteObjFiles
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Dim currentObj As Obj = Task.Workflow.Obj
        If (Not currentObj Is Nothing) AndAlso currentObj.Id > 0 Then
            Try
                Dim strSQL As String
                strSQL = "Update OBJ_Files Set Hide=1 WHERE fk_Obj_Id = @obj_id"
                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSQL, _
                    New SqlParameter("@obj_id", currentObj.Id))
                WriteMessage(String.Format("Delete Object {0} from OBJ_Files", currentObj.Id))
            Catch ex As Exception
                WriteMessage("Error:" & ex.Message)
            End Try
        End If
    End Sub

End Class
