Imports System.Web
Imports Renmenex.Utility
Imports Renmenex.ContentUpdate.CUBusinessLogic

''' <summary>
''' Call from browser, proxy or webService
''' </summary>
Public Class Scheduler
    Inherits System.Web.UI.Page

#Region " Web Form Designer generated code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        If Me.Session IsNot Nothing Then
            Dim test = Me.Session.SessionID
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Picks the workflow set from the "hourly" query value: "1" gives the hourly list, "2" the
    ''' minute list, and anything else or a missing value the active list. It then runs them one
    ''' after another or each on its own thread, depending on the EnableAsyncScheduleTask setting.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim adm As New WorkflowAdmin

            Dim workflowList As Workflows
            ' Only "1" and "2" write a heading line; the default branch writes none before the
            ' count.
            If Request.QueryString("hourly") = "1" Then
                Response.Write("Hourly Check  <br>")
                workflowList = adm.HourlyWorkflows
            ElseIf Request.QueryString("hourly") = "2" Then
                Response.Write("Minute Check  <br>")
                workflowList = adm.MinuteWorkflows
            Else
                workflowList = adm.ActiveWorkflows
            End If

            Dim isUseAsync As Boolean = False

            Dim isEnableAsync As String = Utility.GetSettingValue("EnableAsyncScheduleTask")

            ' Threading is turned on only when the setting is "1" or "true" in any letter case; a
            ' missing, empty or other value such as "yes" keeps the sequential path.
            If (Not String.IsNullOrEmpty(isEnableAsync)) Then
                If (isEnableAsync.Equals("1", StringComparison.OrdinalIgnoreCase) Or isEnableAsync.Equals("true", StringComparison.OrdinalIgnoreCase)) Then
                    isUseAsync = True
                End If
            End If

            Response.Write("Aktive Workflows:" & workflowList.Count & "<br>")

            If (Not isUseAsync) Then
                Call NormalScheduler(workflowList)
            Else
                Call AsyncScheduler(workflowList)
            End If

        Catch tae As Threading.ThreadAbortException
            ' A ThreadAbortException is reported only in the page output and is not written to the
            ' error log file.
            Response.Write("<br/> Thread abort " + tae.Message)
        Catch ex As Exception
            ' Any other failure appends the message, plus the full inner exception text when there
            ' is one, to the log file under the site root, then writes a fixed error text; the
            ' HTTP status code itself is not changed here.
            Dim innnerErrrorString As String = ""
            If (ex.InnerException IsNot Nothing) Then
                innnerErrrorString = ex.InnerException.ToString()
            End If
            WriteLog("~/log/errorLog.txt", ex.Message, innnerErrrorString)
            Response.Write(System.Web.HttpContext.Current.Request.Url.ToString() + "<br/>")
            Response.Write("Result from scheduler call: <br/>")
            Response.Write("The remote server returned an error: (500) Internal Server Error <br/>")
            Response.Write("The message error had been writed in path : (your web root)/log/errorLog.txt ")
            Response.Flush()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the workflows in list order on the request thread, so no lock is taken here; a workflow
    ''' that throws is logged and reported, and the loop goes on with the next one.
    ''' </summary>
    Private Sub NormalScheduler(activeWorkflows As Workflows)
        '' Just execute one by one workflow
        For Each wf As Workflow In activeWorkflows
            DevLog.Write("Scheduler", String.Format("Start workflow '{0}': ObjId={1}, WorkflowId={2} ", wf.Name, wf.ObjId, wf.Id))
            Response.Write("objid:" & wf.ObjId & " workflowid :" & wf.Id & "<br/>")
            Try
                Try
                    wf.Execute()
                    Response.Write(wf.WorkflowInfo.Info)
                Catch ex As Exception
                    DevLog.WriteException(ex, "Scheduler")
                    Response.Write(ex.Message & "<br/>")
                End Try
            Finally
                ' Placed in Finally so the end entry is logged whether Execute succeeded or threw.
                DevLog.Write("Scheduler", String.Format("End workflow '{0}': ObjId={1}, WorkflowId={2} ", wf.Name, wf.ObjId, wf.Id))
            End Try

            ' flush response after execute each workflow
            Try
                ' Flushing after each workflow sends progress to the caller as it happens; a flush
                ' that fails is only logged, so the remaining workflows still run.
                Response.Flush()
            Catch ex As Exception
                DevLog.Write("Scheduler", String.Format("Response.Flush(): {0}", ex.Message))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Shared by the worker threads and the polling loop so that their writes to the single
    ''' Response object do not interleave.
    ''' </summary>
    Private ReadOnly _responseLock As New Object()

    ''' <summary>
    ''' Starts one thread per workflow, then polls once a second until every thread has ended or has
    ''' been judged stopped. Only then does it write the closing line and flush, so the request
    ''' stays open while the threads work.
    ''' </summary>
    Private Sub AsyncScheduler(activeWorkflows As Workflows)
        Dim ThreadList As New List(Of Threading.Thread)()

        '' create thread and add to threadList then start thread
        For Each wf As Workflow In activeWorkflows

            DevLog.Write("Scheduler", String.Format("Start workflow '{0}': ObjId={1}, WorkflowId={2}, IsAsync={3}, at {4:dd/MM/yyyy hhmmss} ", wf.Name, wf.ObjId, wf.Id, IsAsync.ToString(), DateTime.Now))
            SyncLock _responseLock
                Response.Write(String.Format("<br/> objid: {0} , workflowid : {1}  , isAsync :  {2} , at: {3:dd/MM/yyyy hhmmss} <br/>", wf.ObjId, wf.Id, "True", DateTime.Now))
            End SyncLock

            Dim aThread As New Threading.Thread(New Threading.ThreadStart(Sub() ExecuteWorkflow(wf, True)))
            ' The thread name is how CheckWorkflowIsStop maps a live thread back to its workflow;
            ' when names repeat, the first workflow in the list with that name is the one checked.
            aThread.Name = wf.Name

            ThreadList.Add(aThread)
            aThread.Start()
        Next


        ' Counts polling passes: it runs 0,1,…,5 and then cycles 1..5, so the stop check at 5
        ' first happens on the sixth pass and then on every fifth pass, about every five seconds
        ' given the one-second sleep.
        Dim minuteCount As Integer = 0

        Do
            Dim isAllCompleted As Boolean = True

            ' A pass stops at the first live thread not judged stopped and leaves later threads
            ' for the next pass; a live thread judged stopped is skipped and counts as finished.
            For Each oneThread As Threading.Thread In ThreadList
                If oneThread.IsAlive Then
                    ''check if any thread still running then wait completed
                    Dim isStop As Boolean = False

                    If (minuteCount = 5) Then
                        '' every 5 rounds check if user stop manually workflow 
                        isStop = CheckWorkflowIsStop(oneThread.Name, activeWorkflows)
                    End If

                    If (Not isStop) Then

                        isAllCompleted = False
                        '' exit "for each thread in thread list"
                        Exit For
                    End If

                    Try

                        If oneThread.IsAlive And oneThread.ThreadState = Threading.ThreadState.Running Then

                        End If

                    Catch tae As Threading.ThreadAbortException
                        Response.Write("<br/> Manually thread abort because workflow stop running: " + tae.Message)
                    End Try


                End If
            Next

            If isAllCompleted Then
                SyncLock _responseLock
                    Response.Write(String.Format("<br/> IsAllCompleted :  at {0:dd/MM/yyyy hh:mm:ss}", DateTime.Now))
                End SyncLock
                ''exit "do while"
                Exit Do
            End If

            ' The one-second sleep between passes keeps the wait loop from spinning.
            Threading.Thread.Sleep(1000)

            If minuteCount = 5 Then
                ''reset
                minuteCount = 1
            Else
                minuteCount += 1
            End If
        Loop

        SyncLock _responseLock
            ' Taken under the lock because a thread whose workflow was judged stopped may still be
            ' alive and writing.
            Response.Write("<br/> End process Workflows scheduler ")
            FlushResponse()
        End SyncLock
    End Sub

    Private Sub FlushResponse()
        Try
            Response.Flush()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a workflow whose name matches the thread's (ignoring case) has a
    ''' WorkflowInfo Id above zero and CheckWorkflowInfoIsRunning reports that record as not
    ''' running; no matching name, or an Id of zero or less, gives False.
    ''' </summary>
    Private Function CheckWorkflowIsStop(workflowName As String, workflowList As Workflows) As Boolean
        Dim isStop As Boolean = False
        For Each wf As Workflow In workflowList
            If (wf.Name.Equals(workflowName, StringComparison.OrdinalIgnoreCase)) Then
                'check if workflow info Id > 0 ( workflow is running ) but infoid is deleted 
                Dim workflowInfoId As Integer = wf.WorkflowInfo.Id
                If (workflowInfoId > 0) Then
                    Dim isRunning As Boolean = wf.CheckWorkflowInfoIsRunning(workflowInfoId)
                    If (Not isRunning) Then
                        isStop = True
                    End If
                End If

                Exit For
            End If
        Next

        Return isStop
    End Function

    ''' <summary>
    ''' Thread body for one workflow: every Response write is taken under _responseLock, and the
    ''' start line is flushed before Execute so it reaches the caller even when the workflow runs
    ''' long. Failures are logged together with the async flag and are not rethrown, so they do not
    ''' reach the polling loop.
    ''' </summary>
    Private Sub ExecuteWorkflow(currentWorkflow As Workflow, isAsyncScheduler As Boolean)
        ' log start workflow
        Try
            ' first level
            Try
                SyncLock _responseLock
                    Response.Write(String.Format("<br/>Start execute workflow '{0}': ObjId={1}, WorkflowId={2} <br/>", currentWorkflow.Name, currentWorkflow.ObjId, currentWorkflow.Id))
                    FlushResponse()
                End SyncLock
                currentWorkflow.Execute()
                ' success
                SyncLock _responseLock
                    Response.Write(String.Format("<br/>Execute success workflow '{0}': ObjId={1}, WorkflowId={2} <br/>", currentWorkflow.Name, currentWorkflow.ObjId, currentWorkflow.Id))
                    Response.Write(currentWorkflow.WorkflowInfo.Info)
                    Response.Write("<br/>")
                End SyncLock
            Catch ex As Exception
                DevLog.Write("Error [Scheduler.ExecuteWorkflow]", String.Format(" workflow '{0}': ObjId={1}, WorkflowId={2}, IsAsync={3} ", currentWorkflow.Name, currentWorkflow.ObjId, currentWorkflow.Id, isAsyncScheduler.ToString()))
                DevLog.WriteException(ex, "Scheduler")
                SyncLock _responseLock
                    Response.Write(String.Format("<br/>Execute fail workflow '{0}': ObjId={1}, WorkflowId={2} <br/>", currentWorkflow.Name, currentWorkflow.ObjId, currentWorkflow.Id))
                    Response.Write(ex.Message & "<br/>")
                End SyncLock
            End Try
        Finally
            DevLog.Write("Scheduler", String.Format("End workflow '{0}': ObjId={1}, WorkflowId={2} ", currentWorkflow.Name, currentWorkflow.ObjId, currentWorkflow.Id))
        End Try
        ' flush response after execute each workflow
        Try
            SyncLock _responseLock
                Response.Flush()
            End SyncLock
        Catch ex As Exception
            DevLog.Write("Scheduler", String.Format("Response.Flush(): {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' write log
    ''' defined as ~/log/errorLog.txt
    ''' </summary>
    ''' <param name="filePath">file path</param>
    ''' <param name="errorString">error string</param>
    Public Sub WriteLog(ByVal filePath As String, ByVal errorString As String, ByVal innnerErrrorString As String)
        ' Maps a virtual path such as "~/log/errorLog.txt" to a physical path under the site root
        ' before appending.
        Dim fullLogFilePath As Object = Server.MapPath(filePath)
        Dim fullErrorString As String = Me.GetFullErrorString(errorString, innnerErrrorString)
        Dim errorInfo As String = ""

        Renmenex.Utility.CUFile.__AppendFromString(fullLogFilePath, fullErrorString, errorInfo)

    End Sub

    ''' <summary>
    ''' get full error string
    ''' </summary>
    ''' <returns>full error string</returns>
    Private Function GetFullErrorString(ByVal errorString As String, ByVal innnerErrrorString As String) As String
        Dim fullErrorString As String = ""
        ' Example: errorString "Timeout" with an empty inner string gives a line break, the dashed
        ' header with the current time, another line break and "Error: Timeout"; the "hh" format
        ' is a 12-hour clock with no AM/PM marker.
        fullErrorString = vbCrLf + "---------- Error Log when Excute Sheduler ( " + DateTime.Now.ToString("dd/MM/yyyy hh:mm") + " )------------------"
        fullErrorString = fullErrorString + vbCrLf + "Error: " + errorString
        If (Not String.IsNullOrEmpty(innnerErrrorString)) Then
            fullErrorString = fullErrorString + vbCrLf + innnerErrrorString
        End If

        Return fullErrorString

    End Function

End Class
