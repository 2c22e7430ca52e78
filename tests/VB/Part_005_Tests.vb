Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate

''' <summary>
''' 005: the workflow engine runs an object's workflow as 013's Scheduler.aspx?hourly=1 starts it
''' (WorkflowAdmin.HourlyWorkflows, then Execute) and as an object event starts it
''' (Obj.Events("Save").Workflow.Start), against the database of the started stand-in (CU_DSN).
''' </summary>
Public Class Part_005_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    ''' <summary>
    ''' A page with caption "Before" whose hourly workflow has the steps Start, a second step of
    ''' task kind setCaptionTask (its data asks for the caption "After") and End, waiting at Start.
    ''' </summary>
    Private Shared Function MakePageWithWorkflow(setCaptionTask As Integer, ByRef objWorkflowId As Integer) As Integer
        Dim objId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('wf', 3, 'Before')")
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 0, 0, 'Before')", New SqlParameter("@o", objId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @o, 1, 1)", New SqlParameter("@o", objId))
        Dim wfId = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES (@n, 1, 1)", New SqlParameter("@n", "Caption" & Guid.NewGuid().ToString("N")))
        Dim wf As New SqlParameter("@w", wfId)
        Dim endStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", wf)
        Dim captionStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, @t, 2, 'Caption', @n)",
                                New SqlParameter("@w", wfId), New SqlParameter("@t", setCaptionTask), New SqlParameter("@n", endStep))
        Dim startStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)",
                              New SqlParameter("@w", wfId), New SqlParameter("@n", captionStep))
        objWorkflowId = NewId("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                              New SqlParameter("@o", objId), New SqlParameter("@w", wfId), New SqlParameter("@s", startStep))
        Scalar("INSERT INTO OBJ_WORKFLOW_TASK (obj_workflow_id, workflow_task_id, data) VALUES (@ow, @s, '<task><Caption>After</Caption></task>')",
               New SqlParameter("@ow", objWorkflowId), New SqlParameter("@s", captionStep))
        Return objId
    End Function

    Private Shared Function NewTaskKind(name As String, processName As String) As Integer
        Dim id = CInt(Scalar("SELECT MAX(task_id) + 1 FROM TASK"))
        Scalar("INSERT INTO TASK (task_id, taskname, processname) VALUES (@id, @n, @p)",
               New SqlParameter("@id", id), New SqlParameter("@n", name), New SqlParameter("@p", If(processName, CObj(DBNull.Value))))
        Return id
    End Function

    ''' <summary>What Scheduler.aspx?hourly=1 does for the object's workflow.</summary>
    Private Shared Sub RunHourlyScheduler(objId As Integer)
        Dim adm As New WorkflowAdmin
        Dim found As Boolean = False
        For Each wf As Workflow In adm.HourlyWorkflows
            If wf.ObjId = objId Then
                wf.Execute()
                found = True
            End If
        Next
        Assert.True(found, "the scheduler did not list the object's workflow")
    End Sub

    Private Shared Function RunLog(objId As Integer) As String
        Return Convert.ToString(Scalar("SELECT group_concat(d.info, '|') FROM WORKFLOWINFO i INNER JOIN WORKFLOWINFO_DETAIL d ON d.fk_workflowInfo_id = i.workflowInfo_id WHERE i.obj_id = @o", New SqlParameter("@o", objId)))
    End Function

    <Fact>
    Public Sub Scheduler_runs_Start_SetCaption_End_and_logs_the_run()
        Dim objWorkflowId As Integer
        Dim objId = MakePageWithWorkflow(17, objWorkflowId)

        RunHourlyScheduler(objId)

        Assert.Equal("After", Caption(objId))
        Assert.Equal("After", New Obj(objId).Caption)
        Dim log = RunLog(objId)
        Assert.Contains("Start SetCaption", log)
        Assert.Contains("End SetCaption", log)
        Assert.Contains("Stop Workflow " & objWorkflowId, log)
        Assert.False(CBool(Scalar("SELECT running FROM WORKFLOWINFO WHERE obj_id = @o", New SqlParameter("@o", objId))))
        ' End has no next step: the workflow waits for its next start and is no longer due.
        Assert.Equal(0L, CLng(Scalar("SELECT nexttaskid FROM OBJ_WORKFLOW WHERE obj_workflow_id = @ow", New SqlParameter("@ow", objWorkflowId))))
        Assert.True(CBool(Scalar("SELECT Executable FROM OBJ_WORKFLOW WHERE obj_workflow_id = @ow", New SqlParameter("@ow", objWorkflowId))))
    End Sub

    <Fact>
    Public Sub Save_event_starts_the_objects_workflow_from_its_Start_step()
        Dim objWorkflowId As Integer
        Dim objId = MakePageWithWorkflow(17, objWorkflowId)

        Dim page As New Obj(objId)
        page.Events("Save").Workflow.Start()

        Assert.Equal("After", Caption(objId))
    End Sub

    ''' <summary>Task.loadProcess: "file.dll;Type" loads the type from the file beside the running assembly.</summary>
    <Fact>
    Public Sub Task_registered_as_assembly_file_and_type_runs()
        Dim objWorkflowId As Integer
        Dim objId = MakePageWithWorkflow(NewTaskKind("CaptionFromFile", "RenmenexContentUpdate.dll;Renmenex.ContentUpdate.SetCaption"), objWorkflowId)

        RunHourlyScheduler(objId)

        Assert.Equal("After", Caption(objId))
    End Sub

    ''' <summary>
    ''' A named type that cannot be found aborts the run: nexttaskid is reset and the workflow is
    ''' executable again, the caption stays. A task name with no class and no process name runs as
    ''' an empty step.
    ''' </summary>
    <Fact>
    Public Sub Task_class_that_cannot_be_found()
        Dim objWorkflowId As Integer
        Dim objId = MakePageWithWorkflow(NewTaskKind("Missing", "Renmenex.ContentUpdate.NoSuchTask"), objWorkflowId)

        RunHourlyScheduler(objId)

        Assert.Equal("Before", Caption(objId))
        Assert.Contains("Abort Workflow " & objWorkflowId, RunLog(objId))
        Assert.Equal(0L, CLng(Scalar("SELECT nexttaskid FROM OBJ_WORKFLOW WHERE obj_workflow_id = @ow", New SqlParameter("@ow", objWorkflowId))))
        Assert.True(CBool(Scalar("SELECT Executable FROM OBJ_WORKFLOW WHERE obj_workflow_id = @ow", New SqlParameter("@ow", objWorkflowId))))

        Dim other = MakePageWithWorkflow(NewTaskKind("NoSuchKind", Nothing), objWorkflowId)
        RunHourlyScheduler(other)
        Assert.Equal("Before", Caption(other))
        Assert.Contains("End NoSuchKind", RunLog(other))
    End Sub

End Class
