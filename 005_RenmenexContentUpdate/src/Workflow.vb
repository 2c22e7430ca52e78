' Drives one workflow attached to an object: it reads the object's assignment row (obj_workflow)
' and the workflow definition, loads the workflow's steps as Task objects, and runs them in a loop
' that follows each step's Process.NextTask until a process signals StopWorkflow. The Executable
' column of the assignment row works as a run flag: Execute claims it by clearing it and sets it
' back when finished or failed, so a second concurrent call only logs that the workflow is already
' running. Load must run before Execute or NextTaskId writes, because it fills mObjWorkflowId, the
' row key those statements target. Setting Hourly or NextTaskId writes to the database at once.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Threading


Public Class Workflow

    Private mName As String
    Private mWorkflowId As Integer
    Private mObjId As Integer
    Private mLanguageId As Integer
    ''' <summary>
    ''' Stored as 1 or 0 to match the hourly column; the Hourly property maps it to a Boolean.
    ''' </summary>
    Private mHourly As Integer
    Private mRoleId As Integer
    Private mContactId As Integer
    ''' <summary>
    ''' Workflow_task id to resume from; 0 means start from the start task. Persisted in
    ''' obj_workflow.nexttaskid.
    ''' </summary>
    Private mNextTaskId As Integer
    Private mStartTask As Task
    Private mTasks As Tasks
    ''' <summary>
    ''' Cache of the tasks collected by getOrderedTasks; it is rebuilt whenever it is Nothing or
    ''' empty.
    ''' </summary>
    Private mTaskOrdered As Tasks
    Private mNextTask As Task
    Private mEventId As Integer
    Private mActive As Boolean
    Private mWorkflowInfo As WorkflowInfo
    Private mObj As Obj
    ''' <summary>
    ''' Key of the obj_workflow row found by Load; saveNextTaskId, Execute and every loaded task use
    ''' it to address the object's assignment.
    ''' </summary>
    Private mObjWorkflowId As Integer

    Private mDisableMonitoring As Boolean
    ''' <summary>
    ''' Set only through Start(Boolean) and exposed read-only; it is not used anywhere else in this
    ''' class.
    ''' </summary>
    Private mIgnoreTemplateWorkflow As Boolean

    Public ReadOnly Property IgnoreTemplateWorkflow() As Boolean
        Get
            Return mIgnoreTemplateWorkflow
        End Get
    End Property

    ''' <summary>
    ''' primary key
    ''' </summary>
    ''' <value>workflow_id</value>
    ''' <returns>workflow_id</returns>

    Public Property Id() As Integer
        Get
            Return mWorkflowId
        End Get

        Set(ByVal Value As Integer)
            mWorkflowId = Value
        End Set
    End Property
    ''' <summary>
    ''' name
    ''' </summary>
    ''' <value>name of workflow</value>
    ''' <returns>name of workflow</returns>

    Public Property Name() As String
        Get
            Return mName
        End Get

        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    ''' <summary>
    ''' foreign key
    ''' </summary>
    ''' <value>obj_id of workflow</value>
    ''' <returns>obj_id of workflow</returns>

    Public Property ObjId() As Integer
        Get
            Return mObjId
        End Get

        Set(ByVal Value As Integer)
            mObjId = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazily builds the Obj from mObjId on first read, so changing ObjId after the first read does
    ''' not replace an already built Obj.
    ''' </summary>
    Public Property Obj() As Obj
        Get
            If mObj Is Nothing Then
                mObj = New Obj(mObjId)
            End If
            Return mObj
        End Get
        Set(ByVal Value As Obj)
            mObj = Value
        End Set
    End Property


    Public Property EventId() As Integer
        Get
            Return mEventId
        End Get

        Set(ByVal Value As Integer)
            mEventId = Value
        End Set
    End Property

    Public Property RoleId() As Integer
        Get
            Return mRoleId
        End Get
        Set(ByVal value As Integer)
            mRoleId = value
        End Set
    End Property

    Public Property ContactId() As Integer
        Get
            Return mContactId
        End Get
        Set(ByVal value As Integer)
            mContactId = value
        End Set
    End Property

    Public Property LanguageId() As Integer
        Get
            Return mLanguageId
        End Get
        Set(ByVal Value As Integer)
            mLanguageId = Value
        End Set
    End Property

    Public Property DisableMonitoring() As Boolean
        Get
            Return mDisableMonitoring
        End Get
        Set(ByVal Value As Boolean)
            mDisableMonitoring = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter is True only when the stored value is exactly 1.
    ''' </summary>
    Public Property Hourly() As Boolean
        Get
            If mHourly = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' The setter writes to the workflow table right away via SaveHourly, keyed by
            ' mWorkflowId, so Id must be set first.
            If Value Then mHourly = 1 Else mHourly = 0
            SaveHourly(mHourly)
        End Set
    End Property

    Public Property NextTaskId() As Integer
        Get
            Return mNextTaskId

        End Get
        Set(ByVal Value As Integer)
            mNextTaskId = Value
            ' Every assignment, including the reset to 0 in Start, updates obj_workflow and
            ' records an Updated history entry; the row targeted is mObjWorkflowId, so Load must
            ' have run.
            saveNextTaskId(mNextTaskId)
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh Task on every read instead of reusing mNextTask, so each access reloads the
    ''' step from the database.
    ''' </summary>
    Public ReadOnly Property NextTask() As Task
        Get
            mNextTask = New Task
            If NextTaskId > 0 Then
                mNextTask.WorkflowTaskId = NextTaskId
                mNextTask.ObjId = ObjId
                mNextTask.ObjWorkflowId = mObjWorkflowId
                mNextTask.Workflow = Me
                mNextTask.Load()
            Else
                ' With no stored resume point the workflow begins at StartTask, which queries the
                ' start step anew.
                mNextTask = StartTask
            End If
            Return mNextTask
        End Get

    End Property

    ''' <summary>
    ''' collection of tasks for workflow
    ''' </summary>
    ''' <value>none</value>
    ''' <returns>Tasks Collection of Task</returns>

    Public ReadOnly Property Tasks() As Tasks
        Get
            ' Loaded once on first access and kept until Load clears mTasks; tasks are ordered by
            ' stepnr.
            If mTasks Is Nothing Then
                mTasks = New Tasks
                loadTasks()
            End If
            Return mTasks
        End Get
    End Property
    Public ReadOnly Property TasksNewsletterOrdered() As Tasks
        Get
            ' An empty result counts as not loaded, so a workflow without matching tasks rescans
            ' Tasks on every access.
            If mTaskOrdered Is Nothing OrElse mTaskOrdered.Count = 0 Then
                getOrderedTasks()

            End If
            Return mTaskOrdered
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the collected tasks do not all share one planned date: the first task's
    ''' PlannedDate string is compared to each other non-empty one. Example: first task planned at
    ''' time A, another at time B different from A gives True; all at A, or the rest empty, gives
    ''' False; no tasks gives False.
    ''' </summary>
    Public Function IsNewsletterTaskScheduled() As Boolean
        If mTaskOrdered Is Nothing Then
            getOrderedTasks()
        End If
        If TasksNewsletterOrdered.Count > 0 Then
            Dim planedDate = TasksNewsletterOrdered.Item(1).PlannedDate
            For Each t As Task In TasksNewsletterOrdered
                ' Strings are compared as text, so the same moment written in two formats counts
                ' as different.
                If planedDate <> t.PlannedDate AndAlso String.IsNullOrEmpty(t.PlannedDate) = False Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Scans Tasks with indexes 1 to Count and keeps, in step order, only tasks whose Id is 23.
    ''' </summary>
    Private Sub getOrderedTasks()
        mTaskOrdered = New Tasks
        Dim cnt = Tasks.Count
        For i = 1 To cnt
            If Tasks.Item(i).Id = 23 Then
                mTaskOrdered.Add(Tasks.Item(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets the cached steps and resume point, then fills the assignment fields from obj_workflow
    ''' and the name and hourly flag from workflow. When no obj_workflow row matches, the earlier
    ''' field values stay.
    ''' </summary>
    Public Sub Load()
        Dim dr As SqlDataReader
        Dim strSQL As String

        ' Clearing the caches forces Tasks, StartTask and NextTask to reload against the newly
        ' read ids.
        mNextTaskId = 0
        mStartTask = Nothing
        mTasks = Nothing
        mNextTask = Nothing


        If Me.mObjId > 0 Then

            ' Matches the object and event for either the given role or the role -1 row; a set
            ' mWorkflowId narrows the match further.
            strSQL = "SELECT obj_workflow_id, workflow_id,DisableMonitoring, nexttaskid, active FROM obj_workflow Where  obj_id = " & mObjId & " AND (role_id= " & mRoleId & " OR role_id =-1 ) " & _
                     "And (event_id = " & mEventId & ") "
            If Me.mWorkflowId > 0 Then
                strSQL = strSQL & " and workflow_id=" & mWorkflowId
            End If
            ' Descending role order puts a role-specific row before the -1 row, and only the first
            ' row is read. Example: with RoleId 5 and rows for roles 5 and -1, the role 5 row is
            ' used.
            strSQL = strSQL & " Order by role_id DESC"

            dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL)
            ' The workflow_id read here overwrites mWorkflowId, so the second query below uses the
            ' assigned workflow.
            If dr.Read Then
                mObjWorkflowId = CInt(dr("obj_workflow_id"))
                mWorkflowId = CInt(dr("workflow_id"))
                mActive = Convert.ToBoolean(dr("active"))

                ' neue Eigenschaft "ignore advanced workflow control" setzen
                If dr("DisableMonitoring") Is DBNull.Value Then
                    mDisableMonitoring = False
                Else
                    mDisableMonitoring = Convert.ToBoolean(dr("DisableMonitoring"))
                End If

                If Not dr("nexttaskid") Is DBNull.Value Then
                    mNextTaskId = CInt(dr("nexttaskid"))
                End If
            End If

            dr.Close()


        End If

        ' Runs even when mObjId is 0, as long as an Id was set, so a bare workflow definition can
        ' be loaded.
        If mWorkflowId > 0 Then

            strSQL = "SELECT name, hourly FROM workflow Where workflow_id =" & mWorkflowId
            dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL)
            If dr.Read Then
                mName = dr("name").ToString
                mHourly = CInt(dr("hourly"))
            End If
            dr.Close()
        End If

    End Sub

    ''' <summary>
    ''' Inserts or updates the object's assignment row for the exact ObjId, RoleId and EventId (no
    ''' role -1 fallback), or removes it when Id is 0, then writes a history entry with the chosen
    ''' activity.
    ''' </summary>
    Public Sub Save()
        Dim oSql As String
        Dim enm As UtilHistory.HistoryActivities
        'Save Begin
        oSql = "SELECT obj_workflow_id FROM obj_workflow Where  obj_id = " & mObjId & " AND role_id= " & mRoleId & "  And (event_id = " & mEventId & ")"
        Dim dr As SqlClient.SqlDataReader
        ' The lookup only decides between UPDATE and INSERT; the chosen statement runs further
        ' down.
        dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, oSql)
        If dr.Read Then
            ' An existing row keeps its language, active flag and next task; only workflow_id and
            ' DisableMonitoring change.
            oSql = "UPDATE obj_workflow SET DisableMonitoring= '" & mDisableMonitoring.ToString() & "',workflow_id = " & mWorkflowId & " WHERE obj_workflow_id = " & CStr(dr("obj_workflow_id"))
            enm = UtilHistory.HistoryActivities.Updated
        Else
            ' New rows get language_id -1 and active 1; DisableMonitoring is written as the
            ' Boolean's text form.
            oSql = "INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active,DisableMonitoring) VALUES " & _
                    "(" & mObjId & ", " & mWorkflowId & ", " & mEventId & ", " & mRoleId & ", - 1, 1,'" & mDisableMonitoring.ToString() & "')"
            enm = UtilHistory.HistoryActivities.Inserted
        End If
        dr.Close()
        ' Id 0 means unassign: per-object task rows are deleted before their obj_workflow rows,
        ' and the history entry becomes Deleted.
        If mWorkflowId = 0 Then
            oSql = "Delete From obj_workflow_Task Where obj_workflow_id IN "
            oSql = oSql & " (Select obj_workflow_id From Obj_Workflow Where  obj_id = " & mObjId & " AND role_id= " & mRoleId & "  And event_id = " & mEventId & ")"
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, oSql)
            oSql = "DELETE FROM  obj_workflow  Where  obj_id = " & mObjId & " AND role_id= " & mRoleId & "  And (event_id = " & mEventId & ")"
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, oSql)

            enm = UtilHistory.HistoryActivities.Deleted

        End If


        ' Runs whatever oSql holds at this point: the UPDATE or INSERT, or in the unassign case
        ' the last DELETE statement.
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, oSql)

        'History ...
        UtilHistory.WorkflowHistory.MakeWorkflow(mWorkflowId, mObjId, mRoleId, mEventId, enm)

    End Sub

    Public ReadOnly Property IsActive() As Boolean
        Get
            Return mActive
        End Get
    End Property

    Private Sub SaveHourly(ByVal hourly As Integer)
        Dim strSQL As String
        ' Affects the workflow definition, so every object using this workflow sees the new value.
        strSQL = " Update workflow SET hourly=" & hourly & " Where workflow_id =  " & mWorkflowId
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
    End Sub

    Public Sub Delete()
        Dim strSql As String
        ' Step rows are removed before the workflow row they belong to.
        strSql = "Delete From Workflow_task WHERE workflow_id = " & mWorkflowId
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSql)
        strSql = "Delete From Workflow WHERE workflow_id = " & mWorkflowId
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSql)
    End Sub

    ''' <summary>
    ''' Queries on every read for the step with task_id 0 and the lowest stepnr. If none exists, an
    ''' unloaded empty Task is returned, and its ObjWorkflowId is not set, unlike steps built by
    ''' loadTasks and NextTask.
    ''' </summary>
    Public ReadOnly Property StartTask() As Task
        Get
            Dim dr As SqlClient.SqlDataReader
            Dim strSQL As String

            mStartTask = New Task

            strSQL = "SELECT TOP 1 workflow_task_id  FROM WORKFLOW_TASK WHERE (workflow_id = " & Id & " ) AND (task_id = 0) ORDER BY stepnr "
            dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL)
            If dr.Read Then
                mStartTask.WorkflowTaskId = CInt(dr("workflow_task_id"))
                mStartTask.Workflow = Me
                mStartTask.ObjId = Me.ObjId
                mStartTask.Load()
            End If

            dr.Close()

            Return mStartTask
        End Get
    End Property

    ''' <summary>
    ''' Builds and loads one Task per workflow_task row in stepnr order, each linked to this
    ''' workflow, object and assignment row, and appends it to mTasks.
    ''' </summary>
    Private Sub loadTasks()
        Dim dr As SqlClient.SqlDataReader
        Dim strSQL As String

        Dim task As Task

        strSQL = "SELECT workflow_task_id  FROM WORKFLOW_TASK WHERE (workflow_id = " & Id & " )  ORDER BY stepnr "
        dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL)
        While dr.Read
            task = New Task
            task.WorkflowTaskId = CInt(dr("workflow_task_id"))
            task.ObjId = mObjId
            task.Workflow = Me
            task.ObjWorkflowId = mObjWorkflowId
            task.Load()
            mTasks.Add(task)
        End While

        dr.Close()
    End Sub

    Private Sub saveNextTaskId(ByVal intStepnr As Integer)
        Dim strSQL As String
        ' The parameter holds a workflow_task id despite its name; it becomes the stored resume
        ' point.
        strSQL = String.Format("UPDATE obj_workflow SET nexttaskid = {0} WHERE obj_workflow_id ={1}", intStepnr, mObjWorkflowId)
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        UtilHistory.WorkflowHistory.MakeWorkflow(mWorkflowId, mObjId, mRoleId, mEventId, UtilHistory.HistoryActivities.Updated)
    End Sub

    Public Function AddTask(ByVal taskId As Short) As Task
        ' Neueste Änderung: 15.01.05
        Dim sParameter(2) As SqlParameter
        Dim atask As Task

        sParameter(0) = New SqlParameter("@WorkflowId", SqlDbType.Int)
        sParameter(0).Value = mWorkflowId

        sParameter(1) = New SqlParameter("@TaskId", SqlDbType.Int)
        sParameter(1).Value = taskId

        sParameter(2) = New SqlParameter("@Id", SqlDbType.Int)
        sParameter(2).Direction = ParameterDirection.Output

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "AddTask", sParameter)
        atask = New Task
        atask.WorkflowTaskId = CInt(sParameter(2).Value)
        atask.Load()

        Return atask
    End Function

    ''' <summary>
    ''' The argument is a workflow_task id. The batch deletes per-object rows for the step, resets
    ''' connector0 and connector1 to 0 wherever they point at it, and then deletes the step itself.
    ''' </summary>
    Public Sub RemoveTask(ByVal taskId As Integer)
        Dim strSQL As String
        strSQL = "DELETE FROM OBJ_WORKFLOW_TASK WHERE  (workflow_task_id = " & taskId & ")"
        strSQL = strSQL & ";UPDATE  WORKFLOW_TASK  SET connector0 = 0 WHERE(connector0 = " & taskId & ") "
        strSQL = strSQL & ";UPDATE  WORKFLOW_TASK  SET connector1 = 0 WHERE(connector1 = " & taskId & ")"
        strSQL = strSQL & "; DELETE FROM WORKFLOW_TASK  WHERE(workflow_task_id = " & taskId & ")"
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)

    End Sub


    ''' <summary>
    ''' Stores the flag and runs a normal start.
    ''' </summary>
    Public Sub Start(ByVal ignoreTemplateWF As Boolean)
        mIgnoreTemplateWorkflow = ignoreTemplateWF
        Start()
    End Sub

    Public Sub Start()
        ' Clearing the resume point (which writes to the database) makes NextTask fall back to
        ' StartTask.
        NextTaskId = 0
        Execute()
    End Sub

    ''' <summary>
    ''' Runs the workflow from NextTask. Steps follow Process.NextTask until Process.StopWorkflow is
    ''' True. With the NewsletterStartControl setting on, steps planned for the future are logged
    ''' instead of executed, and the earliest upcoming one is stored as the resume point. Any
    ''' exception outside the step loop goes to writeExecuteException, which releases the run flag.
    ''' </summary>
    Public Sub Execute()
        Try

            Dim sParameter(0) As SqlParameter
            sParameter(0) = New SqlParameter("@aWorkflowId", SqlDbType.Int)
            sParameter(0).Value = mObjWorkflowId

            Dim maxtask As Integer = Tasks.Count
            ' A new info record is created per run; later messages and DevLog entries refer to its
            ' Id.
            WorkflowInfo.CreateNewInfo()


            Dim atask As Task = NextTask

            WorkflowInfo.WriteMessage("Execute Workflow " & mObjWorkflowId)

            ' ----------------------------------------------------------
            ' -- Benachrichtigungen zu den selektierten Tasks senden 
            WriteSelectedOptionsInfoMessage()

            Dim strSQL = " UPDATE [Obj_Workflow] SET [Executable] = 0 WHERE [Obj_Workflow_Id] = " & mObjWorkflowId & " AND [Executable] <> 0"
            ' The conditional UPDATE acts as a lock: only a call that changes a row with
            ' Executable not 0 gets a positive row count and may run the steps.
            Dim executable As Boolean = SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL) > 0
            If executable Then
                strSQL = " UPDATE [Obj_Workflow] SET [Executable] = 0 WHERE [Obj_Workflow_Id] = " & mObjWorkflowId
                SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL, sParameter)
                DevLog.Write("Execute", "Workflow.vb", String.Format("[Obj_Workflow_Id]:{0} ~ WorkflowId:{1} ~ WorkflowInfoId:{2}", mObjWorkflowId, mWorkflowId, mWorkflowInfo.Id), "TaskRunningInfo updated")

                ' ----------------------------------------------------------
                ' -- Verhinderung von Doppelversand von Newsletters bei Wiederholungen des Workflows (Neue Logik 30.01.2006)
                Dim isScheduledTasksPresent As Boolean = False
                Dim isNewsletterStartControlActive As Boolean = UtilCommon.IsSettingTrue("NewsletterStartControl")
                Dim lastObjWorkflowTaskId As Integer = getLastObjWorkflowTaskId()
                ' The loop ends when a process sets StopWorkflow, or through Exit Do on the
                ' scheduling cutoff or on an error.
                Do Until atask.Process.StopWorkflow

                    Try

                        ' And binds like AndAlso here, so CDate runs only when control is on and
                        ' PlannedDate is non-empty. A task counts as scheduled when its planned
                        ' time is now or later and it is either checked or has no checkbox. An
                        ' unparsable date makes CDate throw, and the catch below ends the run.
                        If isNewsletterStartControlActive And atask.PlannedDate <> "" AndAlso (DateDiff(DateInterval.Second, Now, CDate(atask.PlannedDate)) >= 0) And (atask.Checked Or Not atask.CheckBox) Then
                            WorkflowInfo.WriteMessage(String.Format("Task {0} is scheduled to {1}", atask.Id, atask.PlannedDate))
                            isScheduledTasksPresent = True
                        Else
                            atask.Process.Execute()
                        End If

                        If isNewsletterStartControlActive Then
                            ' Once the last collected newsletter task is reached and some step was
                            ' held back, the run stops before following further steps.
                            If atask.ObjWorkflowTaskId = lastObjWorkflowTaskId AndAlso isScheduledTasksPresent Then
                                Exit Do
                            End If
                        End If

                        ' The task is not advanced when the process asks to stop, so after the
                        ' loop atask is the step that ended the run.
                        If atask.Process.StopWorkflow = False Then
                            atask = atask.Process.NextTask
                        End If
                    Catch ex As ThreadAbortException
                        ' On any failure inside a step the resume point is cleared, so the next
                        ' run starts from the start task, and the process gets OnError before the
                        ' loop is left.
                        Dim Insert As String = "UPDATE [Obj_Workflow] SET [nexttaskid] = 0 WHERE [Obj_Workflow_Id] = " & mObjWorkflowId
                        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, Insert)
                        WorkflowInfo.WriteMessageDebug("Catched 'Thread was being aborted' error. " & ex.Message)
                        atask.Process.OnError()
                        Exit Do
                    Catch ex As Exception
                        Dim Insert As String = "UPDATE [Obj_Workflow] SET [nexttaskid] = 0 WHERE [Obj_Workflow_Id] = " & mObjWorkflowId
                        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, Insert)
                        WorkflowInfo.WriteMessageDebug("Error happens at Execute().Do Loop, " & ex.Message)
                        atask.Process.OnError()
                        Exit Do
                    End Try
                Loop

                ' A held-back newsletter step becomes the resume point; 0 from getNextTaskId
                ' leaves the value set during the run.
                If isNewsletterStartControlActive Then
                    Dim nextnltaskId = getNextTaskId()
                    If nextnltaskId <> 0 Then
                        NextTaskId = nextnltaskId
                    End If
                End If

                ' -------------------------------
                ' -- NextTaskId für AktivePäge auf 0 setzten (Für jede Publikation ein eigener Workflow)
                Dim aktionname = atask.Process.GetType().Name.ToLower()
                ' Compares the lower-cased type name of the final step's process. For active or
                ' archive steps that have a checkbox left unchecked, the resume point is cleared.
                If (aktionname = "active" Or aktionname = "archive") Then
                    If (atask.CheckBox = True) Then
                        If (atask.Checked = False) Then
                            atask.Workflow.NextTaskId = 0
                        End If
                    End If
                End If

                ' Releases the run flag so the next Execute can claim it.
                strSQL = " UPDATE [Obj_Workflow] SET [Executable] = 1 WHERE [Obj_Workflow_Id] = " & mObjWorkflowId
                SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL, sParameter)

            Else
                WorkflowInfo.WriteMessage("Workflow läuft bereits!")
                DevLog.Write("Execute", "Workflow.vb", String.Format("[Obj_Workflow_Id]:{0} ~ WorkflowId:{1} ~ WorkflowInfoId:{2}", mObjWorkflowId, mWorkflowId, mWorkflowInfo.Id), "Workflow is already running!")
            End If
            WorkflowInfo.WriteMessage("Stop Workflow " & mObjWorkflowId)
            WorkflowInfo.SetEnd()

        Catch ex As Exception
            writeExecuteException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the failure, then sets Executable back to 1 and clears nexttaskid in one statement so
    ''' the workflow is neither locked nor resumed mid-way. Each part has its own Try, so a failure
    ''' while logging cannot escape Execute's handler.
    ''' </summary>
    Private Sub writeExecuteException(ex As Exception)
        Try
            Dim workflowIdentifierInfo = String.Format("[Obj_Workflow_Id]:{0} ~ WorkflowId:{1} ~ WorkflowInfoId:{2}", mObjWorkflowId, mWorkflowId, mWorkflowInfo.Id)
            DevLog.Write("Workflow", "Workflow.vb", workflowIdentifierInfo, ex.Message & " ~ Set Executable = 1, nexttaskid = 0")
            Dim strSQL = " UPDATE [Obj_Workflow] SET [Executable] = 1, [nexttaskid] = 0 WHERE [Obj_Workflow_Id] = " & mObjWorkflowId
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        Catch ex2 As Exception
            WorkflowInfo.WriteMessage("Abort Workflow Exception, error: " & ex2.Message)
        End Try

        Try
            WorkflowInfo.WriteMessage("Abort Workflow " & mObjWorkflowId)
            WorkflowInfo.WriteMessageDebug("Error happen at the [Workflow.vb].Execute function:" & vbCrLf & ex.Message)
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Created on first use and kept for this instance's lifetime, so all messages of a run go to
    ''' the same info object.
    ''' </summary>
    Public ReadOnly Property WorkflowInfo() As WorkflowInfo
        Get
            If mWorkflowInfo Is Nothing Then
                mWorkflowInfo = New WorkflowInfo(Me)
            End If
            Return mWorkflowInfo
        End Get
    End Property


    ''' <summary>
    ''' EventId defaults to 1, the only event for which IsWrittenToWorkflowMonitor can return True.
    ''' </summary>
    Public Sub New()
        mEventId = 1
    End Sub

    ''' <summary>
    ''' Returns the WorkflowTaskId of the earliest collected task whose PlannedDate parses, lies now
    ''' or later at minute precision, and is checked or has no checkbox; 0 when none qualify. On an
    ''' error it logs and returns the best id found so far.
    ''' </summary>
    Private Function getNextTaskId() As Integer
        Dim retVal As Integer = 0
        Try
            Dim maxValue As DateTime
            Dim atLeastOneValueFound As Boolean = False
            For Each t As Task In TasksNewsletterOrdered
                Dim dtpValue As DateTime
                If DateTime.TryParse(t.PlannedDate, dtpValue) Then
                    If DateDiff(DateInterval.Minute, Now, dtpValue) >= 0 And (Not t.CheckBox Or t.Checked) Then
                        If atLeastOneValueFound = False Then
                            atLeastOneValueFound = True
                            maxValue = dtpValue
                        End If
                        ' Despite its name, maxValue ends up as the smallest date: a task replaces
                        ' it when its date is not later, so on equal dates the later task wins.
                        ' Example: qualifying tasks at now+30 and now+10 minutes give the id of
                        ' the one at now+10.
                        If Not DateDiff(DateInterval.Minute, dtpValue, maxValue) < 0 Then
                            maxValue = dtpValue
                            retVal = t.WorkflowTaskId
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            WorkflowInfo.WriteMessageDebug("Error at Workflow.getNextTaskId(): " & ex.Message)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Returns the ObjWorkflowTaskId of the last collected task, or -1 when there is none. Execute
    ''' compares this with each step to find where held-back newsletter steps end.
    ''' </summary>
    Private Function getLastObjWorkflowTaskId() As Integer
        Dim retVal As Integer = -1
        If mTaskOrdered Is Nothing Then
            getOrderedTasks()
        End If
        If TasksNewsletterOrdered.Count > 0 Then
            retVal = TasksNewsletterOrdered.Item(TasksNewsletterOrdered.Count).ObjWorkflowTaskId
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Only steps with a checkbox or a manual schedule report their selected option, in step order.
    ''' </summary>
    Private Sub WriteSelectedOptionsInfoMessage()
        WorkflowInfo.WriteMessage("Selected options for this workflow execution:")
        Dim aTask As Task
        For Each aTask In Tasks
            If aTask.CheckBox Or aTask.ManualSchedule Then
                aTask.Process.WriteSelectedOptionInfoMessage()
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only for event 1, when this assignment's DisableMonitoring flag is off and the global
    ''' DisableWorkflowMonitoring setting is not exactly "1".
    ''' </summary>
    Public Function IsWrittenToWorkflowMonitor() As Boolean

        Dim monitoringIsDisabled As Boolean = False
        If (Utility.GetSettingValue("DisableWorkflowMonitoring") = "1") Then
            monitoringIsDisabled = True
        End If

        ' Workflow is not written into workflow monitor if role is not editor
        Return (EventId = 1) AndAlso Not DisableMonitoring AndAlso Not monitoringIsDisabled
    End Function

    ''' <summary>
    ''' Inserts a status-0 start record, stamped with the current time, into the statistics database
    ''' via a stored procedure; any failure is swallowed, so monitoring never stops a workflow.
    ''' </summary>
    Public Sub WriteStartingLogToWorkflowMonitor(ByVal EscalationMinutes As Integer)
        Dim sParameter(6) As SqlParameter
        sParameter(0) = New SqlParameter("@DBID", SqlDbType.Int)
        sParameter(0).Value = Utility.CurrentDBID
        sParameter(1) = New SqlParameter("@WorkflowName", SqlDbType.NVarChar)
        sParameter(1).Value = Name
        sParameter(2) = New SqlParameter("@WorkflowInfo_id", SqlDbType.Int)
        sParameter(2).Value = WorkflowInfo.Id
        sParameter(3) = New SqlParameter("@Obj_id", SqlDbType.Int)
        sParameter(3).Value = ObjId
        sParameter(4) = New SqlParameter("@Start_DateTime", SqlDbType.DateTime)
        sParameter(4).Value = DateTime.Now
        sParameter(5) = New SqlParameter("@Escalation_Minutes", SqlDbType.Int)
        sParameter(5).Value = EscalationMinutes
        sParameter(6) = New SqlParameter("@Status", SqlDbType.Int)
        sParameter(6).Value = 0

        Try
            SqlHelper.ExecuteNonQuery(ConnStringCUStats, CommandType.StoredProcedure, "udsp_Insert_WFMon_WorkflowState", sParameter)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Counts per-object task rows from every obj_workflow assignment of this object, not only the
    ''' loaded one, whose step uses the task named GeneratePDF.
    ''' </summary>
    Public Function HasGeneratePdfTask() As Boolean
        Dim sql As String = "SELECT COUNT(*) FROM " &
                            "OBJ_WORKFLOW_task " &
                            "INNER JOIN OBJ_WORKFLOW " &
                                "ON OBJ_WORKFLOW.obj_workflow_id = OBJ_WORKFLOW_task.obj_workflow_id " &
                                    vbTab & "AND OBJ_WORKFLOW.obj_id = @obj_id " &
                            "INNER JOIN workflow_task " &
                                vbTab & "ON workflow_task.workflow_task_id = OBJ_WORKFLOW_task.workflow_task_id " &
                            "INNER JOIN TASK " &
                                vbTab & "ON workflow_task.task_id = task.task_id " &
                            "WHERE task.taskname = 'GeneratePDF'"

        Dim p(0) As SqlParameter
        p(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        p(0).Value = ObjId

        Dim cnt As Integer = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sql, p)

        Return cnt > 0
    End Function

    ''' <summary>
    ''' Reads the running column of the given info record; a missing row or any query error leaves
    ''' the result False.
    ''' </summary>
    Public Function CheckWorkflowInfoIsRunning(ByVal workflowInfoId As Integer) As Boolean
        Dim running As Boolean = False

        Dim sParameter(1) As SqlParameter
        sParameter(0) = New SqlParameter("@WorkflowInfoId", SqlDbType.Int)
        sParameter(0).Value = workflowInfoId

        Try
            running = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, "SELECT running FROM dbo.WORKFLOWINFO WHERE workflowInfo_id = @WorkflowInfoId", sParameter)
        Catch ex As Exception
        End Try

        Return running
    End Function


End Class
