' Reads and creates workflow admin data in SQL Server through SqlHelper. Tasks and Workflows are
' loaded lazily: the collection is created on the first get and filled by a private loader that
' writes straight into the backing field. Due workflow instances come from one loader, which has
' three query variants and always fills mvarActiveWorkflows. ActiveWorkflows caches that result.
' HourlyWorkflows and MinuteWorkflows borrow the field for one query each and then put the cached
' value back. NewWorkflow is shared; it inserts a row, giving a numeric suffix to a name that is
' already used, and loads the new workflow.
Imports System
Imports Renmenex.ContentUpdate.CUDatabase
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class WorkflowAdmin


    Private mstrName As String
    Private mintId As Int32

    ''' <summary>
    ''' Nothing means "not loaded yet". A setter replaces the cache, and the getter then skips
    ''' loading.
    ''' </summary>
    Private mvarTasks As Tasks
    Private mvarWorkflows As Workflows
    Private mvarActiveWorkflows As Workflows
    '-----------------------------------------------------------------------------
    'Admin
    'Purpose : Represents the admin class
    '-----------------------------------------------------------------------------

    Public Sub New()
    End Sub

    Public Property Tasks() As Tasks
        Get
            ' The collection has to exist before loadTasks runs, because loadTasks adds to
            ' mvarTasks directly.
            If mvarTasks Is Nothing Then
                mvarTasks = New Tasks()
                loadTasks()
            End If
            Tasks = mvarTasks
        End Get
        Set(ByVal Value As Tasks)
            mvarTasks = Value
        End Set
    End Property


    Public Property Workflows() As Workflows
        Get
            ' As with Tasks, loadWorkflows fills mvarWorkflows, so the field is created first.
            If mvarWorkflows Is Nothing Then
                mvarWorkflows = New Workflows()
                loadWorkflows()
            End If
            Workflows = mvarWorkflows
        End Get
        Set(ByVal Value As Workflows)
            mvarWorkflows = Value
        End Set
    End Property

    ' returns active normal workflows
    Public ReadOnly Property ActiveWorkflows() As Workflows
        Get
            ' This cache shares its field with HourlyWorkflows and MinuteWorkflows, which put
            ' back its previous value after they load.
            If mvarActiveWorkflows Is Nothing Then
                ' The default variant of the query is loaded only once and kept for later reads.
                mvarActiveWorkflows = New Workflows()
                loadActiveWorkflows()
            End If
            ActiveWorkflows = mvarActiveWorkflows
        End Get
    End Property

    ' returns active hourly workflows
    Public ReadOnly Property HourlyWorkflows() As Workflows
        Get
            ' Always queries again on every read; the shared field is put back afterwards.
            Dim saved As Workflows = mvarActiveWorkflows
            ' loadActiveWorkflows can write only into mvarActiveWorkflows, so a fresh collection
            ' is swapped in. Finally restores the saved cache even if the query throws. The return
            ' value is taken before Finally runs, so the caller gets the hourly result.
            mvarActiveWorkflows = New Workflows()
            Try
                loadActiveWorkflows(1)
                Return mvarActiveWorkflows
            Finally
                mvarActiveWorkflows = saved
            End Try
        End Get
    End Property
    ' returns active minutely workflows
    Public ReadOnly Property MinuteWorkflows() As Workflows
        Get
            ' Same swap as HourlyWorkflows, with variant 2.
            Dim saved As Workflows = mvarActiveWorkflows
            mvarActiveWorkflows = New Workflows()
            Try
                loadActiveWorkflows(2)
                Return mvarActiveWorkflows
            Finally
                mvarActiveWorkflows = saved
            End Try
        End Get
    End Property


    ''' <summary>
    ''' If rows with a matching name exist, their count is appended, e.g. a count of 2 turns "Name"
    ''' into "Name2".
    ''' </summary>
    Public Shared Function NewWorkflow(ByVal workflowName As String) As Workflow
        Dim sql As String
        Dim workFlow As New Workflow

        ' Nothing is rejected before any database call.
        If workflowName Is Nothing Then
            Throw New ArgumentNullException("workflowName")
        End If
        ' first check if workflow exists
        sql = " Select Count(*) as anz FROM workflow WHERE name =  @name "

        ' Only exact name matches are counted: with two existing "Review" rows the name becomes
        ' "Review2". The suffixed name is not counted again.
        Dim n As Int32 = CInt(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql, New SqlParameter("@name", workflowName)))
        If n > 0 Then workflowName = workflowName + n.ToString()

        ' The insert and the identity select run as one batch. The select returns one row per
        ' workflow row, and only the first is read.
        sql = " Insert into workflow (Name) VALUES (@name) ; Select @@identity as id From workflow "
        Dim rdr As SqlDataReader
        rdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, New SqlParameter("@name", workflowName))
        Try
            ' If no row comes back, the Workflow is returned with its default Id and is not
            ' loaded.
            If rdr.Read Then
                workFlow.Id = CType(rdr("id"), Int32)
                workFlow.Load()
            End If
        Finally
            ' close the connection
            rdr.Close()
        End Try
        Return workFlow

    End Function

