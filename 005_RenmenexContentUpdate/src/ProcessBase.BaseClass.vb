Imports Renmenex.ContentUpdate.Utility
Imports System.Web
Imports System.Web.UI

''' <summary>
''' ProcessBase is the base of one workflow step, and Workflow and Task must be set first because
''' nearly every member reads them. Execute runs OnStart, then on success Task.Done and OnEnd, or
''' OnError on failure. NextTask picks the successor from the task's connectors. RenderEditorHtml
''' writes form fields that SaveEditorData reads back, named "Chck*", "Task*" and "hour*" plus
''' ObjWorkflowTaskId.
''' </summary>
Public Class ProcessBase

    Private mWorkflow As Workflow
    Private mTask As Task
    Private mStopWorkflow As Boolean = False
    ''' <summary>
    ''' This flag is set by subclasses or by Execute's catch. It decides between Done/OnEnd and
    ''' OnError, and whether NextTask follows a connector at all.
    ''' </summary>
    Private mFailed As Boolean

    Public Property Failed() As Boolean
        Set(ByVal Value As Boolean)
            mFailed = Value
        End Set
        Get
            Failed = mFailed
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean
        Get
            ' A task without a check box is always enabled; a task with a check box only when it
            ' is ticked.
            If Task.CheckBox = False Or Task.Checked = True Then Return True Else Return False
        End Get
    End Property

    ''' <summary>
    ''' The getter is not a plain read: it can set the flag itself. DateDiff("n", Now, PlannedDate)
    ''' &gt;= 0 means the planned time is this minute or later. Planned one minute ahead gives 1 and
    ''' stops; one minute past gives -1 and leaves the flag unchanged. Apart from the newsletter
    ''' check below, the getter never clears a True flag.
    ''' </summary>
    Public Overridable Property StopWorkflow() As Boolean
        Set(ByVal Value As Boolean)
            mStopWorkflow = Value
        End Set
        Get
            ' For an archive task the planned date counts only when the workflow object's Archive
            ' property lacks "from" (any case); otherwise the flag is left as it is.
            If Task.IsArchiveTask Then
                If Not (Task.Workflow.Obj Is Nothing) AndAlso Task.Workflow.Obj.Properties("Archive").Value.IndexOf("from", StringComparison.OrdinalIgnoreCase) = -1 Then
                    If Task.PlannedDate <> "" Then
                        ' PlannedDate is converted implicitly from text, so a non-empty string
                        ' that cannot be read as a date raises an exception here.
                        If DateDiff("n", Now, Task.PlannedDate) >= 0 Then
                            mStopWorkflow = True
                        End If
                    End If
                Else
                End If
            Else
                If Task.PlannedDate <> "" Then
                    If DateDiff("n", Now, Task.PlannedDate) >= 0 Then
                        mStopWorkflow = True
                    End If
                End If
            End If

            If mStopWorkflow = True Then
                ' With NewsletterStartControl on, a stop is lifted when ordered newsletter tasks
                ' exist and NextTask returns a task whose Id is not 99. NextTask has side effects:
                ' it writes a message, sets Workflow.NextTaskId, and may set StopWorkflow True,
                ' but the assignment below runs afterwards and wins. For a "schedulertask"
                ' NextTask returns Nothing here, because the flag is already True, so the stop
                ' stays.
                If UtilCommon.IsSettingTrue("NewsletterStartControl") Then
                    If Workflow.TasksNewsletterOrdered.Count > 0 AndAlso Not Nothing Is Task Then
                        Dim nextTaskItem As Task = NextTask()
                        If Not nextTaskItem Is Nothing AndAlso Not nextTaskItem.Id = 99 Then
                            mStopWorkflow = False
                        End If
                    End If
                End If
            End If

            Return mStopWorkflow
        End Get
    End Property

    Public Sub Execute()
        ' DevLog.Write returns an id that the later Append calls attach to, grouping the log lines
        ' of this run.
        Dim id As Integer = DevLog.Write("_ProcessBase", "vb", String.Format("{0} - {1}", mWorkflow.Name, mWorkflow.Id), "Start Execute()")

        ' Failed may already be True when Execute starts. Only the wording of the start message
        ' changes, and OnStart still runs.
        If Failed = False Then
            WriteMessage("Start " & Task.Name)
            DevLog.Append(id, "Task is started")
        Else
            WriteMessage(String.Format("Start {0}.", Task.Name))
            DevLog.Append(id, "Task is failed")
        End If

        Try
            ' With NewsletterStartControl on, a newsletter delivery task that is already done
            ' skips OnStart. Failed stays False, so it still passes through Task.Done and OnEnd
            ' below.
            If UtilCommon.IsSettingTrue("NewsletterStartControl") AndAlso Task.IsNewsletterDeliveryTask Then
                If Task.IsAlreadyDone Then
                    WriteMessage("Task is already done, will not start again")
                Else
                    OnStart()
                End If
            Else
                OnStart()
            End If
        Catch ex As Exception
            ' An exception from OnStart does not propagate. The step is marked failed, message and
            ' stack trace go to DevLog, and the caller sees only Failed.
            Failed = True
            DevLog.Write("_ProcessBase", "vb", String.Format("{0} - {1}", mWorkflow.Name, mWorkflow.Id), ex.Message)
            DevLog.Write("_ProcessBase", "vb", String.Format("{0} - {1}", mWorkflow.Name, mWorkflow.Id), ex.StackTrace)
            WriteMessageDebug("." & ex.Message)
        End Try

        If Failed = False Then
            DevLog.Append(id, "Begin Done")
            ' Done runs before OnEnd, so OnEnd sees the task already marked done. Exceptions from
            ' Done, OnEnd or OnError are not caught here.
            Task.Done()
            DevLog.Append(id, "End Done")
            OnEnd()
            WriteMessage("End " & Task.Name)
        Else
            OnError()
            DevLog.Append(id, "Task is failed")
            WriteMessage(String.Format("End {0}.", Task.Name))
        End If
    End Sub
    Public Sub WriteMessage(ByVal message As String)
        ' Messages go through Workflow.WorkflowInfo, so Workflow must be set before any message is
        ' written.
        Workflow.WorkflowInfo.WriteMessage(message)
    End Sub
    Public Sub WriteMessageDebug(ByVal message As String)
        Workflow.WorkflowInfo.WriteMessageDebug(message)
    End Sub

    ''' <summary>
    ''' By default OnStart does nothing. A subclass does its work here and can set Failed to report
    ''' failure without throwing.
    ''' </summary>
    Public Overridable Sub OnStart()
        'Must be override'
    End Sub

    ''' <summary>
    ''' Dates are rendered and parsed as day.month.year. This pairs with the datepicker's "dd.mm.yy"
    ''' format, in which yy means a four-digit year.
    ''' </summary>
    Private ReadOnly DATE_FORMAT As String = "dd.MM.yyyy"
    Private ReadOnly DATETIME_FORMAT As String = "dd.MM.yyyy HH:mm:ss"

    ''' <summary>
    ''' A Result of "" or "0" follows Connector0 and any other Result follows Connector1; for
    ''' example "1" takes Connector1. A connector of 0 means no successor: the workflow stops and
    ''' the current task is returned. A failed task always stops and returns itself.
    ''' </summary>
    Public Overridable Function NextTask() As Task
        WriteMessage("Nächster Task")

        ' An already stopped scheduler task gets Nothing instead of a task, so callers must handle
        ' Nothing.
        If mStopWorkflow = True AndAlso Task.ProcessName = "schedulertask" Then Return Nothing

        If Failed = False Then
            If Task.Result = "" Or Task.Result = "0" Then
                Workflow.NextTaskId = Task.Connector0
            Else
                Workflow.NextTaskId = Task.Connector1
            End If

            If Workflow.NextTaskId = 0 Then
                StopWorkflow = True
                Return Task
            Else
                ' Workflow.NextTask resolves the NextTaskId just stored, so that assignment has to
                ' come first.
                Return Workflow.NextTask
            End If
        Else
            StopWorkflow = True
            Return Task
        End If
    End Function

    Public Overridable Sub OnEnd()
        'Must be override'
    End Sub

    Public Overridable Sub OnError()
        'Must be override'
    End Sub

    Public Overridable Sub SaveEditorData()
        ' The form fields are read from the current request, so this must run during a postback of
        ' the editor that RenderEditorHtml wrote.
        Dim f = HttpContext.Current.Request.Form

        If Task.CheckBox Then
            ' A check box posts only when ticked, so a missing "Chck*" field means unchecked.
            If f("Chck*" & Task.ObjWorkflowTaskId) = "1" Then
                Task.Checked = True
            Else
                Task.Checked = False
            End If

            ' An empty or missing drop-down value leaves the earlier Selected in place.
            If f("Drop*" & Task.ObjWorkflowTaskId) <> "" Then
                Task.Selected = f("Drop*" & Task.ObjWorkflowTaskId)
            End If
        End If

        ' The planned date is the posted date text, plus a space and the ToHourMinute result when
        ' an hour was posted. For a check-box task without manual schedule, the hidden field posts
        ' today's date, so PlannedDate becomes today.
        If f("Task*" & Task.ObjWorkflowTaskId) <> "" Then
            Dim plannedDate = f("Task*" & Task.ObjWorkflowTaskId)
            If f("hour*" & Task.ObjWorkflowTaskId) <> "" Then plannedDate &= " " & Utility.ToHourMinute(f("hour*" & Task.ObjWorkflowTaskId))
            Task.PlannedDate = plannedDate
        End If
    End Sub

    Public Overridable Sub WriteSelectedOptionInfoMessage()
        Dim msg As String = ""
        Try
            ' A ticked check box logs its caption, plus the selection if any; an unticked one logs
            ' nothing. The planned date is logged only for manual-schedule tasks without a check
            ' box, and only when it parses. Errors go to the debug log.
            If Task.CheckBox = True Or Task.ManualSchedule = True Then
                If Task.CheckBox = True Then
                    If Task.Checked Then
                        msg = String.Format("{0} = True", Task.Caption)

                        If Not String.IsNullOrEmpty(Task.Selected) Then
                            msg = String.Format("{0} - Selected = {1}", msg, Task.Selected)
                        End If
                        WriteMessage(msg)
                    End If
                ElseIf Not String.IsNullOrEmpty(Task.PlannedDate) Then
                    Dim p As DateTime
                    ' Excluding Nothing skips the default DateTime that a failed parse leaves.
                    If (DateTime.TryParse(Task.PlannedDate, p) AndAlso p <> Nothing) Then
                        msg = String.Format("{0} = {1}", Task.Caption, p.ToString(DATETIME_FORMAT))
                        WriteMessage(msg)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [_ProcessBase.vb].WriteSelectedOptionInfoMessage function:" + ex.Message)
        End Try
    End Sub

    Public Property Workflow() As Workflow
        Get
            Return mWorkflow
        End Get
        Set(ByVal Value As Workflow)
            mWorkflow = Value
        End Set
    End Property

    Public Property Task() As Task
        Get
            Return mTask
        End Get
        Set(ByVal Value As Task)
            mTask = Value
        End Set
    End Property

    Public Overridable Sub RenderEditorHtml(ByVal writer As HtmlTextWriter)
        If writer Is Nothing Then Throw New ArgumentNullException("writer")
        ' Only tasks with a check box or a manual schedule get a row. The three cells hold the
        ' input controls, the caption, and the schedule.
        If Task.CheckBox Or Task.ManualSchedule Then
            writer.WriteFullBeginTag("tr")
            writer.WriteLine()
            writer.Indent += 1
            writer.WriteFullBeginTag("td")

            If Task.CheckBox Then
                writer.WriteBeginTag("input")
                writer.WriteAttribute("type", "checkbox")
                writer.WriteAttribute("name", "Chck*" & Task.ObjWorkflowTaskId)
                writer.WriteAttribute("value", "1")
                ' WriteBeginTag leaves the tag open, so the bare checked attribute lands inside it
                ' before " />" closes it.
                If Task.Checked Then writer.Write(" checked ")
                writer.Write(" />")

                writer.Write(taskDropDown(Task))

                ' Without a manual schedule, a hidden "Task*" field carries today's date, so
                ' saving a check-box task sets its planned date to today.
                If Not Task.ManualSchedule Then
                    writer.WriteBeginTag("input")
                    writer.WriteAttribute("type", "hidden")
                    writer.WriteAttribute("name", "Task*" & Task.ObjWorkflowTaskId)
                    writer.WriteAttribute("value", Now.Date.ToString(DATE_FORMAT))
                    writer.Write(" />")
                End If
            End If
            writer.WriteEndTag("td")
            writer.WriteLine()

            writer.WriteFullBeginTag("td")
            writer.Write(Task.Caption)
            writer.WriteEndTag("td")
            writer.WriteLine()

            writer.WriteFullBeginTag("td")
            If Task.ManualSchedule Then
                ' Appending "" turns a Nothing PlannedDate into an empty string.
                Dim TaskClientValue As String = (Task.PlannedDate & "")
                Dim initTime As Integer = Hour(Now)
                Dim initTimeString As String = initTime.ToString.PadLeft(2, "0"c) & ":00"

                ' With no planned date, the field defaults to today, moved forward by AddDays when
                ' that is positive.
                If TaskClientValue = "" Then
                    If Task.AddDays > 0 Then
                        TaskClientValue = Now.AddDays(Task.AddDays).Date.ToString(DATE_FORMAT)
                    Else
                        TaskClientValue = Now.Date.ToString(DATE_FORMAT)
                    End If
                Else

                    Dim plannedDateOnly = DateTime.Now
                    ' The strict date format is tried first, then any format the current culture
                    ' accepts. If both fail, the result is the default DateTime, whose hour is 0,
                    ' so the date-only branch runs.
                    If Not DateTime.TryParseExact(TaskClientValue, DATE_FORMAT, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, plannedDateOnly) Then
                        DateTime.TryParse(TaskClientValue, plannedDateOnly)
                    End If

                    ' Only an hour above 0 keeps the time. A planned time of 00:30 falls into the
                    ' date-only branch, where the loose parse succeeds and the date is written
                    ' without its time.
                    If Hour(plannedDateOnly) > 0 Then
                        'Time of day...
                        initTime = Hour(plannedDateOnly)
                        Dim plannedDateTime = DateTime.Now
                        If Not DateTime.TryParseExact(Task.PlannedDate, DATETIME_FORMAT, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, plannedDateTime) Then
                            DateTime.TryParse(Task.PlannedDate, plannedDateTime)
                        End If
                        TaskClientValue = plannedDateTime.ToString(DATETIME_FORMAT)
                    Else
                        Dim plannedDate = DateTime.Now
                        If Not DateTime.TryParseExact(Task.PlannedDate, DATE_FORMAT, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, plannedDate) Then
                            DateTime.TryParse(Task.PlannedDate, plannedDate)
                        End If

                        ' When both parses fail, the default DateTime remains and the field is
                        ' shown empty.
                        If plannedDate = Nothing Then
                            TaskClientValue = ""
                        Else
                            TaskClientValue = plannedDate.ToString(DATE_FORMAT)
                        End If
                    End If
                End If


                Dim id = Task.ObjWorkflowTaskId
                Dim name As String = "Task*" & id
                Dim uiId As String = "calendar_Task_" & id
                Dim value As String

                writer.WriteBeginTag("input")
                writer.WriteAttribute("id", uiId)
                writer.WriteAttribute("type", "text")
                writer.WriteAttribute("name", name)
                writer.WriteAttribute("size", "12")
                writer.WriteAttribute("maxlength", "10")

                Dim plannedDateParsed = New DateTime
                ' Nothing as the provider means the current culture. The date-only format is tried
                ' first and the date-time format second.
                If Not DateTime.TryParseExact(TaskClientValue, DATE_FORMAT, Nothing, System.Globalization.DateTimeStyles.None, plannedDateParsed) Then
                    DateTime.TryParseExact(TaskClientValue, DATETIME_FORMAT, Nothing, System.Globalization.DateTimeStyles.None, plannedDateParsed)
                End If

                If plannedDateParsed <> Nothing Then
                    value = plannedDateParsed.ToString(DATE_FORMAT)

                    If value.IndexOf(" 00:00:00") > 0 Then
                        value = value.Replace(" 00:00:00", "")
                    End If

                    ' The time shown is the parsed hour and minute. A date-only value gives
                    ' "00:00", which the text box below renders as empty.
                    initTimeString = plannedDateParsed.Hour.ToString.PadLeft(2, "0"c) & ":" & plannedDateParsed.Minute.ToString.PadLeft(2, "0"c)
                Else
                    value = ""
                    initTimeString = ""
                End If


                ' A newsletter delivery that has already run shows its historical planned date and
                ' no time, instead of the current plan.
                If Task.IsNewsletterDeliveryTask AndAlso Task.IsAlreadyDone Then
                    Dim theValue = Task.GetPlannedDateHistory.ToString(DATE_FORMAT)
                    theValue = theValue.Replace(" 00:00:00", "")
                    writer.WriteAttribute("value", theValue)
                    initTimeString = ""
                Else
                    writer.WriteAttribute("value", value)
                End If

                writer.Write(" />")

                ' Hourly workflows get a drop-down preselected on initTime, which is the current
                ' hour or the planned hour; others get a free-text hour. At midnight initTime is
                ' 0, which matches no option from 1 to 24, so nothing is preselected.
                If Workflow.Hourly Then
                    writer.Write(" "c)
                    writer.Write(hourDropDown(Task.ObjWorkflowTaskId, initTime))
                Else
                    writer.Write("<input type='text' name='hour*" & Task.ObjWorkflowTaskId & "' size='5' maxlength='5' value='" & initTimeString.Replace("00:00", String.Empty) & "'>")
                End If

                ' The datepicker is bound by the field's id, with German day and month names,
                ' Monday as the first day, and a button image to open it.
                Dim calendarKid As String = _
                    String.Format(" <script  type='text/javascript' language='javascript'>$(document).ready(function() {{ $(""#{0}"").datepicker({{dateFormat: ""{1}"", changeMonth: true, changeYear: true, firstDay: 1, dayNames: ['Sonntag', 'Montag', 'Dienstag', 'Mittwoch', 'Donnerstag', 'Freitag', 'Samstag'], dayNamesMin: ['So', 'Mo', 'Di', 'Mi', 'Do', 'Fr', 'Sa'], monthNames: ['Januar', 'Februar', 'März', 'April', 'Mai', 'Juni', 'Juli', 'August', 'September', 'Oktober', 'November', 'Dezember'], monthNamesShort: ['Jan','Feb','März','Apr','Mai','Jun','Jul','Aug','Sep','Okt','Nov','Dez'], firstDay: 1, showOn: ""button"",buttonImage: ""img/icon/calendar.gif"",buttonImageOnly: true}});}});</script>", uiId, "dd.mm.yy")

                ' The field is found by name, and doDateValidation runs on load, keyup, change and
                ' blur, so that function must exist on the page.
                writer.WriteLine("<script type='text/javascript' language='javascript'>")
                writer.WriteLine("$(document).ready(function () {")
                writer.WriteLine("var txtDate = document.getElementsByName('" & name & "');")
                writer.WriteLine("doDateValidation($(txtDate));")
                writer.WriteLine("$(txtDate).keyup(function () {")
                writer.WriteLine("doDateValidation($(this));")
                writer.WriteLine("});")
                writer.WriteLine("$(txtDate).change(function () {")
                writer.WriteLine("doDateValidation($(this));")
                writer.WriteLine("});")
                writer.WriteLine("$(txtDate).blur(function () {")
                writer.WriteLine("doDateValidation($(this));")
                writer.WriteLine("});")
                writer.WriteLine("});")
                writer.WriteLine("</script>")

                writer.WriteLine(calendarKid)
            End If
            writer.WriteEndTag("td")
            writer.WriteLine()
            writer.Indent -= 1
            writer.WriteEndTag("tr")
            writer.WriteLine()
        End If
    End Sub

    'Render An Running Task Page:
    Public Sub RenderAdminHtml(ByVal writer As HtmlTextWriter)
        If writer Is Nothing Then Throw New ArgumentNullException("writer")
        writer.Write(Task.Name)
    End Sub

    ''' <summary>
    ''' The options run from 1:00 to 24:00 and carry no value attribute, so the browser posts the
    ''' option text, for example "14:00". An hour of 0 selects no option.
    ''' </summary>
    Friend Shared Function hourDropDown(ByVal taskId As Integer, ByVal hour As Integer) As String
        Dim tmp As String = ""
        Dim z As Integer
        Dim selectedFlag As String

        tmp = "<SELECT  name=hour*" & taskId & ">"
        For z = 1 To 24
            selectedFlag = ""
            If hour = z Then selectedFlag = "Selected"
            tmp = tmp & "<OPTION " & selectedFlag & "  >" & z & ":00</OPTION>"
        Next
        tmp &= "</SELECT>"
        Return tmp
    End Function

    Private Shared Function taskDropDown(ByVal task As Task) As String
        Dim tmp As String = ""
        Dim i As Integer
        ' A list is built only when Value2 contains ";". The loop starts at index 1, so the part
        ' before the first ";" is skipped: ";12;34" yields options for 12 and 34. Each id must lie
        ' between 0 and 999999, both exclusive, and each loads an Obj for its caption. CInt raises
        ' an exception for a non-numeric entry, including the empty one after a trailing ";".
        If InStr(task.Value2, ";") > 0 Then
            tmp = "<SELECT  name=drop*" & task.ObjWorkflowTaskId & ">"
            Dim entries As String() = Split(task.Value2, ";")
            For i = 1 To UBound(entries)
                If CInt(entries(i)) > 0 And CInt(entries(i)) < 999999 Then
                    Dim tmpObj As New Obj
                    tmpObj.Load(CInt(entries(i)))
                    tmp = tmp & "<OPTION value=" & entries(i) & "  >" & tmpObj.Caption & "</OPTION>"
                End If
            Next
            tmp = tmp & "</SELECT>"
        End If

        Return tmp
    End Function

    <CLSCompliant(False)> _
    Protected Function OpenSecureFtpConnection(ByVal server As String, _
                                            ByVal user As String, ByVal password As String, _
                                            ByVal connectionMode As String, ByVal encryptionMode As Integer, _
                                            ByRef ftpCon As EnterpriseDT.Net.Ftp.SecureFTPConnection) As Boolean
        Dim errorMessage = String.Empty
        Dim port = 0
        ' A "host:port" string is split at the colon. A port that is missing or not numeric stays
        ' 0, which leaves the connection's default port. A colon at position 0 is not split, and
        ' the error text of the inner overload is dropped.
        If server.IndexOf(":", StringComparison.OrdinalIgnoreCase) > 0 Then
            Dim serverParts = server.Split(":".ToCharArray())
            server = serverParts(0)
            If serverParts.Length > 1 Then Integer.TryParse(serverParts(1), port)
        End If

        Return OpenSecureFtpConnection(server, port, user, password, connectionMode, encryptionMode, ftpCon, errorMessage)
    End Function

    <CLSCompliant(False)> _
    Protected Function OpenSecureFtpConnection(ByVal server As String, ByVal port As Integer, _
                                            ByVal user As String, ByVal password As String, _
                                            ByVal connectionMode As String, ByVal encryptionMode As Integer, _
                                            ByRef ftpCon As EnterpriseDT.Net.Ftp.SecureFTPConnection, ByRef errorMessage As String) As Boolean
        errorMessage = String.Empty
        ' An existing connection is reused when server and user match. Otherwise it is closed and
        ' replaced; a changed password alone does not replace it.
        If ftpCon Is Nothing Then
            ftpCon = New EnterpriseDT.Net.Ftp.SecureFTPConnection()
        ElseIf server <> ftpCon.ServerAddress Or ftpCon.UserName <> user Then
            ftpCon.Close(True)
            ftpCon = New EnterpriseDT.Net.Ftp.SecureFTPConnection()
        End If

        Try
            If Not ftpCon Is Nothing Then
                ' An already connected object is not reconfigured, and the method returns True at
                ' once.
                If Not ftpCon.IsConnected Then
                    ftpCon.CommandEncoding = System.Text.Encoding.Default
                    ftpCon.UserName = user
                    ftpCon.Password = password
                    ftpCon.ServerAddress = server
                    If port > 0 Then ftpCon.ServerPort = port
                    If connectionMode = "active" Then
                        ftpCon.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.ACTIVE
                    Else
                        ftpCon.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.PASV
                    End If
                    ftpCon.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.BINARY
                    ftpCon.StrictReturnCodes = False
                    ftpCon.EventsEnabled = True

                    ' encryptionMode is cast directly to the protocol enum, so callers must pass
                    ' that enum's numeric value.
                    Dim prot = CType(encryptionMode, EnterpriseDT.Net.Ftp.FileTransferProtocol)
                    ftpCon.Protocol = prot
                    ftpCon.LicenseOwner = "YOUR_LICENSE_OWNER"
                    ftpCon.LicenseKey = "YOUR_LICENSE_KEY"
                    ' Both FTPS variants get automatic server validation and AutoSecure; every
                    ' other protocol gets neither.
                    If prot = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSExplicit Or prot = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSImplicit Then
                        ftpCon.ServerValidation = EnterpriseDT.Net.Ftp.SecureFTPServerValidationType.Automatic
                    Else
                        ftpCon.ServerValidation = EnterpriseDT.Net.Ftp.SecureFTPServerValidationType.None
                    End If

                    'Auto mode causes the session to switch between standard and secure data connections automatically depending on the socket type used for the control connection.
                    If prot = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSExplicit Or prot = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSImplicit Then
                        ftpCon.AutoSecure = True
                    Else
                        ftpCon.AutoSecure = False
                    End If

                    ftpCon.Connect()
                    WriteMessage("connected...")
                End If
            End If
        Catch ex As Exception
            ' On failure the message goes to errorMessage and the workflow log, and False is
            ' returned. ftpCon keeps the new, unconnected object.
            errorMessage = ex.Message
            WriteMessage("Error Open Connection to " & server & " port " & port.ToString() & " " & user)
            WriteMessage("Error: " & ex.Message)
            Return False
        End Try

        WriteMessage("Open Connection to " & server & " " & user)
        Return True
    End Function
End Class
