Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Namespace SchedulerTaskUpdater
    ''' <summary>
    ''' Holds one schedule entry; GetNextScheduleDate reads only DateAll, and Tag and Time are not
    ''' used in this file.
    ''' </summary>
    Public Class SchedulerItem
        Public Property Tag As Integer
        Public Property Time As String
        Public Property DateAll As DateTime

    End Class
    ''' <summary>
    ''' The three properties are filled only by a TryRescheduleTask call that returns True; before
    ''' that they keep their defaults of 0 and Date.MinValue.
    ''' </summary>
    Public Class SchedulerTask

#Region " Define "


        Private mNextDate As Date
        Private mNextTaskID As Integer
        Private mWorkflowTaskID As Integer

#End Region

#Region "Properties"

        Public ReadOnly Property NextDate() As DateTime
            Get
                Return mNextDate
            End Get
        End Property

        Public ReadOnly Property NextTaskID() As Integer
            Get
                Return mNextTaskID
            End Get
        End Property

        Public ReadOnly Property WorkflowTaskID() As Integer
            Get
                Return mWorkflowTaskID
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Looks up the workflow task with task_id 41 for one workflow instance. Param2value
        ''' becomes NextTaskID and Param1value becomes the schedule key passed to Settings.Load; a
        ''' DBNull in any of the three columns makes CInt throw.
        ''' </summary>
        Public Function TryRescheduleTask(ByVal obj_workflow_id As Integer, ByVal language_id As Integer) As Boolean
            Dim l_strSQL As String
            l_strSQL = "SELECT DISTINCT " &
                                        "WORKFLOW_TASK.workflow_task_id, " &
                                        "WORKFLOW_TASK.Param1value, " &
                                        "WORKFLOW_TASK.Param2value " &
                                  "FROM OBJ_WORKFLOW " &
                                  " Inner JOIN WORKFLOW_TASK ON OBJ_WORKFLOW.workflow_id = WORKFLOW_TASK.workflow_id " &
                            "WHERE dbo.WORKFLOW_TASK.task_id = 41 " &
                             " AND obj_workflow_id = @obj_workflow_id"

            Using l_cnDatabase As New SqlConnection(Settings.DSN)
            l_cnDatabase.Open()
            Dim l_cmdTasks As New SqlCommand(l_strSQL, l_cnDatabase)

            Utility.AddInputParameter(l_cmdTasks, "@obj_workflow_id", obj_workflow_id)

            Dim l_rsTasks As SqlDataReader
            Dim l_intFK_Schedule As Integer = 0

            l_rsTasks = l_cmdTasks.ExecuteReader
            Using l_rsTasks
            If l_rsTasks.HasRows Then

                ' Only the first row is read, and without ORDER BY the row chosen among several is
                ' not fixed.
                l_rsTasks.Read()

                mNextTaskID = CInt(l_rsTasks("Param2value"))
                mWorkflowTaskID = CInt(l_rsTasks("workflow_task_id"))
                l_intFK_Schedule = CInt(l_rsTasks("Param1value"))

                ' Settings.Load must run before GetNextScheduleDate, because that method reads
                ' Settings.SchedulerList.
                Settings.Load(l_intFK_Schedule, language_id)
                mNextDate = GetNextScheduleDate()

                Return True
            End If
            End Using
            End Using
            ' Reached only when no row matched; the earlier values stay as they were, and both
            ' Using blocks have already disposed the reader and the connection.
            Return False
        End Function


        ''' <summary>
        ''' Starts from the first entry and lowers the result to any later-than-now date that is
        ''' earlier. Example with now at 10:00 and entries at 12:00, 11:00 and 09:00: the start is
        ''' 12:00, 11:00 replaces it, and 09:00 is skipped as past, so the result is 11:00. An empty
        ''' list returns DateTime.Now.
        ''' </summary>
        Private Function GetNextScheduleDate() As Date
            Dim l_datDate As DateTime = DateTime.Now
            Dim l_datNow As DateTime = DateTime.Now

            If Settings.SchedulerList.Count > 0 Then
                l_datDate = Settings.SchedulerList(0).DateAll
            End If

            For Each item As SchedulerItem In Settings.SchedulerList
                If l_datNow < item.DateAll Then
                    If item.DateAll < l_datDate Then
                        l_datDate = item.DateAll
                    End If
                End If
            Next

            Return l_datDate
        End Function
    End Class
End Namespace
