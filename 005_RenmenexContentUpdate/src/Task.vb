' Loads one workflow step's definition and its per-object state from SQL Server, and writes every
' property change straight back to the database. Load fills the fields in stages: it reads the
' task table by task id, then gets the workflow task and object from an obj_workflow_task id (or
' finds or creates that row), then reads the workflow_task/task join, then the per-object
' obj_workflow_task row, and for some task names the extra parameters. Definition-level setters
' update workflow_task by mWorkflowTaskId. Per-object setters update obj_workflow_task by
' mObjWorkflowTaskId, and insert a row when none matches, so the ids must be set and Load called
' before any setter runs. Process lazily builds a ProcessBase, chosen from the process name or the
' task name, that points back to this task and its Workflow. Done and PlannedDate apply extra
' newsletter rules while the NewsletterStartControl setting is true.
Imports Renmenex.Labelling
Imports System.Data.SqlClient
Imports System.Text
Imports System.Globalization
Imports Microsoft.ApplicationBlocks.Data

Public Class Task

    Private mName As String
    Private mTaskId As Integer
    Private mWorkflowId As Integer
    Private mObjId As Integer ' Message ID
    Private mLanguageId As Integer
    Private mWorkflowTaskId As Integer
    Private mParam1Caption As String
    Private mParam2Caption As String
    Private mParam3Caption As String
    Private mParam4Caption As String
    Private mParam5Caption As String
    Private mParam6Caption As String
    Private mParam7Caption As String

    Private mCaption As String
    Private mSymbol As String
    Private mUrl As String
    Private mAutoSchedule As Boolean
    Private mManualSchedule As Boolean
    Private mCheckBox As Boolean
    Private mParam1Value As String
    Private mParam2Value As String
    Private mParam3Value As String
    Private mParam4Value As String
    Private mParam5Value As String
    Private mParam6Value As String
    Private mParam7Value As String
    ''' <summary>
    ''' Holds a workflow_task id, not a date: saveDate finds its dependents by matching their
    ''' BaseDate column to its own workflow task id.
    ''' </summary>
    Private mBasedate As Integer
    Private mAddDays As Integer

    Private mObjWorkflowId As Integer
    Private mObjWorkflowTaskId As Integer
    ''' <summary>
    ''' Kept as text. saveDate converts it on the server with style 104, so it is expected as
    ''' day.month.year separated by dots.
    ''' </summary>
    Private mPlannedDate As String
    ''' <summary>
    ''' After Load, a NULL done column becomes the default Date value, because the Date ValueCheck
    ''' overload maps DBNull to CDate(Nothing).
    ''' </summary>
    Private mDone As Date
    Private mChecked As Boolean
    Private mSelected As String
    Private mProcessName As String

    Private mConnector0 As Integer
    Private mConnector1 As Integer
    ''' <summary>
    ''' Layout positions default to "0", and Load resets them to "0" again whenever the stored
    ''' position is empty.
    ''' </summary>
    Private mTop As String = "0"
    Private mLeft As String = "0"
    Private mData As String
    Private mResult As String

    ''' <summary>
    ''' Cached result of loadProcess. Load clears it so the next Process access rebuilds it from the
    ''' freshly loaded process name.
    ''' </summary>
    Private mProcess As ProcessBase
    Private mWorkflow As Workflow
    ''' <summary>
    ''' A single TaskXmlData instance that the default Item property reuses for every element name.
    ''' </summary>
    Private mTaskXmlData As TaskXmlData
    Private mStepNr As Integer

    ''' <summary>
    ''' Check if current task is a newsletter delivery task
    ''' </summary>
    Public ReadOnly Property IsNewsletterDeliveryTask() As Boolean
        Get
            ' mTaskId is overwritten by Load from the workflow_task join. An object created with
            ' only WorkflowTaskId set therefore reports False here until Load has run.
            If mTaskId = 23 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Check if current task is an archive task
    ''' </summary>
    Public ReadOnly Property IsArchiveTask() As Boolean
        Get
            ' The process name is matched case-insensitively as a substring, so the text can sit
            ' anywhere, for example after an assembly file and a semicolon. A Nothing or empty
            ' process name gives False.
            If (Not String.IsNullOrEmpty(mProcessName) AndAlso mProcessName.IndexOf("Renmenex.ContentUpdate.Archive", StringComparison.OrdinalIgnoreCase) >= 0) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Task ID
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return mTaskId
        End Get
        Set(ByVal value As Integer)
            mTaskId = value
        End Set
    End Property

    ''' <summary>
    ''' Property sets or gets the Name of the task.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    ''' <summary>
    ''' Property sets or gets the caption of the task.
    ''' </summary>
    Public Property Caption() As String
        Get
            ' In VB, Nothing compares equal to "", so a caption that was never loaded also falls
            ' back to the task name.
            If mCaption <> "" Then
                Return mCaption
            Else
                Return mName
            End If
        End Get
        Set(ByVal value As String)
            mCaption = value
            ' The setter updates workflow_task.caption at once. While mWorkflowTaskId is 0 the
            ' UPDATE matches no row, and only the in-memory value changes.
            saveValue(mCaption, "caption")
        End Set
    End Property

    Public Property ObjWorkflowTaskId() As Integer
        Get
            ' The id is resolved lazily. getObjWorkflowTaskId returns 0 unless both ObjWorkflowId
            ' and WorkflowTaskId are positive, and a 0 result is not cached, so the next read
            ' tries again.
            If mObjWorkflowTaskId = 0 Then
                mObjWorkflowTaskId = getObjWorkflowTaskId()
            End If
            Return mObjWorkflowTaskId
        End Get
        Set(ByVal value As Integer)
            mObjWorkflowTaskId = value
        End Set
    End Property

    Public Property WorkflowTaskId() As Integer
        Get
            Return mWorkflowTaskId
        End Get
        Set(ByVal value As Integer)
            mWorkflowTaskId = value
        End Set
    End Property

    Public Property ObjWorkflowId() As Integer
        Get
            Return mObjWorkflowId
        End Get
        Set(ByVal value As Integer)
            mObjWorkflowId = value
        End Set
    End Property

    Public Property ObjId() As Integer
        Get
            Return mObjId
        End Get
        Set(ByVal value As Integer)
            mObjId = value
        End Set
    End Property

    Public Property LanguageId() As Integer
        Get
            Return mLanguageId
        End Get
        Set(ByVal value As Integer)
            mLanguageId = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the symbol of the task
    ''' </summary>
    Public ReadOnly Property Symbol() As String
        Get
            Return mSymbol
        End Get
    End Property

    ''' <summary>
    ''' Gets the Caption1 of the task
    ''' </summary>
    Public ReadOnly Property Caption1() As String
        Get
            ' Captions 1 and 2 come from Load through the caption overload of ValueCheck, so a
            ' numeric stored caption has already been replaced by its label text.
            Return mParam1Caption
        End Get
    End Property

    ''' <summary>
    ''' Gets the Caption2 of the task
    ''' </summary>
    Public ReadOnly Property Caption2() As String
        Get
            Return mParam2Caption
        End Get
    End Property

    Public ReadOnly Property Caption3() As String
        Get
            Return mParam3Caption
        End Get
    End Property

    Public ReadOnly Property Caption4() As String
        Get
            Return mParam4Caption
        End Get
    End Property

    Public ReadOnly Property Caption5() As String
        Get
            Return mParam5Caption
        End Get
    End Property

    Public ReadOnly Property Caption6() As String
        Get
            Return mParam6Caption
        End Get
    End Property

    Public ReadOnly Property Caption7() As String
        Get
            Return mParam7Caption
        End Get
    End Property

    ''' <summary>
    ''' Sets or gets the Url of the task
    ''' </summary>
    Public ReadOnly Property File() As String
        Get
            ' Returns the url column of the task row, read in both the task-only and the
            ' workflow_task queries of Load.
            Return mUrl
        End Get
    End Property

    ''' <summary>
    '''  Sets or gets the Name of the refering to the Process class 
    ''' </summary>
    Public ReadOnly Property ProcessName() As String
        Get
            Return mProcessName
        End Get
    End Property


    ''' <summary>
    ''' Sets or gets the value of the Parameter1, which may have differ meaning, depending 
    ''' on the type of the task
    ''' </summary>
    Public Property Value1() As String
        Get
            Return mParam1Value
        End Get
        Set(ByVal value As String)
            mParam1Value = value
            ' Parameter values live in workflow_task, not obj_workflow_task. Setting one changes
            ' it for every object that runs this workflow step.
            saveValue(mParam1Value, "param1value")
        End Set
    End Property

    ''' <summary>
    '''  Sets or gets the value of the Parameter2, which may have differ meaning, depending 
    ''' on the type of the task
    ''' </summary>
    Public Property Value2() As String
        Get
            Return mParam2Value
        End Get
        Set(ByVal value As String)
            mParam2Value = value
            saveValue(mParam2Value, "param2value")
        End Set
    End Property

    Public Property Value3() As String
        Get
            Return mParam3Value
        End Get
        Set(ByVal value As String)
            mParam3Value = value
            saveValue(mParam3Value, "param3value")
        End Set
    End Property

    Public Property Value4() As String
        Get
            Return mParam4Value
        End Get
        Set(ByVal value As String)
            mParam4Value = value
            saveValue(mParam4Value, "param4value")
        End Set
    End Property

    Public Property Value5() As String
        Get
            Return mParam5Value
        End Get
        Set(ByVal value As String)
            mParam5Value = value
            saveValue(mParam5Value, "param5value")
        End Set
    End Property

    Public Property Value6() As String
        Get
            Return mParam6Value
        End Get
        Set(ByVal value As String)
            mParam6Value = value
            saveValue(mParam6Value, "param6value")
        End Set
    End Property

    Public Property Value7() As String
        Get
            Return mParam7Value
        End Get
        Set(ByVal value As String)
            mParam7Value = value
            saveValue(mParam7Value, "param7value")
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the base date of the task. It contains the ID of the task from which the schedule
    ''' should be generated.
    ''' </summary>
    Public Property BaseDate() As Integer
        Get
            Return mBasedate
        End Get
        Set(ByVal value As Integer)
            mBasedate = value
            ' Stored as a bare integer, so whatever id is set here is what saveDate later compares
            ' against other tasks' workflow task ids.
            saveInt(mBasedate, "basedate")
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the days which should be added to the basedate in order to calculate 
    ''' the schedule date.
    ''' </summary>
    Public Property AddDays() As Integer
        Get
            Return mAddDays
        End Get
        Set(ByVal value As Integer)
            mAddDays = value
            saveInt(mAddDays, "adddays")
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets a falag to indicate if the task is automatically scheduled.
    ''' </summary>
    Public Property AutoSchedule() As Boolean
        Get
            Return mAutoSchedule
        End Get
        Set(ByVal value As Boolean)
            mAutoSchedule = value
            ' saveBool writes 1 or 0 into the column named here.
            saveBool(mAutoSchedule, "autoschedule")
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets a flag to indicate if the task is manually scheduled.
    ''' </summary>
    Public Property ManualSchedule() As Boolean
        Get
            Return mManualSchedule
        End Get
        Set(ByVal value As Boolean)
            mManualSchedule = value
            saveBool(mManualSchedule, "manualschedule")
        End Set
    End Property

    Public Property CheckBox() As Boolean
        Get
            Return mCheckBox
        End Get
        Set(ByVal value As Boolean)
            mCheckBox = value
            ' The column name is passed with capitals. Load reads the same column in lower case,
            ' which only works while the database compares column names case-insensitively.
            saveBool(mCheckBox, "CheckBox")
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the value of the planned date of a milestone
    ''' </summary>
    Public Property PlannedDate() As String
        Get
            Return mPlannedDate
        End Get
        Set(ByVal value As String)
            ' The in-memory value changes in every case, even when the branch below decides not to
            ' persist it.
            mPlannedDate = value


            ' With the newsletter setting on, a step that shows a checkbox which is not ticked
            ' keeps its stored date, and only a debug message is written. Otherwise the date is
            ' saved, and saveHistory then resets done and history columns for the newsletter flow.
            If UtilCommon.IsSettingTrue("NewsletterStartControl") Then
                If CheckBox AndAlso Not Checked Then
                    mWorkflow.WorkflowInfo.WriteMessageDebug("No plannedDate update")
                Else
                    saveDate(mPlannedDate)
                    saveHistory()
                End If
            Else

                ' Without the setting, the date is saved and its dependents are rescheduled, but
                ' no history bookkeeping runs.
                saveDate(mPlannedDate)

            End If
        End Set
    End Property
    ''' <summary>
    '''   The date when the tast has been completed. If the date is 01.01.1900, the task is not yet completed.
    ''' </summary>
    Public ReadOnly Property DoneDate() As Date
        Get
            ' Set by Load from obj_workflow_task.done, and by saveDone to the local time after it
            ' marks the step done.
            Return mDone
        End Get
    End Property

    ''' <summary>
    ''' Property contains the result of the workflow step. It is saved automatically only when the task is set to 
    ''' Done. 
    ''' It is usually a filename produced by the activitiy.
    ''' </summary>
    Public Property Result() As String
        Get
            Return mResult
        End Get
        Set(ByVal value As String)
            mResult = value
            ' saveObjData writes the result to obj_workflow_task on every set. It inserts a row
            ' when none exists for mObjWorkflowTaskId.
            saveObjData("result", mResult)
        End Set
    End Property

    ''' <summary>
    ''' Property contains some helper data which is not part of the XmlData
    ''' </summary>
    Public Property Data() As String
        Get
            Return mData
        End Get
        Set(ByVal value As String)
            mData = value
            ' Saved the same way as Result, into the data column of obj_workflow_task.
            saveObjData("data", mData)
        End Set
    End Property

    ''' <summary>
    ''' Every element name returns the same TaskXmlData object after GetElement is called with that
    ''' name. A reference kept from an earlier call is the same object a later call works on.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal elementName As String) As TaskXmlData
        Get
            If mTaskXmlData Is Nothing Then
                mTaskXmlData = New TaskXmlData(Me)
            End If
            mTaskXmlData.GetElement(elementName)
            Return mTaskXmlData
        End Get
    End Property

    ''' <summary>
    ''' The number (ID) of the top left connector with which the next task is connected
    ''' </summary>
    Public Property Connector0() As Integer
        Get
            Return mConnector0
        End Get
        Set(ByVal value As Integer)
            mConnector0 = value
            ' The connector ids are stored on workflow_task, so they describe the workflow graph
            ' shared by all objects.
            saveInt(mConnector0, "connector0")
        End Set
    End Property

    ''' <summary>
    ''' The number (ID) of the top right connector with which the next task is connected
    ''' </summary>
    Public Property Connector1() As Integer
        Get
            Return mConnector1
        End Get
        Set(ByVal value As Integer)
            mConnector1 = value
            saveInt(mConnector1, "connector1")
        End Set
    End Property

    Public ReadOnly Property StepNumber() As Integer
        Get
            Return mStepNr
        End Get
    End Property

    ''' <summary>
    ''' Sets or gets the flag which indicates that the milestone is completed. The data is stored in the workflow table.
    ''' </summary>
    Public Property Checked() As Boolean
        Get
            Return mChecked
        End Get
        Set(ByVal value As Boolean)
            mChecked = value
            ' Stored per object in obj_workflow_task.checked through an update-or-insert.
            ' PlannedDate, Done and saveHistory read it to decide whether a checkbox step may
            ' proceed.
            saveChecked(mChecked)
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the 'done' indication
    ''' </summary>
    Public Property Selected() As String
        Get
            Return mSelected
        End Get
        Set(ByVal value As String)
            mSelected = value
            ' Stored as text per object through the same update-or-insert pattern as Checked.
            saveSelected(mSelected)
        End Set
    End Property

    Public Property Workflow() As Workflow
        Get
            Return mWorkflow
        End Get
        Set(ByVal wf As Workflow)
            ' Must be set before PlannedDate, Done or Process are used. Those write their messages
            ' through mWorkflow.WorkflowInfo, saveDate hands it on to dependent tasks, and
            ' loadProcess copies it into the new process only once.
            mWorkflow = wf
        End Set
    End Property

    Public Property Top() As String
        Get
            Return mTop
        End Get
        Set(ByVal value As String)
            mTop = value
            ' Stored as text in workflow_task.toppos, with no check that it is numeric.
            saveValue(mTop, "toppos")
        End Set
    End Property

    Public Property Left() As String
        Get
            Return mLeft
        End Get
        Set(ByVal value As String)
            mLeft = value
            saveValue(mLeft, "leftpos")
        End Set
    End Property

    ''' <summary>
    ''' Multiuse object to execute the real tasks 
    ''' </summary>
    Public ReadOnly Property Process() As ProcessBase
        Get
            ' Built on first access and then reused until Load clears it.
            If mProcess Is Nothing Then mProcess = loadProcess()
            Return mProcess
        End Get
    End Property

    ''' <summary>
    ''' Loads the task information from the database
    ''' </summary>
    Public Sub Load()
        ' Load resets the text and connector fields first, so values from a previous load do not
        ' linger when a query finds no row. Fields not reset here, such as mData, mDone, mChecked,
        ' mLanguageId, mBasedate and mAddDays, keep their earlier values when the per-object or
        ' workflow queries return nothing.
        Dim sql As String = String.Empty
        Dim cmd As SqlCommand
        Dim connectionString As String

        mProcess = Nothing

        mPlannedDate = ""
        mSelected = ""
        mParam1Caption = ""
        mParam2Caption = ""
        mParam3Caption = ""
        mParam4Caption = ""
        mParam5Caption = ""
        mParam6Caption = ""
        mParam7Caption = ""

        mParam1Value = ""
        mParam2Value = ""
        mParam3Value = ""
        mParam4Value = ""
        mParam5Value = ""
        mParam6Value = ""
        mParam7Value = ""

        mCaption = ""
        mProcessName = ""
        mConnector0 = 0
        mConnector1 = 0

        mResult = ""

        mStepNr = 0

        ' The connection string is tagged with an application name for these three query stages.
        ' The save helpers and LoadExtendedFields use the plain Utility.ConnString instead.
        connectionString = UtilCommon.AddApplicationNameToConnString(Utility.ConnString, "Task.Load")

        ' Stage one runs only when a task id is already known. It reads the bare task definition,
        ' which stage three overwrites whenever a workflow task is found.
        If mTaskId > 0 Then
            sql = "SELECT task_id, taskname, param1caption, param2caption, url, symbol, "
            sql = sql + "processname FROM  task where task_id =" & mTaskId

            Using objConn = New SqlConnection(connectionString)
                cmd = New SqlCommand(sql, objConn)
                objConn.Open()

                Using reader = cmd.ExecuteReader
                    If reader.Read And UtilCommon.IsExistedColumn(reader, "taskname") Then
                        ValueCheck(mName, reader("taskname"))
                        ' The True flag makes numeric captions load as label fields in the UI
                        ' language instead of being used as raw text.
                        ValueCheck(mParam1Caption, reader("param1caption"), True)
                        ValueCheck(mParam2Caption, reader("param2caption"), True)
                        ValueCheck(mSymbol, reader("symbol"))
                        ValueCheck(mUrl, reader("url"))
                        ValueCheck(mProcessName, reader("processname"))
                    End If
                End Using
            End Using

        End If

        ' Stage two: a known obj_workflow_task id determines the workflow task and the object id.
        ' Without one, the code tries to look up or create that row from ObjWorkflowId and
        ' WorkflowTaskId.
        If mObjWorkflowTaskId > 0 Then

            sql = "SELECT OBJ_WORKFLOW_TASK.workflow_task_id, OBJ_WORKFLOW.obj_id FROM OBJ_WORKFLOW_TASK INNER JOIN OBJ_WORKFLOW ON OBJ_WORKFLOW_TASK.obj_workflow_id = OBJ_WORKFLOW.obj_workflow_id "
            sql = sql + "WHERE OBJ_WORKFLOW_TASK.obj_workflow_task_id = " & mObjWorkflowTaskId


            Using objConn = New SqlConnection(connectionString)
                cmd = New SqlCommand(sql, objConn)
                objConn.Open()

                Using reader = cmd.ExecuteReader
                    If reader.Read And UtilCommon.IsExistedColumn(reader, "workflow_task_id") Then
                        mObjId = reader("obj_id")
                        mWorkflowTaskId = reader("workflow_task_id")
                    End If
                End Using
            End Using


        Else
            ' getObjWorkflowTaskId can INSERT a new obj_workflow_task row. Load therefore writes
            ' to the database when both ids are set and no matching row exists yet.
            mObjWorkflowTaskId = getObjWorkflowTaskId()
        End If

        ' Stage three reads the workflow step joined to its task definition. It replaces the
        ' stage-one values, including mTaskId, with the task the workflow step points at.
        If mWorkflowTaskId > 0 Then
            sql = "SELECT workflow_task.workflow_task_id,workflow_task.workflow_id, workflow_task.Param1value, "
            sql = sql + "workflow_task.Param2value, workflow_task.stepnr, workflow_task.basedate,workflow_task.addDays, workflow_task.autoschedule, "
            sql = sql + "workflow_task.manualschedule ,workflow_task.checkbox,workflow_task.caption , task.taskname, task.param1caption,task.param2caption, "
            sql = sql + "task.param1default, task.param2default, workflow_task.connector0 ,workflow_task.connector1, workflow_task.leftpos ,workflow_task.toppos, "
            sql = sql + "task.Url , task.Symbol, task.task_id ,task.processname " & _
           "FROM workflow_task INNER JOIN task ON workflow_task.task_id = task.task_id " &
           "WHERE workflow_task.workflow_task_id = " &
            mWorkflowTaskId

            Using objConn = New SqlConnection(connectionString)
                cmd = New SqlCommand(sql, objConn)
                objConn.Open()

                Using reader = cmd.ExecuteReader
                    If reader.Read And UtilCommon.IsExistedColumn(reader, "task_id") Then
                        ValueCheck(mTaskId, reader("task_id"))
                        ValueCheck(mWorkflowId, reader("workflow_id"))
                        ValueCheck(mName, reader("taskname"))
                        ValueCheck(mParam1Caption, reader("param1caption"), True)
                        ValueCheck(mParam2Caption, reader("param2caption"), True)
                        ValueCheck(mSymbol, reader("symbol"))
                        ValueCheck(mUrl, reader("url"))

                        ValueCheck(mParam1Value, reader("param1value"))
                        ValueCheck(mParam2Value, reader("param2value"))

                        ValueCheck(mBasedate, reader("basedate"))
                        ValueCheck(mAddDays, reader("adddays"))

                        ValueCheck(mAutoSchedule, reader("autoschedule"))
                        ValueCheck(mManualSchedule, reader("manualschedule"))
                        ValueCheck(mCheckBox, reader("checkbox"))

                        ' The step caption is read without the caption flag, so a numeric value
                        ' here stays as plain text rather than being looked up as a label field.
                        ValueCheck(mCaption, reader("caption"))
                        ValueCheck(mProcessName, reader("processname"))
                        ValueCheck(mConnector0, reader("connector0"))
                        ValueCheck(mConnector1, reader("connector1"))

                        ValueCheck(mLeft, reader("leftpos"))
                        ValueCheck(mTop, reader("toppos"))


                        ' Empty positions go back to "0" so layout code always gets a number-like
                        ' string.
                        If mLeft = "" Then mLeft = "0"
                        If mTop = "" Then mTop = "0"

                        ValueCheck(mStepNr, reader("stepnr"))


                    End If
                End Using
            End Using

            ' Stage four finds the per-object row by workflow task and object, not by
            ' mObjWorkflowTaskId. The id found there replaces the one from stage two, and if
            ' several rows match, the first one the reader returns wins.
            If mObjId > 0 And mWorkflowTaskId > 0 Then
                sql = "SELECT obj_workflow_task.obj_workflow_task_id, "
                sql = sql + "obj_workflow_task.plannedDate,obj_workflow_task.checked,obj_workflow_task.selected "
                sql = sql + ",obj_workflow_task.done,obj_workflow.obj_workflow_id,  "
                sql = sql + "obj_workflow.obj_id,    obj_workflow.language_id,obj_workflow_task.result, obj_workflow_task.data "
                sql = sql + "FROM obj_workflow_task INNER JOIN obj_workflow ON obj_workflow_task.obj_workflow_id = obj_workflow.obj_workflow_id "
                sql = sql + "WHERE obj_workflow_task.workflow_task_id = " & mWorkflowTaskId & " AND obj_workflow.obj_id = " & mObjId

                Using objConn = New SqlConnection(connectionString)
                    cmd = New SqlCommand(sql, objConn)
                    objConn.Open()

                    Using reader = cmd.ExecuteReader
                        If reader.Read And UtilCommon.IsExistedColumn(reader, "obj_workflow_task_id") Then
                            ValueCheck(mObjWorkflowTaskId, reader("obj_workflow_task_id"))
                            ValueCheck(mObjWorkflowId, reader("obj_workflow_id"))
                            ValueCheck(mObjId, reader("obj_id"))
                            ValueCheck(mLanguageId, reader("language_id"))
                            ' The planned date is taken as the ToString of the database value. Its
                            ' text format therefore depends on the column type and the current
                            ' culture.
                            ValueCheck(mPlannedDate, reader("planneddate"))
                            ValueCheck(mDone, reader("done"))
                            ValueCheck(mChecked, reader("checked"))
                            ValueCheck(mSelected, reader("selected"))
                            ValueCheck(mResult, reader("result"))
                            ValueCheck(mData, reader("data"))
                        End If
                    End Using
                End Using
            End If

            ' This runs whenever a workflow task id is known, even if stage three found no row, in
            ' which case Name is whatever earlier stages left.
            LoadExtendedFields(mWorkflowTaskId)

        End If
    End Sub
    ''' <summary>
    ''' Reads parameters 3 to 7 only for the task names listed. Every other task keeps the empty
    ''' strings that Load set, and any query error is logged and swallowed so Load still completes.
    ''' </summary>
    Private Sub LoadExtendedFields(ByVal wfTaskId As Integer)
        Dim sql As String = String.Empty
        Dim reader As SqlDataReader = Nothing

        ' Name is the task name loaded in stage three, compared case-insensitively. A Nothing name
        ' would throw here before the Try block is entered.
        If Name.Equals("PublishExtended", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("RetrieveFileExtended", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("XmlImport", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("GeneratePDF", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("DataExchange", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("SendRequest", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("GenerateResourceFile", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("ArchiveNewsletterPdf", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("PublishNew", StringComparison.OrdinalIgnoreCase) _
            Or Name.Equals("Publish", StringComparison.OrdinalIgnoreCase) Then
            Try

                sql = "SELECT "
                sql = sql & "task.param3caption, "
                sql = sql & "task.param4caption, "
                sql = sql & "task.param5caption, "
                sql = sql & "task.param6caption, "
                sql = sql & "task.param7caption,"
                sql = sql & "task.param3default, "
                sql = sql & "task.param4default,"
                sql = sql & "task.param5default,"
                sql = sql & "task.param6default,"
                sql = sql & "task.param7default, "
                sql = sql & "workflow_task.Param3value,"
                sql = sql & "workflow_task.Param4value,"
                sql = sql & "workflow_task.Param5value,"
                sql = sql & "workflow_task.Param6value,"
                sql = sql & "workflow_task.Param7value"
                sql = sql & " FROM workflow_task INNER JOIN task ON workflow_task.task_id = task.task_id "
                sql = sql & "WHERE workflow_task.workflow_task_id = " & wfTaskId
                ' SqlHelper returns an open reader, which is closed in the Finally block whether
                ' reading succeeds or not.
                reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)

                If reader.Read Then
                    ValueCheck(mParam3Caption, reader("param3caption"), True)
                    ValueCheck(mParam4Caption, reader("param4caption"), True)
                    ValueCheck(mParam5Caption, reader("param5caption"), True)
                    ValueCheck(mParam6Caption, reader("param6caption"), True)
                    ValueCheck(mParam7Caption, reader("param7caption"), True)

                    ValueCheck(mParam3Value, reader("param3value"))
                    ValueCheck(mParam4Value, reader("param4value"))
                    ValueCheck(mParam5Value, reader("param5value"))
                    ValueCheck(mParam6Value, reader("param6value"))
                    ValueCheck(mParam7Value, reader("param7value"))
                End If
            Catch ex As Exception
                DevLog.Write("Task.vb", "", NameOf(LoadExtendedFields), ex.Message)
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' DBNull becomes an empty string, so callers can compare with "" without a null check.
    ''' </summary>
    Private Shared Sub ValueCheck(ByRef Variable As String, ByRef DBValue As Object)
        If DBValue Is DBNull.Value Then
            Variable = ""
        Else
            Variable = DBValue.ToString
        End If
    End Sub
    ''' <summary>
    ''' A numeric stored value is taken as a label field id. For example "1234" loads field 1234,
    ''' sets the UI language and takes its Value, while "Publish" is kept as it is.
    ''' </summary>
    Private Shared Sub ValueCheck(ByRef Variable As String, ByRef DBValue As Object, ByVal caption As Boolean)
        If DBValue Is DBNull.Value Then
            Variable = ""
        Else
            Dim val As String = DBValue.ToString
            If IsNumeric(val) Then
                Dim field As New Field
                field.Load(CInt(val))
                field.LanguageCode = Identity.UILanguageId
                Variable = field.Value
            Else
                Variable = val
            End If
        End If
    End Sub
    ''' <summary>
    ''' The plain assignment relies on VB's implicit conversion from the database object. A NULL
    ''' becomes 0, which the id checks in Load treat as unknown.
    ''' </summary>
    Private Shared Sub ValueCheck(ByRef Variable As Integer, ByRef DBValue As Object)
        If DBValue Is DBNull.Value Then
            Variable = 0
        Else
            Variable = DBValue
        End If
    End Sub

    ''' <summary>
    ''' Convert.ToBoolean turns bit columns and non-zero numbers into True and zero into False. A
    ''' NULL becomes False.
    ''' </summary>
    Private Shared Sub ValueCheck(ByRef Variable As Boolean, ByRef DBValue As Object)
        If DBValue Is DBNull.Value Then
            Variable = False
        Else
            Variable = Convert.ToBoolean(DBValue)
        End If
    End Sub

    ''' <summary>
    ''' A NULL done date becomes the default Date value, which callers read as the step not being
    ''' done.
    ''' </summary>
    Private Shared Sub ValueCheck(ByRef Variable As Date, ByRef DBValue As Object)
        If DBValue Is DBNull.Value Then
            Variable = CDate(Nothing)
        Else
            Variable = DBValue
        End If
    End Sub

    ''' <summary>
    ''' Property sets the 'done' end of the task. 
    ''' </summary>
    Public Sub Done()
        ' For the newsletter delivery step with the setting on, a planned date still in the future
        ' clears done instead of setting it. An unticked checkbox only logs a message, and a step
        ' already done after its history date is left unchanged. In every other case the step is
        ' marked done, and errors are logged but not raised.
        Try
            If UtilCommon.IsSettingTrue("NewsletterStartControl") And IsNewsletterDeliveryTask Then
                Dim scheduleDate As Date = DateTime.Now
                Dim nowDate As Date = DateTime.Now

                ' TryParse uses the current culture. An empty or unparseable planned date fails
                ' the parse and falls through to the checkbox test, and so does a planned date one
                ' hour ago.
                If DateTime.TryParse(PlannedDate, scheduleDate) AndAlso DateTime.Compare(scheduleDate, nowDate) > 0 Then
                    clearDone()
                ElseIf CheckBox And Not Checked Then
                    mWorkflow.WorkflowInfo.WriteMessage("Task ignored. Checkbox not checked")
                ElseIf Not IsAlreadyDone Then
                    saveDone()
                End If
            Else
                saveDone()
            End If
        Catch ex As Exception
            mWorkflow.WorkflowInfo.WriteMessageDebug("Error happens at Task.Done() method: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Internally used function to save data. The field to which the data is saved is specified in the 'field' parameter
    ''' </summary>
    Private Sub saveValue(ByVal Value As String, ByVal field As String)
        ' The column name is joined into the SQL text, while the value goes in as an NVarChar
        ' parameter, with Nothing stored as an empty string.
        Dim sql As String
        Dim param(0) As SqlParameter

        param(0) = New SqlParameter("@value", SqlDbType.NVarChar)
        If Value Is Nothing Then
            param(0).Value = ""
        Else
            param(0).Value = Value
        End If

        sql = "UPDATE workflow_task  SET " & field & " = @value WHERE " & _
         "workflow_task_id = " & mWorkflowTaskId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, param)
    End Sub
    ''' <summary>
    ''' The integer is formatted straight into the SQL. For example saveInt(5, "adddays") runs SET
    ''' adddays = 5 for this workflow step only.
    ''' </summary>
    Private Sub saveInt(ByVal Value As Integer, ByVal field As String)
        Dim sql As String

        sql = "UPDATE workflow_task SET " & field & " = " & Value & " WHERE " & _
         "workflow_task_id = " & mWorkflowTaskId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)

    End Sub
    Private Sub saveBool(ByVal Value As Boolean, ByVal field As String)
        Dim sql As String
        Dim intValue As Int16

        ' SQL bit columns take 1 or 0, so the Boolean is mapped before being joined into the
        ' statement.
        If Value Then intValue = 1 Else intValue = 0

        sql = "UPDATE workflow_task SET " & field & " = " & intValue & " WHERE " & _
         "workflow_task_id = " & mWorkflowTaskId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)

    End Sub

    ''' <summary>
    ''' Helper function which returns the 'obj_workflow_task_id' based on mWorkflowId and mWorkflowTaskId. If the 
    ''' pair is not existing, create one.
    ''' </summary>
    Private Function getObjWorkflowTaskId() As Integer
        ' Looks up the first obj_workflow_task row for the object workflow and workflow step. If
        ' there is none, it inserts one whose checked value comes from
        ' workflow_task.checkboxdefault and returns the new identity. It returns 0 without
        ' querying when either id is 0 or less.
        Dim sql As String
        Dim objWorkflowTaskId As Integer = 0

        If mObjWorkflowId > 0 And mWorkflowTaskId > 0 Then

            sql = "Select top 1 obj_workflow_task_id FROM obj_workflow_task WHERE obj_workflow_id = " _
             & mObjWorkflowId & " AND workflow_task_id=" & mWorkflowTaskId

            Using reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)
                If reader.Read And UtilCommon.IsExistedColumn(reader, "obj_workflow_task_id") Then
                    objWorkflowTaskId = reader("obj_workflow_task_id")
                Else

                    Dim param(1) As SqlParameter
                    param(0) = New SqlParameter("@mObjWorkflowId", SqlDbType.Int)
                    param(0).Value = mObjWorkflowId
                    param(1) = New SqlParameter("@mWorkflowTaskId", SqlDbType.Int)
                    param(1).Value = mWorkflowTaskId

                    sql = "Insert INTO obj_workflow_task (obj_workflow_id, workflow_task_id, checked) "
                    ' The INSERT takes its third value from the workflow step row. If that step
                    ' does not exist, the SELECT yields no row and nothing is inserted.
                    sql &= "select top 1 @mObjWorkflowId, @mWorkflowTaskId, checkboxdefault "
                    sql &= "from workflow_task where workflow_task_id = @mWorkflowTaskId "
                    sql &= ";Select @@identity as id FROM obj_workflow_task "
                    objWorkflowTaskId = CType(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql, param), Integer)

                End If
            End Using
        End If
        Return objWorkflowTaskId
    End Function

    ''' <summary>
    ''' Helper function saves the data to the obj_workflow_task table.
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="data"></param>
    Private Sub saveObjData(ByVal field As String, ByVal data As String)
        ' Update-or-insert into obj_workflow_task. If mObjWorkflowTaskId is 0, the count is 0 and
        ' a new row is inserted with mObjWorkflowId and mWorkflowTaskId, but its id is not read
        ' back, so mObjWorkflowTaskId stays 0.
        Dim param(0) As SqlParameter
        param(0) = New SqlParameter("@data", SqlDbType.NVarChar)
        param(0).Value = If(data, "")

        Dim sql = "Declare @anz as Int;  " &
            "Select @anz = (SELECT COUNT(*) AS anz From obj_workflow_task WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & ") ; " &
            "IF @anz > 0 BEGIN UPDATE obj_workflow_task SET " & field & " = @data WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & " END ; " &
            "IF @anz = 0 BEGIN Insert INTO obj_workflow_task (obj_workflow_id,workflow_task_id," & field & " ) VALUES (" & mObjWorkflowId & "," & mWorkflowTaskId & ", @data) END "

        ' The statement text is logged before it runs. The @data value is a parameter, so it is
        ' not part of the logged text.
        Utility.WriteEventLog(sql)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, param)
    End Sub

    ''' <summary>
    ''' Saves the planned date with the same update-or-insert pattern. It then reschedules every
    ''' step in the same workflow whose BaseDate is this workflow step, setting each one's planned
    ''' date to this date plus its addDays.
    ''' </summary>
    Private Sub saveDate(ByVal dateValue As String)
        Dim param(0) As SqlParameter
        param(0) = New SqlParameter("@plannedDate", SqlDbType.NVarChar)
        param(0).Value = If(dateValue, "")

        Dim sql As StringBuilder = New StringBuilder()
        sql.Append("Declare @anz as Int; ")
        sql.AppendFormat(" Select @anz = (SELECT COUNT(*) AS anz From obj_workflow_task WHERE obj_workflow_task_id = {0}) ", mObjWorkflowTaskId)
        ' Style 104 parses the text as day.month.year with dots. That is why dependent dates below
        ' are formatted "dd.MM.yyyy".
        sql.AppendFormat("; IF @anz > 0 BEGIN UPDATE obj_workflow_task SET plannedDate = CONVERT(DATETIME, @plannedDate, 104) WHERE obj_workflow_task_id = {0}", mObjWorkflowTaskId)
        sql.AppendFormat(" END ; IF @anz = 0 BEGIN Insert INTO obj_workflow_task (obj_workflow_id,workflow_task_id,plannedDate ) VALUES ({0}, {1},CONVERT(DATETIME, @plannedDate, 104)) END ",
                         mObjWorkflowId, mWorkflowTaskId)


        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql.ToString, param)

        ' With addDays 3, a dependent step gets a planned date three days after dateValue.
        ' Convert.ToDateTime parses dateValue with the current culture, so the text must be
        ' readable in both the culture and style 104.
        Dim sqlStatment As String = String.Format(" SELECT  basedate, workflow_task_id, addDays From workflow_task Where  BaseDate = {0} And workflow_id = {1}", mWorkflowTaskId, mWorkflowId)
        Dim nextTask As New Renmenex.ContentUpdate.Task
        Using drWorkflowTask As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sqlStatment)
            While drWorkflowTask.Read()
                nextTask = New Renmenex.ContentUpdate.Task
                nextTask.ObjId = mObjId
                nextTask.ObjWorkflowId = mObjWorkflowId
                nextTask.WorkflowTaskId = drWorkflowTask("workflow_task_id")
                nextTask.Workflow = mWorkflow
                ' Each dependent step is loaded fully, and its PlannedDate setter calls saveDate
                ' again. A chain of BaseDate links therefore reschedules step after step down the
                ' chain.
                nextTask.Load()
                nextTask.PlannedDate = DateAdd(DateInterval.Day, Convert.ToDouble(drWorkflowTask("addDays")), Convert.ToDateTime(dateValue)).ToString("dd.MM.yyyy", CultureInfo.InvariantCulture)
            End While
        End Using
        nextTask = Nothing
    End Sub


    ''' <summary>
    ''' Internally used function. Saves the "done" status of the currently executed task.
    ''' </summary>
    Private Sub saveDone()
        ' One batch checks for the row and reads its planned date. It then sets done to the server
        ' time, or inserts a new row with done set when no row exists.
        Try
            ' mDone takes the local time only after the statement has run; the row itself gets
            ' the server's getdate().
            Dim sql As String = "Declare @anz as Int, @resetDate as datetime; "
            sql = sql & " Select @anz = (SELECT COUNT(*) AS anz From obj_workflow_task WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & "); "

            sql = sql & " Select @resetDate = (SELECT TOP(1) plannedDate From obj_workflow_task WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & "); "

            ' Reading Process here creates the process object if it has not been built yet. The
            ' comparison uses the lower-cased class name only, without namespace.
            Dim processTypeName = Process.GetType().Name.ToLower()
            If processTypeName = "active" Or processTypeName = "archive" Then
                sql = sql & " IF (@anz > 0) "
                sql = sql & " BEGIN UPDATE obj_workflow_task SET done = getdate() WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & " END; "
            Else
                ' For other process types, a planned date already in the past is cleared together
                ' with setting done, so the step is not picked up again. A future planned date is
                ' kept.
                sql = sql & " IF (@anz > 0) BEGIN IF (@resetDate is not NULL AND @resetDate < getdate()) BEGIN "
                sql = sql & " UPDATE obj_workflow_task SET plannedDate = NULL, done = getdate() WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & " END "

                sql = sql & " ELSE BEGIN UPDATE obj_workflow_task SET done = getdate() WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & " END; END;"
            End If
            sql = sql & " IF (@anz = 0) BEGIN Insert INTO obj_workflow_task (obj_workflow_id,workflow_task_id,done ) VALUES (" & mObjWorkflowId & "," & mWorkflowTaskId & ",getdate()) END; "


            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)
            ' Only reached when the batch succeeded. After an exception, DoneDate keeps its
            ' previous value.
            mDone = DateTime.Now
        Catch ex As Exception
            mWorkflow.WorkflowInfo.WriteMessageDebug("Error happen at the [Task.vb].saveDone function:" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sets done back to NULL for this per-object row. Done calls it when a delivery is planned for
    ''' later.
    ''' </summary>
    Private Sub clearDone()
        Dim sql = "UPDATE obj_workflow_task SET done = NULL WHERE obj_workflow_task_id = " & mObjWorkflowTaskId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' This runs when the setting is on or the step is the delivery task. The PlannedDate setter
    ''' only calls it with the setting on, so from there it always proceeds.
    ''' </summary>
    Private Sub saveHistory()
        If Not (UtilCommon.IsSettingTrue("NewsletterStartControl") Or IsNewsletterDeliveryTask) Then
            Exit Sub
        End If

        ' The first update resets done when the new planned date differs from the recorded history
        ' date, so a rescheduled step counts as not done again.
        Dim objTaskSqlstring As String = "UPDATE OBJ_WORKFLOW_TASK SET Done = NULL " &
            " FROM " &
            "  OBJ_WORKFLOW_TASK INNER JOIN WORKFLOW_TASK ON  OBJ_WORKFLOW_TASK.workflow_task_id = WORKFLOW_TASK.workflow_task_id  " &
        "		WHERE(obj_workflow_task_id = {0})  AND OBJ_WORKFLOW_TASK.plannedDate <> ''  AND OBJ_WORKFLOW_TASK.plannedDate <> OBJ_WORKFLOW_TASK.plannedDate_history "
        objTaskSqlstring = String.Format(objTaskSqlstring, mObjWorkflowTaskId)

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, objTaskSqlstring)

        ' IsAlreadyDone is evaluated after the reset above. If the planned date changed, done is
        ' now NULL and IsAlreadyDone is False. An unchanged date keeps the earlier done state,
        ' which can clear the planned date.
        If (CheckBox AndAlso Not Checked) Or IsAlreadyDone Then

            objTaskSqlstring = "UPDATE OBJ_WORKFLOW_TASK SET plannedDate = NULL WHERE(obj_workflow_task_id = {0}) "
            objTaskSqlstring = String.Format(objTaskSqlstring, mObjWorkflowTaskId)

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, objTaskSqlstring)
        End If

        ' The planned date and checked flag are copied into the history columns only for a ticked
        ' row of the step whose task name is like 'startdelivery'. That copy becomes the reference
        ' later compared against done.
        Dim sqlstring As String = "UPDATE OBJ_WORKFLOW_TASK SET plannedDate_history = plannedDate, checked_History = checked" &
                                  "	FROM   OBJ_WORKFLOW_TASK INNER JOIN WORKFLOW_TASK ON  OBJ_WORKFLOW_TASK.workflow_task_id = WORKFLOW_TASK.workflow_task_id" &
                                  "	WHERE obj_workflow_task_id = {0}" &
                                  "		AND OBJ_WORKFLOW_TASK.plannedDate <> ''" &
                                  "		AND OBJ_WORKFLOW_TASK.checked = 1 " &
                                  "		AND WORKFLOW_TASK.task_id = (SELECT TOP 1 task_id FROM task WHERE taskname like 'startdelivery')"
        sqlstring = String.Format(sqlstring, mObjWorkflowTaskId)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlstring)

    End Sub

    ''' <summary>
    ''' True only when done is set and later than plannedDate_history. A NULL history date makes the
    ''' SQL comparison unknown, so the row is not counted and the result is False.
    ''' </summary>
    Public ReadOnly Property IsAlreadyDone As Boolean
        Get
            Dim sqlstring As String = "SELECT COUNT(OBJ_WORKFLOW_TASK_ID) FROM OBJ_WORKFLOW_TASK " &
                " WHERE OBJ_WORKFLOW_TASK_id = " & mObjWorkflowTaskId & " AND NOT done IS NULL AND done > plannedDate_history"
            Dim count As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlstring)
            If count IsNot Nothing Then
                If CInt(count) > 0 Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Uses the same condition as IsAlreadyDone. It returns the recorded history date when the step
    ''' counts as already done, and today's date otherwise.
    ''' </summary>
    Public Function GetPlannedDateHistory() As DateTime
        Dim sqlstring As String = String.Format("SELECT top 1 plannedDate_History FROM OBJ_WORKFLOW_TASK WHERE OBJ_WORKFLOW_TASK_id = {0} AND NOT done IS NULL AND done > plannedDate_history", mObjWorkflowTaskId)
        Dim planneddateHistory As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlstring)
        If planneddateHistory IsNot Nothing Then
            ' The value goes through ToString and Parse, both in the current culture, so it
            ' converts back to the same DateTime.
            Return DateTime.Parse(planneddateHistory.ToString())
        End If
        Return DateTime.Today
    End Function
    ''' <summary>
    ''' Helper function which saves the check data to obj_workflow_task table
    ''' </summary>
    ''' <param name="Checked"></param>
    Private Sub saveChecked(ByVal Checked As Boolean)
        ' Update-or-insert of the checked flag as 1 or 0. As with the other per-object saves, a 0
        ' mObjWorkflowTaskId leads to an insert whose new id is not kept.
        Dim sql As String
        Dim intValue As Int16

        If Checked Then intValue = 1 Else intValue = 0
        sql = "Declare @anz as Int; "
        sql = sql & " Select @anz = (SELECT COUNT(*) AS anz From obj_workflow_task WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & ") "
        sql = sql & "; IF @anz > 0 BEGIN UPDATE obj_workflow_task SET checked = " & intValue & " WHERE obj_workflow_task_id = " & mObjWorkflowTaskId
        sql = sql & " END ; IF @anz = 0 BEGIN Insert INTO obj_workflow_task (obj_workflow_id,workflow_task_id,checked ) VALUES (" & mObjWorkflowId & "," & mWorkflowTaskId & "," & intValue & ") END "


        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Helper function which saves the 'selected' stau in the obj_workflow_task table
    ''' </summary>
    ''' <param name="Selected"></param>
    Private Sub saveSelected(ByVal Selected As String)
        ' Same update-or-insert as saveChecked, with the text passed as an NVarChar parameter and
        ' Nothing stored as an empty string.
        Dim sql As String
        Dim param(0) As SqlParameter
        param(0) = New SqlParameter("@selected", SqlDbType.NVarChar)
        param(0).Value = If(Selected, "")

        sql = "Declare @anz as Int; "
        sql = sql & " Select @anz = (SELECT COUNT(*) AS anz From obj_workflow_task WHERE obj_workflow_task_id = " & mObjWorkflowTaskId & ") "
        sql = sql & "; IF @anz > 0 BEGIN UPDATE obj_workflow_task SET selected = @selected WHERE obj_workflow_task_id = " & mObjWorkflowTaskId
        sql = sql & " END ; IF @anz = 0 BEGIN Insert INTO obj_workflow_task (obj_workflow_id,workflow_task_id,selected ) VALUES (" & mObjWorkflowId & "," & mWorkflowTaskId & ", @selected) END "

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, param)

    End Sub


    ''' <summary>
    ''' Builds the process in one of three ways. An "assemblyFile;TypeName" process name loads the
    ''' type from that file, and any other process name is resolved with Type.GetType, which throws
    ''' if the type is not found. An empty process name derives a class from the task name, and a
    ''' plain ProcessBase is used when no such class exists.
    ''' </summary>
    Private Function loadProcess() As ProcessBase

        Dim newProcess As ProcessBase

        If mProcessName <> "" Then
            ' IndexOf > 0 requires text before the semicolon. A name starting with ";" goes to the
            ' Type.GetType branch instead.
            If mProcessName.IndexOf(";") > 0 Then
                Dim assemblyFile As String = mProcessName.Split(";"c)(0)
                If Not assemblyFile.Contains("\") Then
                    ' CodeBase is a URI; its local path gives the folder on any system. A file
                    ' name without a folder is looked up next to the running assembly.
                    Dim appPath As String = System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath)
                    assemblyFile = System.IO.Path.Combine(appPath, assemblyFile)
                End If
                Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyFile)
                Dim objectName As String = mProcessName.Split(";"c)(1)
                newProcess = CType(asm.CreateInstance(objectName), ProcessBase)
            Else
                Dim pagetype As Type = Type.GetType(mProcessName, True)
                newProcess = CType(Activator.CreateInstance(pagetype), ProcessBase)
            End If
        Else
            Dim className As String = mName
            ' "xmlexport" and "xmlimport" get a "Task" suffix, so "xmlImport" becomes
            ' Renmenex.ContentUpdate.XmlImportTask and "publish" becomes
            ' Renmenex.ContentUpdate.Publish.
            If className.ToLower() = "xmlexport" Or className.ToLower() = "xmlimport" Then className = className & "Task"

            className = "Renmenex.ContentUpdate." & UppercaseFirstLetter(className)

            ' Passing False returns Nothing instead of throwing, which selects the ProcessBase
            ' fallback below.
            Dim pagetype As Type = Type.GetType(className, False)
            If pagetype IsNot Nothing Then
                newProcess = CType(Activator.CreateInstance(pagetype), ProcessBase)
            Else
                newProcess = New ProcessBase()
            End If
        End If

        ' The process gets this task and its current Workflow. A Workflow set after this point
        ' does not reach an already built process.
        newProcess.Task = Me
        newProcess.Workflow = Me.Workflow
        Return newProcess
    End Function

    ''' <summary>
    ''' Only the first character changes and the rest is kept as it is. For example "xmlImportTask"
    ''' becomes "XmlImportTask", and "publishNew" becomes "PublishNew".
    ''' </summary>
    Public Function UppercaseFirstLetter(ByVal val As String) As String
        ' Test for nothing or empty.
        If String.IsNullOrEmpty(val) Then
            Return val
        End If
        ' Convert to character array.
        Dim chars() As Char = val.ToCharArray
        ' Uppercase first character.
        chars(0) = Char.ToUpper(chars(0))
        ' Return new string.
        Return New String(chars)
    End Function

End Class
