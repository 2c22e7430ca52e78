' Publishes a workflow object as a JSON file and logs each write it makes in the database. OnStart
' runs only when the DataExchangeEnable setting is true and the task's checkbox rules allow it. It
' reads the object's DataExchange field to choose between the task's configured action and a
' delete, resolves the target folder and web, then hands off to SaveJsonFile. SaveJsonFile gets
' the JSON by requesting a template URL through GenerateJsonContent, compares it with any existing
' file, writes it and records the action through SaveActionLog. The other shared methods open
' their own connection from Utility.ConnString, call one stored procedure or function, and send
' failures caught in their Try blocks to DevLog.
Imports System.Data
Imports System.Data.SqlClient
Imports Renmenex.Utility
Imports System.IO
Imports System.Web
Imports System.Text
Imports Renmenex.Contact
Imports Newtonsoft.Json

Public Class DataExchange
    Inherits ProcessBase

#Region "Methods overrided"
    ''' <summary>
    ''' Every step of the body sits inside the Try, so failures in setting lookup, enum parsing,
    ''' path mapping or file work are only written to DevLog and the workflow step itself does not
    ''' fail.
    ''' </summary>
    Public Overrides Sub OnStart()

        Try

            'do nothing if no dataexchange setting 
            If Not UtilCommon.IsSettingTrue("DataExchangeEnable") Then Return
            Dim currentObj As New Obj
            currentObj = Task.Workflow.Obj

            Dim chName As String = "DataExchange"
            ' Runs when the task has no checkbox or its checkbox is ticked; Not binds to CheckBox
            ' alone, before Or is applied.
            If Not Task.CheckBox Or Task.Checked Then

                ' A missing DataExchange field, or one whose Id is 0 or less, leaves the step
                ' doing nothing.
                If Not currentObj.Fields(chName) Is Nothing AndAlso currentObj.Fields(chName).Id > 0 Then
                    ' Checkbox value could be 1/0 or True/False
                    Dim actionType As ExchangeActionType
                    ' Any value other than "1" or "true" (in any letter case) turns the step into a delete.
                    If currentObj.Fields(chName).Value.Equals("1") Or currentObj.Fields(chName).Value.Equals("true", StringComparison.OrdinalIgnoreCase) Then
                        ' Task.Value2 must hold an ExchangeActionType member name or number;
                        ' Enum.Parse is case-sensitive here and throws on anything else, which
                        ' ends in the Catch below.
                        actionType = [Enum].Parse(GetType(ExchangeActionType), Task.Value2)
                    Else
                        actionType = ExchangeActionType.Delete
                    End If

                    Dim currentWeb As Web = currentObj.Web
                    Dim webId As Integer = 0
                    ' Value3 is passed on to SaveJsonFile as its templateUrl, the address the JSON
                    ' content is requested from.
                    Dim folderName = Task.Value3
                    Dim storedPath As String = Task.Value4
                    'convert to absolute path for IO purpose
                    If Not storedPath.StartsWith("~") Then
                        ' A stored path such as /exchange becomes ~/exchange so MapPath resolves
                        ' it from the application root; a path already starting with ~ is kept.
                        storedPath = "~" + storedPath
                    End If
                    ' MapPath needs a current HTTP request; outside one HttpContext.Current is
                    ' Nothing and the call throws into the Catch.
                    storedPath = HttpContext.Current.Server.MapPath(storedPath)
                    ' An empty or non-numeric Value1 falls back to the object's own web; a number
                    ' such as 12 selects web 12 instead.
                    If Not Integer.TryParse(Task.Value1, webId) Then webId = currentObj.WebId
                    ' The web is reloaded only when it differs from the one already attached to
                    ' the object.
                    If currentWeb.Id <> webId Then currentWeb.Load(webId)

                    'start update to json files and log to CU_DataExchange_Content table
                    DataExchange.SaveJsonFile(currentWeb, currentObj, folderName, storedPath, actionType)

                End If
            End If

        Catch ex As Exception
            DevLog.Write("DataExchange", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Generate json content
    ''' </summary>
    Public Shared Function GenerateJsonContent(ByVal webId As Integer, ByVal objId As Integer, ByVal templateUrl As String, ByVal exchangeActionStatus As ExchangeActionStatus) As String

        ' The status is formatted by its enum name, so template T with web 5, object 42 and status
        ' Modified gives T?webId=5&objId=42&action=Modified.
        Dim __url As String = String.Format("{0}?webId={1}&objId={2}&action={3}", templateUrl, webId, objId, exchangeActionStatus)
        Dim sourceCode As String = String.Empty
        Dim charSet As String = String.Empty

        ' Whatever text __GetString leaves in sourceCode becomes the JSON content that
        ' SaveJsonFile compares and writes.
        Renmenex.Utility.CUWebPage.__GetString(__url, sourceCode, charSet)

        Return sourceCode
    End Function

    ''' <summary>
    ''' write content into json file
    ''' </summary>
    Public Shared Function SaveJsonFile(ByVal web As Web, ByVal obj As Obj, ByVal templateUrl As String, ByVal storedFolderPath As String, ByVal exchangeActionType As ExchangeActionType) As Boolean

        Dim JsonContent As String = String.Empty
        ' Each object has one file named by its Id, e.g. object 42 gives 42.json, so repeated runs
        ' replace the same file.
        Dim jsonFileName As String = String.Format("{0}.json", obj.Id.ToString)
        Dim filePathName As String = Path.Combine(storedFolderPath, jsonFileName)
        ' Existence is checked before the folder is created, and this answer decides between New
        ' and Modified or Deleted below.
        Dim isFileExist As Boolean = IO.File.Exists(filePathName)
        ' Stays True when there is no earlier file, so in that case a non-delete reply is written
        ' unless it holds the inactive marker.
        Dim isContentModified As Boolean = True
        ' Creating the folder up front lets WriteAllText succeed the first time a new folder is
        ' used.
        If Not Directory.Exists(storedFolderPath) Then Directory.CreateDirectory(storedFolderPath)

        ' Status for an object that has no file yet; overwritten below when a file exists.
        Dim actionStatus As ExchangeActionStatus = ExchangeActionStatus.[New]
        ' Stays Nothing except in the delete case, where it carries the time the delete is logged.
        Dim deleteDate As Nullable(Of Date) = Nothing

        ' With a file: a delete becomes Deleted unless the database already reports it deleted,
        ' anything else becomes Modified. Without a file: a delete has nothing to remove and
        ' returns True, anything else stays New.
        If isFileExist Then
            'set action status and get json content
            If exchangeActionType = ExchangeActionType.Delete Then

                ' An object already reported as deleted returns True here without requesting,
                ' rewriting or logging anything again.
                If DataExchange.CheckDataExchangeIsDeleted(Utility.GetClientIdFromCuSetting, web.Id, obj.Id) Then Return True
                actionStatus = ExchangeActionStatus.Deleted
                deleteDate = DateTime.Now
            Else
                actionStatus = ExchangeActionStatus.Modified
            End If


            ' A delete still requests the template, with action=Deleted, and that reply is what
            ' gets written.
            JsonContent = GenerateJsonContent(web.Id, obj.Id, templateUrl, actionStatus)

            'check modify
            Dim fileContent As String = IO.File.ReadAllText(filePathName)
            ' Exact string comparison with the stored file; an identical reply skips both the
            ' write and the log, and the method returns False.
            isContentModified = Not fileContent.Equals(JsonContent)
        Else
            If exchangeActionType = ExchangeActionType.Delete Then Return True
            JsonContent = GenerateJsonContent(web.Id, obj.Id, templateUrl, actionStatus)
        End If

        ' A reply containing the text ##INACTIVE## is neither written nor logged, even for a new
        ' object, and the method returns False.
        If isContentModified And Not JsonContent.Contains("##INACTIVE##") Then

            'write to file and log
            Dim utf8Encoding As New System.Text.UTF8Encoding(False)
            ' Written as UTF-8 without a byte order mark, replacing any earlier content of the
            ' file.
            IO.File.WriteAllText(filePathName, JsonContent, utf8Encoding)

            ' Leading slashes are trimmed from the DataExchangeLivePath setting: a setting of
            ' /json with LiveServer S gives liveUrl S/json, while livePath is web.LivePath
            ' followed directly by json.
            Dim liveDir As String = Utility.GetSettingValue("DataExchangeLivePath").TrimStart("/".ToCharArray)
            Dim liveUrl As String = String.Format("{0}/{1}", web.LiveServer, liveDir)
            Dim livePath As String = String.Format("{0}{1}", web.LivePath, liveDir)
            ' save log
            DataExchange.SaveActionLog(Utility.GetClientIdFromCuSetting, web.Id, obj.Id.ToString, liveUrl, livePath, ".json", actionStatus, DateTime.Now, Nothing, deleteDate)
            ' True here means the file was written and SaveActionLog was called for it.
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Copies each field of the command object unchanged into the detailed overload.
    ''' </summary>
    Public Overloads Shared Sub SaveActionLog(ByVal logCommand As LogSaveDataExchangeCommand)
        DataExchange.SaveActionLog(logCommand.ClientId, logCommand.WebId, logCommand.ObjIds, logCommand.LiveUrl, logCommand.LivePath, logCommand.FileExtention, logCommand.Status, logCommand.GenerationDate, logCommand.PublishDate, logCommand.DeleteDate)
    End Sub

    ''' <summary>
    ''' The Using block closes the connection even when the procedure fails, and every failure,
    ''' including a failed Open, is only written to DevLog.
    ''' </summary>
    Public Overloads Shared Sub SetToDelete(ByVal clientId As Integer,
                                        ByVal webId As Integer,
                                        ByVal objIds As String)
        Dim command As SqlClient.SqlCommand

        Try
            Using dbCon As New SqlClient.SqlConnection(Utility.ConnString)
                dbCon.Open()
                command = New SqlClient.SqlCommand("udsp_UNDA_Set_DataExchange_ForDeleted", dbCon)
                Utility.AddInputParameter(command, "@ClientId", clientId)
                Utility.AddInputParameter(command, "@WebId", webId)
                Utility.AddInputParameter(command, "@ObjIds", objIds)
                command.CommandType = CommandType.StoredProcedure
                command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("DataExchange.SetToDelete", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one tracking row through udsp_UNDA_Insert_Track_DataExchangeContent after normalising
    ''' the extension and the live URL.
    ''' </summary>
    Public Overloads Shared Sub SaveActionLog(ByVal clientId As Integer,
                                          ByVal webId As Integer,
                                          ByVal objIds As String,
                                          ByVal liveUrl As String,
                                          ByVal livePath As String,
                                          ByVal fileExtention As String,
                                          ByVal exchangeActionStatus As ExchangeActionStatus,
                                          ByVal generationDate As Nullable(Of DateTime),
                                          ByVal publishDate As Nullable(Of DateTime),
                                          ByVal deleteDate As Nullable(Of DateTime))

        Dim dbCon As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand

        ' Adds a missing leading dot: json becomes .json while .json is kept. A Nothing extension
        ' throws here, before any connection is opened.
        If Not fileExtention.Contains(".") Then
            fileExtention = "." & fileExtention
        End If
        dbCon = New SqlClient.SqlConnection(Utility.ConnString)
        ' Open sits outside the Try, so a connection failure propagates to the caller instead of
        ' reaching DevLog.
        dbCon.Open()
        Try
            If Not String.IsNullOrEmpty(liveUrl) Then
                ' IndexOf returns -1 when the extension is absent (or 0 when it starts the URL),
                ' which sends the URL through Utility.AddLastSlash; a URL such as S/json/42.json
                ' keeps its form. An empty liveUrl skips this step.
                If liveUrl.IndexOf(fileExtention, StringComparison.OrdinalIgnoreCase) <= 0 Then liveUrl = Utility.AddLastSlash(liveUrl)
            End If
            command = New SqlClient.SqlCommand("udsp_UNDA_Insert_Track_DataExchangeContent", dbCon)
            Utility.AddInputParameter(command, "@ClientId", clientId)
            Utility.AddInputParameter(command, "@ObjId_Web", webId)
            Utility.AddInputParameter(command, "@ObjIds", objIds)
            Utility.AddInputParameter(command, "@LiveUrl", liveUrl)
            Utility.AddInputParameter(command, "@LivePath", livePath)
            Utility.AddInputParameter(command, "@FileExtention", fileExtention)
            Utility.AddInputParameter(command, "@Status", exchangeActionStatus)
            Utility.AddInputParameter(command, "@Date_Generation", generationDate)
            Utility.AddInputParameter(command, "@Date_Publish", publishDate)
            Utility.AddInputParameter(command, "@Date_Delete", deleteDate)
            command.CommandType = CommandType.StoredProcedure
            command.ExecuteNonQuery()
        Catch ex As Exception
            DevLog.Write("DataExchange.SaveActionLog", ex.Message)
        Finally
            ' State 0 is ConnectionState.Closed, so Close runs only while the connection is still
            ' open.
            If dbCon IsNot Nothing AndAlso dbCon.State <> 0 Then
                dbCon.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the fetch window, parameter text, error text and the session details of logCommand to
    ''' udsp_UNDA_Insert_Track_DataExchangeContent_GetData.
    ''' </summary>
    Public Overloads Shared Sub SaveGetDataLog(ByVal logCommand As LogGetDataExchangeCommand)

        Dim dbCon As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand

        dbCon = New SqlClient.SqlConnection(Utility.ConnString)
        ' As in SaveActionLog, Open is outside the Try and its failure reaches the caller; a
        ' Nothing Session fails inside the Try and is logged.
        dbCon.Open()
        Try

            Dim newId As Integer = 0

            command = New SqlClient.SqlCommand("udsp_UNDA_Insert_Track_DataExchangeContent_GetData", dbCon)
            Utility.AddInputParameter(command, "@ClientId", logCommand.ClientId)
            Utility.AddInputParameter(command, "@Username", logCommand.Session.Username)
            Utility.AddInputParameter(command, "@Date_GetFrom", logCommand.DateGetFrom)
            Utility.AddInputParameter(command, "@Date_GetTo", logCommand.DateGetTo)
            Utility.AddInputParameter(command, "@GetParameter", logCommand.GetParameter)
            Utility.AddInputParameter(command, "@ErrorMessage", logCommand.ErrorMessage)
            Utility.AddInputParameter(command, "@Date_BeginAccess", logCommand.Session.DateBeginAccess)
            Utility.AddInputParameter(command, "@Date_EndAccess", logCommand.Session.DateEndAccess)
            Utility.AddInputParameter(command, "@SessionKey", logCommand.Session.SessionKey)
            Utility.AddInputParameter(command, "@IPAddress", logCommand.Session.IpAddress)
            Utility.AddInputParameter(command, "@UserAgent", logCommand.Session.UserAgent)
            Utility.AddInputParameter(command, "@LanguageBrowser", logCommand.Session.LanguageBrowser)
            Utility.AddInputParameter(command, "@OS", logCommand.Session.OS)
            Utility.AddInputParameter(command, "@Browser", logCommand.Session.Browser)
            Utility.AddInputParameter(command, "@Location_Country", logCommand.Session.LocationCountry)
            Utility.AddInputParameter(command, "@Location_Area", logCommand.Session.LocationArea)
            Utility.AddInputParameter(command, "@Location_City", logCommand.Session.LocationCity)


            ' newId seeds the output parameter; after execution it is read back and stays 0 when
            ' the procedure returns NULL.
            Utility.AddOutputParameter(command, "@NewId", newId)

            command.CommandType = CommandType.StoredProcedure
            command.ExecuteNonQuery()

            Dim parameter As SqlParameter = command.Parameters("@NewId")
            If Not Convert.IsDBNull(parameter.Value) Then
                newId = Convert.ToInt32(parameter.Value)
            End If

        Catch ex As Exception
            ' Failures here are written to DevLog under the DataExchange.SaveActionLog label.
            DevLog.Write("DataExchange.SaveActionLog", ex.Message)
        Finally
            If dbCon IsNot Nothing AndAlso dbCon.State <> 0 Then
                dbCon.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when udfn_UNDA_Check_DataExchange_ObjectIsDeleted yields 1 or a bit True;
    ''' NULL, 0, any other value or a query error give False, while a failed Open propagates.
    ''' </summary>
    Public Shared Function CheckDataExchangeIsDeleted(ByVal clientId As Integer, ByVal webId As Integer, ByVal objId As Integer) As Boolean
        Dim dbCon As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand

        dbCon = New SqlClient.SqlConnection(Utility.ConnString)
        dbCon.Open()
        Try

            command = New SqlClient.SqlCommand("SELECT dbo.udfn_UNDA_Check_DataExchange_ObjectIsDeleted (@ClientId,@WebId,@ObjId)", dbCon)

            Utility.AddInputParameter(command, "@ClientId", clientId)
            Utility.AddInputParameter(command, "@WebId", webId)
            Utility.AddInputParameter(command, "@ObjId", objId)


            ' A text command is used because the scalar function is selected in a query rather
            ' than run as a procedure.
            command.CommandType = CommandType.Text
            Dim resultScalar As Object = command.ExecuteScalar()

            If resultScalar IsNot Nothing AndAlso (resultScalar.ToString = "1" Or resultScalar.ToString = "True") Then Return True

        Catch ex As Exception
            DevLog.Write("DataExchange.SaveActionLog", ex.Message)
        Finally
            If dbCon IsNot Nothing AndAlso dbCon.State <> 0 Then
                dbCon.Close()
            End If
        End Try

        Return False
    End Function

#End Region

End Class