#Region "load various objects for display or admin"

    Private Sub loadTasks()
        Dim rdr As SqlDataReader
        Dim wTask As Task, sql As String

        ' Only active tasks are read, in task_id order. Each Task then loads its own data by Id
        ' while the reader is still open.
        sql = " SELECT task_id, taskname FROM task Where active = 1 Order by task_id "

        rdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)
        While rdr.Read
            wTask = New Task
            wTask.Id = CInt(rdr("task_id"))
            wTask.Load()
            mvarTasks.Add(wTask)
        End While
        ' close the connection
        rdr.Close()
        rdr.Dispose()
    End Sub

    Private Sub loadWorkflows()
        Dim rdr As SqlDataReader
        Dim sql As String

        sql = " SELECT workflow_id, name FROM workflow where active = 1 Order by workflow_id "

        rdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)
        While rdr.Read
            ' Only active workflows are read, in workflow_id order, and each is added with its
            ' name and id.
            mvarWorkflows.Add(rdr("name").ToString, CType(rdr("workflow_id"), Int32))
        End While
        ' close the connection
        rdr.Close()
    End Sub

    ''' <summary>
    ''' Every variant selects instances that are executable, have a next task greater than 0 and are
    ''' due, and whose obj_id has no running WORKFLOWINFO row. Results are ordered by obj_id
    ''' descending. A missing task row or planned date counts as already due through ISNULL(...,0).
    ''' </summary>
    Private Sub loadActiveWorkflows(Optional ByVal Hourly As Short = 0)
        Dim rdr As SqlDataReader
        Dim tmpInt As Int32, sql As String

        If Hourly = 1 Then
            ' Only variant 1 joins the workflow table, so that it can require workflow.Hourly = 1.
            ' It also has no DISTINCT.
            sql = "SELECT obj_workflow.workflow_id, obj_workflow.obj_id, obj_workflow.language_id, event_id " & _
                  "FROM obj_workflow INNER JOIN workflow ON obj_workflow.workflow_id = workflow.workflow_id LEFT OUTER JOIN " & _
                  "OBJ_WORKFLOW_TASK ON OBJ_WORKFLOW.nexttaskid = OBJ_WORKFLOW_TASK.workflow_task_id AND " & _
                  "OBJ_WORKFLOW.obj_workflow_id = OBJ_WORKFLOW_TASK.obj_workflow_id " & _
                  "Where (isNULL(obj_workflow.Executable,0)=1) AND (obj_workflow.nexttaskid > 0) And (workflow.Hourly = 1) AND (isNULL(obj_workflow_task.plannedDate,0) <= GETDATE()) " & _
                  "AND NOT EXISTS (SELECT top 1 running FROM WORKFLOWINFO WHERE obj_id = OBJ_WORKFLOW.obj_id AND ISNULL(WORKFLOWINFO.running,0)=1 ) ORDER BY obj_id DESC"
        ElseIf Hourly = 2 Then
            ' Variant 2 and the default variant send the same SQL text.
            sql = "SELECT DISTINCT workflow_id, obj_id, language_id, event_id " & _
                  "FROM obj_workflow left outer join obj_workflow_task ON obj_workflow.nexttaskid = obj_workflow_task.workflow_task_id and obj_workflow.obj_workflow_id = obj_workflow_task.obj_workflow_id " & _
                  "WHERE (isNULL(obj_workflow.Executable,0)=1) AND" & vbTab & "nexttaskid > 0 " & _
                  "and ISNULL(OBJ_WORKFLOW_TASK.plannedDate, 0) <= getdate() " & _
                  "AND NOT EXISTS (SELECT top 1 running FROM WORKFLOWINFO WHERE obj_id = OBJ_WORKFLOW.obj_id AND ISNULL(WORKFLOWINFO.running,0)=1 ) Order by Obj_id DESC"
        Else
            sql = "SELECT DISTINCT workflow_id, obj_id, language_id, event_id " & _
                  "FROM obj_workflow left outer join obj_workflow_task ON obj_workflow.nexttaskid = obj_workflow_task.workflow_task_id and obj_workflow.obj_workflow_id = obj_workflow_task.obj_workflow_id " & _
                  "WHERE (isNULL(obj_workflow.Executable,0)=1) AND" & vbTab & "nexttaskid > 0 " & _
                  "and ISNULL(OBJ_WORKFLOW_TASK.plannedDate, 0) <= getdate() " & _
                  "AND NOT EXISTS (SELECT top 1 running FROM WORKFLOWINFO WHERE obj_id = OBJ_WORKFLOW.obj_id AND ISNULL(WORKFLOWINFO.running,0)=1 ) Order by Obj_id DESC"
        End If

        rdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)
        While rdr.Read
            ' tmpInt starts at 0 on each call, so keys run "wf0", "wf1" and so on in row order.
            ' Each row's workflow id is also written to the event log.
            mvarActiveWorkflows.Add("wf" & tmpInt, CType(rdr("workflow_id"), Int32), CType(rdr("obj_id"), Int32), CType(rdr("language_id"), Int32), CType(rdr("event_id"), Int32))
            Utility.WriteEventLog("ID = " & CType(rdr("workflow_id"), Int32))
            tmpInt = tmpInt + 1
        End While
        ' close the connection
        rdr.Close()
    End Sub

#End Region


End Class
