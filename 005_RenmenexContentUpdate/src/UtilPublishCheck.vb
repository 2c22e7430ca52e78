' Wraps stored procedures and a scalar function that track publish validation and reference sync
' state, each call opening its own connection. ValidatePublishByContainer runs the publish check
' for a container, and DeletePublishValidationByContainer clears its recorded failures; both then
' call SetReferenceToSync to flag the container's references for syncing. GetInvalidPages reads
' recorded failures for a web, and ResetReferenceSync and GetReferenceChildrenIdsForSync drive the
' later sync step. Every method catches exceptions and writes them to DevLog instead of
' rethrowing, so callers see empty lists, False or no effect rather than an error.
Imports System.Data.SqlClient
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data

Public Class UtilPublishCheck
    ''' <summary>
    ''' Builds one PublishValidationDto per result row; rows are added as they are read, so an error
    ''' midway returns the rows read before it.
    ''' </summary>
    Public Shared Function GetInvalidPages(webId As Integer) As List(Of PublishValidationDto)
        Dim modelInvalidList As New List(Of PublishValidationDto)()
        Try
            Using sqlConnection As New SqlConnection(Utility.ConnString)
                sqlConnection.Open()
                Dim sqlCmd As New SqlCommand("udsp_UNDA_Data_Get_PublishValidation_Fail", sqlConnection)
                Utility.AddInputParameter(sqlCmd, "@ObjId_Web", webId)
                Utility.AddInputParameter(sqlCmd, "@ClientId", 0)

                sqlCmd.CommandType = CommandType.StoredProcedure
                Using read As SqlDataReader = sqlCmd.ExecuteReader()
                    Do While read.Read()
                        Dim model = New PublishValidationDto()
                        ' GetInt32 and GetString throw on a NULL column, which ends the loop
                        ' through the outer Catch.
                        model.PageId = read.GetInt32(read.GetOrdinal("PageId"))
                        model.LanguageId = read.GetInt32(read.GetOrdinal("LanguageId"))
                        model.InvalidFieldName = read.GetString(read.GetOrdinal("InvalidFieldName"))
                        modelInvalidList.Add(model)
                    Loop
                End Using

            End Using
        Catch ex As Exception
            DevLog.Write("UtilPublishCheck.GetInvalidPages", ex.Message)
        End Try

        Return modelInvalidList
    End Function

    ''' <summary>
    ''' Runs the check only when container.IsPublishCheck is set, but the reference update below
    ''' runs in both cases.
    ''' </summary>
    Public Shared Sub ValidatePublishByContainer(container As Obj, Optional includeCheckReference As Boolean = True)
        Try
            'check no transaction
            If container.IsPublishCheck Then
                Using sqlConnection As New SqlConnection(Utility.ConnString)
                    sqlConnection.Open()
                    '[udsp_UNDA_Check_Publish](@ObjId_Web int,@ObjId_Container int,@LanguageId nvarchar(3),@IncludeCheckReference bit =1, @ClientId int=0 
                    Dim sqlCmd As New SqlCommand("udsp_UNDA_Check_Publish", sqlConnection)
                    Utility.AddInputParameter(sqlCmd, "@ObjId_Web", container.WebId)
                    Utility.AddInputParameter(sqlCmd, "@ObjId_Container", container.Id)
                    Utility.AddInputParameter(sqlCmd, "@LanguageId", container.LanguageCode)
                    Utility.AddInputParameter(sqlCmd, "@IncludeCheckReference", includeCheckReference)
                    Utility.AddInputParameter(sqlCmd, "@ClientId", 0)

                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.ExecuteNonQuery()

                End Using
            End If

            'update reference not publish status----------------------------------------------------
            Dim webIds As List(Of Integer) = Utility.GetWebIds(container, -1)
            SetReferenceToSync(container, webIds)
        Catch ex As Exception
            ' Failures are logged under the label CheckPublishByContainer, not the method's own
            ' name.
            DevLog.Write("UtilPublishCheck.CheckPublishByContainer", ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Unlike ValidatePublishByContainer, the caller supplies the web IDs used for the reference
    ''' update.
    ''' </summary>
    Public Shared Sub DeletePublishValidationByContainer(container As Obj, webIds As List(Of Integer), Optional includeDeleteReference As Boolean = True)
        Try
            'check no transaction

            Using sqlConnection As New SqlConnection(Utility.ConnString)
                sqlConnection.Open()

                Dim sqlCmd As New SqlCommand("udsp_UNDA_Data_Delete_PublishValidation_Fail_ByContainer", sqlConnection)
                Utility.AddInputParameter(sqlCmd, "@ObjId_Web", container.WebId)
                Utility.AddInputParameter(sqlCmd, "@ObjId_Container", container.Id)
                Utility.AddInputParameter(sqlCmd, "@IncludeDeleteReference", includeDeleteReference)
                Utility.AddInputParameter(sqlCmd, "@ClientId", 0)
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.ExecuteNonQuery()
            End Using

            'update reference not publish status----------------------------------------------------

            SetReferenceToSync(container, webIds)
        Catch ex As Exception
            DevLog.Write("UtilPublishCheck.DeleteValidatePublishByContainer", ex.Message)
        End Try
    End Sub

    Public Shared Sub SetReferenceToSync(container As Obj, webIds As List(Of Integer))
        Try
            'convert webIds to string webIdsStr
            Dim webIdsStr As String = String.Join(",", webIds.Select(Function(id) id.ToString()).ToArray())

            Using sqlConnection As New SqlConnection(Utility.ConnString)
                sqlConnection.Open()
                Dim sqlCmd As New SqlCommand("udsp_UNDA_Reference_Set_To_Sync", sqlConnection)
                Utility.AddInputParameter(sqlCmd, "@ObjIds_Web", webIdsStr)
                Utility.AddInputParameter(sqlCmd, "@ObjId_Container", container.Id)
                Utility.AddInputParameter(sqlCmd, "@LanguageId", container.LanguageCode)
                Utility.AddInputParameter(sqlCmd, "@ClientId", 0)
                ' This is the only method here that passes the current contact as @UserId;
                ' ResetReferenceSync passes 0.
                Utility.AddInputParameter(sqlCmd, "@UserId", Identity.ContactId)
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("UtilPublishCheck.SetReferenceToSync", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the function's result prints as "1" or "True"; NULL, any other value
    ''' or an error gives False.
    ''' </summary>
    Public Shared Function CheckResourceIsValid(clientId As Integer, webId As Integer, objId As Integer) As Boolean
        Dim _ConnectionManager As New SqlConnection(Utility.ConnString)
        ' Open runs before the Try blocks, so a connection failure is thrown to the caller instead
        ' of logged.
        _ConnectionManager.Open()
        Try
            Try
                Dim comm As New SqlCommand("SELECT dbo.udfn_UNDA_Check_Object_IsValid (@ClientId,@WebId,@ObjId)", _ConnectionManager)
                Utility.AddInputParameter(comm, "@ClientId", clientId)
                Utility.AddInputParameter(comm, "@WebId", webId)
                Utility.AddInputParameter(comm, "@ObjId", objId)
                comm.CommandType = CommandType.Text

                Dim result As Object = comm.ExecuteScalar()
                If result IsNot Nothing Then
                    ' A bit result comes back as a Boolean and prints as "True", an int result
                    ' prints as "1"; DBNull prints as an empty string and fails both.
                    If (result.ToString() = "1" Or result.ToString() = "True") Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                DevLog.Write("CheckResourceIsValid", ex.Message)
            End Try
        Finally
            If (_ConnectionManager Is Nothing) = False Then
                ' State 0 is ConnectionState.Closed, so an already closed connection is left
                ' alone.
                If _ConnectionManager.State <> 0 Then
                    _ConnectionManager.Close()
                End If
            End If
        End Try
        Return False
    End Function

    Public Shared Sub ResetReferenceSync(finishIds As String, clientId As Integer, webId As Integer, toSync As Boolean, sync As Boolean)
        Try
            If (Not String.IsNullOrEmpty(finishIds)) Then
                ' A VB array bound of 5 gives six slots, one for each parameter filled below.
                Dim sqlArgs = New SqlParameter(5) {}
                sqlArgs(0) = New SqlParameter("@ClientId", clientId)
                sqlArgs(1) = New SqlParameter("@WebId", webId)
                sqlArgs(2) = New SqlParameter("@ObjIds", finishIds)
                sqlArgs(3) = New SqlParameter("@ToSync", toSync)
                sqlArgs(4) = New SqlParameter("@Sync", sync)
                sqlArgs(5) = New SqlParameter("@UserId", 0)

                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Reference_Reset_Sync", sqlArgs)
            End If

        Catch ex As Exception
            DevLog.Write("ResetReferenceSync failure ", ex.Message)
        End Try

    End Sub

    Public Shared Function GetReferenceChildrenIdsForSync(parentIds As String, clientId As Integer, webId As Integer, exchangeActionStatus As ExchangeActionStatus) As List(Of Integer)
        Dim referenceChildrenIds = New List(Of Integer)()

        Try
            ' A bound of 3 gives four parameter slots.
            Dim sqlArgs As SqlParameter() = New SqlParameter(3) {}
            sqlArgs(0) = New SqlParameter("@ClientId", clientId)
            sqlArgs(1) = New SqlParameter("@WebId", webId)
            sqlArgs(2) = New SqlParameter("@ParentObjIds", parentIds)
            sqlArgs(3) = New SqlParameter("@Status", exchangeActionStatus)

            Using sqlDataReader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Reference_Get_SyncIds", sqlArgs)
                While sqlDataReader.Read()
                    ' Only the first column is read, as an Int32; a NULL there throws and stops
                    ' the loop.
                    referenceChildrenIds.Add(sqlDataReader.GetInt32(0))
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("UtilPublishCheck.GetReferenceChildrenIdsForSync", ex.Message)
        End Try

        ' Errors are logged and not rethrown. Any IDs read before a failure are still
        ' returned, so a partial list looks the same as a complete one.
        Return referenceChildrenIds
    End Function
End Class
