' Records one run of a workflow in the WorkflowInfo table and its detail rows, and keeps an
' in-memory copy of the messages. The constructor copies the workflow, object and contact ids.
' CreateNewInfo must come next: the stored procedure returns the row id, the object is marked
' running and the delivery tracer is created. While the run is active, WriteMessage and
' WriteMessageDebug add timestamped lines in memory and insert them as detail rows. SetEnd closes
' the row, updates the monitor table in the statistics database, has Utility merge the detail
' rows, and always writes a devLog entry. Info and IsRunning reload the row from the database
' while the run is active or no id is known.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports Microsoft.ApplicationBlocks.Data


''' <summary>
''' The value goes into a Bit parameter in InsertInfoDetail, where Info is 0 and DebugInfo is 1; a
''' third member would not fit a bit.
''' </summary>
Public Enum WorkflowInfoType
    Info = 0
    DebugInfo = 1
End Enum


''' <summary>
''' Writes trace info into the database
''' </summary>
Public Class WorkflowInfo


    ''' <summary>
    ''' Database id of the WorkflowInfo row; it is 0 until CreateNewInfo or loadInfo sets it, and
    ''' while it is 0 loadInfo finds the row by object and workflow instead.
    ''' </summary>
    Private mId As Integer
    Private mObjId As Integer
    Private mWorkflowId As Integer
    Private mInfo As String = String.Empty
    Private mInfoDebug As String = String.Empty
    ''' <summary>
    ''' Decides whether WriteMessage and SetEnd act, and makes Info and IsRunning query the database
    ''' on every read while it is True.
    ''' </summary>
    Private mIsRunning As Boolean
    Private mStartDate As DateTime
    Private mEndDate As DateTime
    Private mContactId As Integer
    Private mTask As Task

    ''' <summary>
    ''' Keys are newsletterID-langID-type and values are the messages given to AddDelivery; it is
    ''' Nothing until CreateNewInfo, so AddDelivery and IsDeliveryExists need that call first.
    ''' </summary>
    Private mDeliveryTracer As Dictionary(Of String, String)


    ''' <summary>
    ''' Initializes a new instance of the WorkflowInfo class.
    ''' 
    ''' </summary>
    ''' <param name="workflow">Workflow object</param>
    ''' <remarks>
    ''' This function should be called at the start of the information itself 
    ''' </remarks>
    Public Sub New(ByVal workflow As Workflow)


        ' A Nothing workflow leaves all three ids at 0, so a later loadInfo searches for obj_id 0
        ' and workflow_id 0.
        If Not workflow Is Nothing Then
            mWorkflowId = workflow.Id
            mObjId = workflow.ObjId
            mContactId = workflow.ContactId
        End If

    End Sub


    ''' <summary>
    ''' Creates a new Info 
    ''' </summary>
    Public Sub CreateNewInfo()

        ' SqlParameter(3) declares four slots, indexes 0 to 3, one of them the output id.
        Dim params As SqlParameter() = New SqlParameter(3) {}

        params(0) = New SqlParameter("@WorkflowId", SqlDbType.Int)
        params(0).Value = mWorkflowId
        params(1) = New SqlParameter("@ObjId", SqlDbType.Int)
        params(1).Value = mObjId
        params(2) = New SqlParameter("@ContactId", SqlDbType.Int)
        params(2).Value = mContactId
        params(3) = New SqlParameter("@Id", SqlDbType.Int)
        params(3).Direction = ParameterDirection.Output

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "AddWorkflowInfo", params)

        ' The output @Id set by the stored procedure becomes the row id that every later detail
        ' insert and update uses.
        mId = CType(params(3).Value, Integer)
        mInfo = ""
        mInfoDebug = ""
        ' Setting running here is what lets WriteMessage and SetEnd do their work.
        mIsRunning = True

        'Init Delivery Trace List
        mDeliveryTracer = New Dictionary(Of String, String)

    End Sub

    ''' <summary>
    ''' WorkflowInfoId
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal value As Integer)
            mId = value
        End Set
    End Property

    Public ReadOnly Property DeliveryTracer As Dictionary(Of String, String)
        Get
            Return mDeliveryTracer
        End Get
    End Property

    ''' <summary>
    ''' Adds newsletter ID to the delivery trace
    ''' </summary>
    Public Sub AddDelivery(ByVal newsletterID As Integer, ByVal langID As Integer, ByVal type As DeliveryType, Optional ByVal message As String = "")
        ' String.Format writes the enum by name, so newsletter 12, language 1 and
        ' DeliveryType.Newsletter give the key "12-1-Newsletter".
        Dim key As String = String.Format("{0}-{1}-{2}", newsletterID, langID, type)
        ' Dictionary.Add throws if the same newsletter, language and type were already added, so
        ' callers can check IsDeliveryExists first.
        mDeliveryTracer.Add(key, message)
    End Sub

    ''' <summary>
    ''' Checks whether given newsletter ID has already been sent
    ''' </summary>
    Public Function IsDeliveryExists(ByVal newsletterID As Integer, ByVal langID As Integer, ByVal type As DeliveryType) As Boolean
        ' Builds the key exactly as AddDelivery does; the two formats must stay identical for
        ' lookups to match.
        Dim key As String = String.Format("{0}-{1}-{2}", newsletterID, langID, type)
        If mDeliveryTracer.ContainsKey(key) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Information
    ''' </summary>
    Public ReadOnly Property Info() As String
        Get

            ' While the run is active or no id is known, the in-memory text is replaced by the
            ' text the database function builds from the detail rows; once finished, the cached
            ' text is returned.
            If mIsRunning Or mId = 0 Then
                loadInfo()
            End If

            Return mInfo

        End Get
    End Property

    ''' <summary>
    ''' Start date (read only)
    ''' </summary>
    Public ReadOnly Property StartDate() As DateTime
        Get
            Return mStartDate
        End Get
    End Property

    ''' <summary>
    ''' determines whether or not the workflowInfo is running
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get

            ' Same reload rule as Info, so a row set to running=0 in the database reads as not
            ' running on the next access.
            If mIsRunning Or mId = 0 Then
                loadInfo()
            End If

            Return mIsRunning

        End Get
    End Property

    ''' <summary>
    ''' Writes a message to the workflowinfo detail.
    ''' </summary>
    ''' <param name="message">info text</param>
    Public Sub WriteMessage(ByVal message As String)

        Try

            ' Messages written before CreateNewInfo or after SetEnd are dropped, both in memory
            ' and in the database.
            If mIsRunning Then

                ' Each line is the local long time, a space, the message and a newline.
                Dim logTmp As String = Now.ToLongTimeString & " " & message & System.Environment.NewLine
                mInfo += logTmp

                ' UPDATE CodePlex 7486: Workflows/Workflow_Info Verbesserungen
                InsertInfoDetail(logTmp, WorkflowInfoType.Info)
            End If

        Catch ex As Exception

            ' Any failure, including one from the detail insert, is logged and not rethrown, so
            ' writing a message cannot stop the workflow.
            DevLog.Write("WorkflowInfo.vb", "WorkflowInfo.WriteMessage", String.Format("WorkflowInfoId={0}", mId), ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Writes a message to the debug information.
    ''' </summary>
    ''' <param name="message">info text</param>
    Public Sub WriteMessageDebug(ByVal message As String)

        Try

            ' Unlike WriteMessage there is no running check, so debug lines are stored even before
            ' CreateNewInfo, against id 0, or after SetEnd.
            Dim logTmp As String = Now.ToLongTimeString & " " & message & System.Environment.NewLine
            mInfoDebug += logTmp

            ' UPDATE Codeplex 7486: Workflows/Workflow_Info Verbesserungen
            InsertInfoDetail(logTmp, WorkflowInfoType.DebugInfo)

        Catch ex As Exception

            DevLog.Write("WorkflowInfo.vb", "WorkflowInfo.WriteMessageDebug", String.Format("WorkflowInfoId={0}", mId), ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' is called at the end of the information itself 
    ''' =>Is to be saved at the workflowInfo - Table
    ''' </summary>
    Public Sub SetEnd()

        ' This text reaches devLog unchanged when the run was not active, because only the update
        ' path or an error replaces it.
        Dim strComment As String = "Sollte ueberschrieben werden"
        Dim sqlQuery As String
        Try

            Dim SqlParam As SqlParameter() = New SqlParameter(1) {}

            If mIsRunning Then

                ' The same end time goes to the WorkflowInfo row and into the devLog attributes.
                mEndDate = Now

                SqlParam(0) = New SqlParameter("@WorkflowInfoId", SqlDbType.Int)
                SqlParam(0).Value = mId
                SqlParam(1) = New SqlParameter("@EndDate", SqlDbType.DateTime)
                SqlParam(1).Value = mEndDate

                sqlQuery = "Update WorkflowInfo Set running=0, enddate=@EndDate Where workflowInfo_id=@WorkflowInfoId"
                strComment = sqlQuery

                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlQuery, SqlParam)

                ' Order matters: the row is closed first, then the monitor row, then the detail
                ' merge, then the temporary deliveries are deleted.
                LogEndInfoToWorkflowMonitor()

                'in der WorkflowInfo-Detail Tabelle kommen alle Aktivitaeten vor. Die sollen in den WorkflowInfo-Sql-Statement zusammengebaut werden:
                Utility.UpdateWorkflowInfoFromWorkflowInfoDetail(mId)

                'Remove temporary deliveries
                If Not mDeliveryTracer Is Nothing Then
                    For Each _key As KeyValuePair(Of String, String) In mDeliveryTracer
                        ' The test is >= 0, so a message that begins with "DeliveryID=" is
                        ' included. Example: "Sent DeliveryID=42" deletes delivery 42. Any text
                        ' after the number makes CInt throw, which stops the remaining
                        ' deletes.
                        If _key.Value.IndexOf("DeliveryID=") >= 0 Then
                            Dim _tmp As String = _key.Value.Substring(_key.Value.IndexOf("DeliveryID="))
                            _tmp = _tmp.Replace("DeliveryID=", "")
                            Delivery.DeleteTemporaryDelivery(CInt(_tmp))
                        End If
                    Next
                End If

            End If

            ' If any step above throws, this line is skipped and the run stays marked running, so
            ' a later SetEnd repeats the whole sequence.
            mIsRunning = False

        Catch ex As Exception
            strComment = ex.Message

            ' Stored as a debug detail row, since WriteMessageDebug has no running check.
            WriteMessageDebug("[WorkflowInfo.SetEnd] function error:" & ex.Message)

        End Try

        ' Runs whether or not the first block failed, writing the state reached plus either the
        ' update SQL, the error text or the default text; its own errors are ignored.
        Try

            Dim myParam(4) As SqlParameter

            myParam(0) = New SqlParameter("@aArea", SqlDbType.NVarChar)
            myParam(0).Value = "WorkflowInfo"
            myParam(1) = New SqlParameter("@aClass", SqlDbType.NVarChar)
            myParam(1).Value = "SetEnd"
            myParam(2) = New SqlParameter("@aFile", SqlDbType.NVarChar)
            myParam(2).Value = "Workflow.vb"
            myParam(3) = New SqlParameter("@aAttributes", SqlDbType.NVarChar)
            ' For a finished run with id 42 this gives "mIsRunning: False ~ WorkflowInfoId: 42 ~
            ' EndDate: " followed by the end time, or the default date if the run was not active.
            myParam(3).Value = "mIsRunning: " & mIsRunning & " ~ WorkflowInfoId: " & mId & " ~ EndDate: " & mEndDate
            myParam(4) = New SqlParameter("@aValue", SqlDbType.Text)
            myParam(4).Value = strComment

            Dim sqlDevlog As String = " INSERT INTO [devLog] ([Area], [Class], [File], [Attributes], [Value]) VALUES (@aArea, @aClass, @aFile, @aAttributes, @aValue)"
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlDevlog, myParam)

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' is called at the end of the information itself 
    ''' =>Is to be saved at the workflowInfo - Table
    ''' </summary>
    Public Sub SetEnd(ByVal _aTask As Task)

        ' Same steps as SetEnd() without a task, except that it marks the task done, writes an end
        ' message with the task name, and deletes no temporary deliveries.
        Dim strComment As String = "Sollte ueberschrieben werden"

        Try

            Dim SqlParam As SqlParameter() = New SqlParameter(1) {}

            If mIsRunning Then

                mEndDate = Now

                SqlParam(0) = New SqlParameter("@WorkflowInfoId", SqlDbType.Int)
                SqlParam(0).Value = mId
                SqlParam(1) = New SqlParameter("@EndDate", SqlDbType.DateTime)
                SqlParam(1).Value = mEndDate

                Dim sqlQuery As String = "Update WorkflowInfo Set running=0, enddate=@EndDate Where workflowInfo_id=@WorkflowInfoId"
                strComment = sqlQuery

                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlQuery, SqlParam)

                LogEndInfoToWorkflowMonitor()

                ' Done runs before the detail merge, so if it throws, the merge and the end
                ' message are skipped and the run stays marked running.
                _aTask.Done()

                'in der WorkflowInfo-Detail Tabelle kommen alle Aktivitaeten vor. Die sollen in den WorkflowInfo-Sql-Statement zusammengebaut werden:
                Utility.UpdateWorkflowInfoFromWorkflowInfoDetail(mId)

                ' Written while the run is still marked running, so it is kept; it is inserted
                ' after UpdateWorkflowInfoFromWorkflowInfoDetail has already run.
                WriteMessage("End " & _aTask.Name)

            End If

            mIsRunning = False

        Catch ex As Exception

            strComment = ex.Message

            WriteMessageDebug("[WorkflowInfo.SetEnd] function error:" & ex.Message)

        End Try

        Try

            Dim myParam(4) As SqlParameter
            myParam(0) = New SqlParameter("@aArea", SqlDbType.NVarChar)
            myParam(0).Value = "WorkflowInfo"
            myParam(1) = New SqlParameter("@aClass", SqlDbType.NVarChar)
            myParam(1).Value = "SetEnd"
            myParam(2) = New SqlParameter("@aFile", SqlDbType.NVarChar)
            myParam(2).Value = "Workflow.vb"
            myParam(3) = New SqlParameter("@aAttributes", SqlDbType.NVarChar)
            myParam(3).Value = "mIsRunning: " & mIsRunning & " ~ WorkflowInfoId: " & mId & " ~ EndDate: " & mEndDate
            myParam(4) = New SqlParameter("@aValue", SqlDbType.Text)
            myParam(4).Value = strComment

            Dim sqlDevlog As String = " INSERT INTO [devLog] ([Area], [Class], [File], [Attributes], [Value]) VALUES (@aArea, @aClass, @aFile, @aAttributes, @aValue)"
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlDevlog, myParam)

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Load the Information 
    ''' </summary>
    Private Sub loadInfo()
        Try

            Dim sqlQuery As String = "SELECT TOP 1 workflowInfo_id, obj_id, workflow_id, startdate, enddate, " & _
                                     "dbo.udfn_Get_WorkflowInfo_Detail (workflowInfo_id, 0) info, contact_id, running " & _
                                     "FROM WorkflowInfo  "

            ' With a known id the row is read directly; otherwise the newest run for this object
            ' and workflow is taken, which also sets mId.
            If mId > 0 Then
                sqlQuery += " WHERE workflowInfo_id = " & mId
            Else
                sqlQuery += " WHERE obj_id = " & mObjId & " And workflow_id = " & mWorkflowId
            End If
            ' The descending order with TOP 1 picks the most recent run when several rows match.
            sqlQuery += " Order by workflowInfo_id Desc "

            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sqlQuery)

            ' With no matching row every field keeps its value, so mId stays 0 and the next read
            ' queries again.
            If dr.Read Then
                mId = CInt(dr("workflowInfo_id"))
                mObjId = CInt(dr("obj_id"))
                mWorkflowId = CInt(dr("workflow_id"))
                mInfo = dr("info").ToString
                mStartDate = CDate(dr("startdate"))
                mContactId = CInt(dr("contact_id"))
                mIsRunning = CBool(dr("running"))
            End If
            dr.Close()

        Catch ex As Exception

            ' Failures are logged with the ids used and not rethrown, so the property then returns
            ' the values already held.
            DevLog.Write("WorkflowInfo.vb", "WorkflowInfo.loadInfo", String.Format("WorkflowInfoId={0}; obj_id={1}; workflow_id={2}", mId, mObjId, mWorkflowId), ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Creates a new Info detail entry for this workflow info
    ''' </summary>
    Private Sub InsertInfoDetail(ByVal message As String, ByVal infoType As WorkflowInfoType)

        Dim params As SqlParameter() = New SqlParameter(2) {}

        params(0) = New SqlParameter("@WorkflowInfoId", SqlDbType.Int)
        params(0).Value = mId
        params(1) = New SqlParameter("@Info", SqlDbType.NVarChar, 2000)
        params(1).Value = message
        params(2) = New SqlParameter("@infoType", SqlDbType.Bit)
        ' The enum value fills a Bit, so Info is stored as 0 and DebugInfo as 1.
        params(2).Value = infoType

        'UPDATE CodePlex 7486: Workflows/Workflow_Info Verbesserungen
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_Insert_WorkflowInfo_Detail", params)

    End Sub

    ''' <summary>
    ''' nach dem Beenden vom Instanz soll immer ueberpruefen ob den Eintrag am CU_Stat - Datenbank gibt
    ''' </summary>
    Public Sub LogEndInfoToWorkflowMonitor()

        Dim SqlParam As SqlParameter() = New SqlParameter(1) {}

        SqlParam(0) = New SqlParameter("@End_DateTime", SqlDbType.DateTime)
        SqlParam(0).Value = Date.Now
        SqlParam(1) = New SqlParameter("@WorkflowInfo_id", SqlDbType.NVarChar)
        SqlParam(1).Value = Id

        ' Marks the monitor row of this run with Status 1 and the current time, using the separate
        ' statistics connection.
        Dim sqlQuery As String = "Update WFMon_WorkflowState Set Status=1,End_DateTime=@End_DateTime Where WorkflowInfo_id=@WorkflowInfo_id"

        ' Errors are ignored with no logging, so SetEnd goes on even when the statistics database
        ' cannot be reached.
        Try
            SqlHelper.ExecuteNonQuery(Utility.ConnStringCUStats, CommandType.Text, sqlQuery, SqlParam)

        Catch ex As Exception

        End Try

    End Sub

End Class
