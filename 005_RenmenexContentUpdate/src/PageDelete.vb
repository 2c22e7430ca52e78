' Removes published pages and files from target webs, archiving a copy of each file before it is
' deleted. OnStart picks the webs, falling back to every web found in the database. DeletePage
' then fetches each web's pending deletions and opens a connection that matches the web's transfer
' protocol. For FTP or SMB it moves each file into a timestamped archive folder through
' TransferFile and records the result with UpdateStatus, while web-service webs hand their
' filtered list to UtilCommon. The FTP session and its credentials are class fields, so
' TransferFile can reopen a session that an earlier failure discarded.
Imports System.IO
Imports EnterpriseDT.Net.Ftp
Imports System.Web
Imports Renmenex.Utility.Utility
Imports System.Data.SqlClient
Imports Renmenex.Utility.CUConstant
Imports Renmenex.Utility.CUFile
Imports Microsoft.ApplicationBlocks.Data
Imports System.Linq

Public Class PageDelete
    Inherits ProcessBase
    ''' <summary>
    ''' Shared FTP session used by DeletePage and TransferFile; set to Nothing after a transfer
    ''' failure so the next file reconnects.
    ''' </summary>
    Private FTPCon As SecureFTPConnection
    Private TargetWebs As Webs
    ''' <summary>
    ''' Settings of the most recently opened FTP web, kept so the row loop and TransferFile can
    ''' reconnect without the web object.
    ''' </summary>
    Private ftpserver As String
    Private ftpuser As String
    Private ftppwd As String
    Private ftpmode As String
    Private ftpEncryptionMode As Integer = 0
    Public Overrides Sub OnStart()
        TargetWebs = Task.Workflow.Obj.Webs

        ' When the workflow object carries no webs, every web found by GetWebs is processed
        ' instead.
        If TargetWebs.Count = 0 Then GetWebs(TargetWebs)
        WriteMessage(" Start Delete page .....")
        Me.DeletePage()
        WriteMessage(" End Delete page .....")
    End Sub
    Private Sub DeletePage()
        Dim deletePageWhenDeleteVersion As Boolean = (UtilCommon.UpdateUnwantDeleteInLogPublish())

        Dim Deleted As Boolean = False
        Dim ProtocolName As String = String.Empty
        Dim ConnecState As Boolean = False
        Dim DestinationPath As String = String.Empty
        Dim FileName As String = String.Empty
        Dim TargetPath As String = String.Empty
        Dim SourcePath As String = String.Empty
        Dim FTPPath As String = String.Empty
        Dim pagesTable As DataTable

        ' Each web is handled on its own; ConnecState decides whether its rows go through the
        ' per-file loop further down.
        For Each targetWeb As Web In TargetWebs
            'get Page delete
            WriteMessage("web.ObjName: " & targetWeb.ObjName)
            pagesTable = GetDeletePages(targetWeb.Id)
            ConnecState = False
            ProtocolName = targetWeb.TransferProtocol
            Select Case ProtocolName
                Case "FTP"
                    ' A web with an empty FTPServer leaves ConnecState False, so none of its rows
                    ' are touched.
                    If targetWeb.Properties("FTPServer").Value <> "" Then

                        ftpserver = targetWeb.Properties("FTPServer").Value
                        ftpuser = targetWeb.Properties("FTPUser").Value
                        ftppwd = targetWeb.Properties("FTPPassword").Value
                        ftpmode = targetWeb.Properties("FtpConnectionMode").Value
                        ' A missing or non-numeric encryption mode makes TryParse store 0.
                        Integer.TryParse(targetWeb.Properties("FtpEncryptionMode").Value, ftpEncryptionMode)

                        ConnecState = OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
                    End If
                Case "SMB"

                    ' SMB needs no session, only that the web's FtpPath folder is reachable from
                    ' this machine.
                    ConnecState = Directory.Exists(targetWeb.FtpPath)
                Case "WS"
                    ' ConnecState stays False for web-service webs, so the per-row loop is skipped
                    ' and deletion happens only through the service call below.
                    ConnecState = False
                    Dim ListResources = (From row As DataRow In pagesTable.Select Select New ResourceInfoDto With {
                                                                           .PublishedPageId = Convert.ToInt32(row("_CUB_log_PublishedPages_Id")),
                                                                           .ObjId = Convert.ToInt32(row("fk_Object_Id")),
                                                                           .WebId = Convert.ToInt32(row("fk_Object_Id_Web")),
                                                                           .FtpPath = row("FTPPath").ToString(),
                                                                           .Path = row("FilePath").ToString(),
                                                                           .LanguagePath = row("LanguagePath").ToString(),
                                                                           .FileName = row("FileName").ToString(),
                                                                           .ToDelete = Convert.ToBoolean(row("ToDelete")),
                                                                           .Deleted = Convert.ToBoolean(row("Deleted")),
                                                                           .Published = Convert.ToBoolean(row("Published")),
                                                                           .ClassId = Convert.ToInt32(row("ClassId")),
                                                                           .TemplatePath = row("TemplatePath").ToString,
                                                                           .TargetPath = row("TargetPath").ToString,
                                                                           .SourcePath = row("SourcePath").ToString()
                                                                           }).ToList()
                    Try
                        ' Pages are always kept; files and images are kept only when
                        ' CheckDeleteFile allows them. A failure here is only written to the debug
                        ' log and no row status changes.
                        Dim filterResource = (From resource In ListResources Where resource.ClassId = CUClass.Page OrElse (CheckDeleteFile(resource.ClassId, resource.FileName, resource.TemplatePath)) Select resource).ToList()

                        UtilCommon.DeletePhysicalFilesByWebService(0, filterResource)
                    Catch e As Exception
                        WriteMessageDebug($"{NameOf(DeletePage)} with WS:: {e.Message}")
                    End Try
            End Select

            ' Rows are processed only for a reachable FTP or SMB web; any other protocol name
            ' leaves ConnecState False.
            If Not (ConnecState) Then
            Else
                ' One timestamp per web, so every file archived for that web in this run lands
                ' under the same year-month-day-hour-minute-second folder.
                Dim dateString As String = DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss")
                For Each row As DataRow In pagesTable.Rows
                    Deleted = False
                    FileName = IIf(String.IsNullOrEmpty(row.Item("FileName").ToString), String.Empty, row.Item("FileName").ToString).ToString
                    ' TargetPath is rebuilt from scratch for each row.
                    TargetPath = String.Empty
                    'get the source location
                    If Not String.IsNullOrEmpty(row.Item("LanguagePath").ToString) Then
                        TargetPath = row.Item("LanguagePath").ToString().Replace("\", "/")
                    End If
                    If Not String.IsNullOrEmpty(row.Item("FilePath").ToString) Then
                        TargetPath = row.Item("FilePath").ToString.Replace("\", "/") & AddFirstSlash(TargetPath)
                    End If

                    If Not String.IsNullOrEmpty(row.Item("FTPPath").ToString) Then
                        TargetPath = row.Item("FTPPath").ToString.Replace("\", "/") & AddFirstSlash(TargetPath)
                    End If
                    TargetPath = AddLastSlash(targetWeb.Properties("path").Value) & RemoveFirstSlash(AddLastSlash(TargetPath))

                    'add first slash
                    TargetPath = AddFirstSlash(TargetPath)
                    ' Backslashes were already turned into forward slashes; this collapses doubled
                    ' slashes left where two pieces each carried a slash.
                    TargetPath = TargetPath.Replace("//", "/")

                    ' The archive mirrors the remote folder layout beneath the
                    ' PageDeleteArchivePath setting and the run's timestamp folder. MapPath turns
                    ' it into a local path under the web application, so this needs
                    ' HttpContext.Current.
                    DestinationPath = AddLastSlash(GetSettingValue("PageDeleteArchivePath")) & AddLastSlash(dateString) & TargetPath
                    DestinationPath = AddFirstSlash(DestinationPath)
                    DestinationPath = HttpContext.Current.Server.MapPath("~" & DestinationPath)

                    Dim classId As Integer = Convert.ToInt32(row.Item("ClassId"))
                    Dim templatePath = row.Item("TemplatePath").ToString
                    ' False for class 6 or 9 objects whose status is not None; such rows are
                    ' neither removed nor given a status.
                    Dim isDeletePhysicalFile As Boolean = CheckDeleteFile(classId, FileName, templatePath)
                    Dim throwException As Boolean = False
                    Try
                        If FileName <> "" AndAlso isDeletePhysicalFile AndAlso ProtocolName = "SMB" Then
                            Deleted = TransferFile(TargetPath, DestinationPath, FileName, ProtocolName)
                        ElseIf FileName <> "" AndAlso isDeletePhysicalFile Then
                            If FTPCon Is Nothing Then
                                OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
                            End If
                            If Not (FTPCon.IsConnected) Then
                                FTPCon.Connect()
                            End If
                            Try
                                ' A file that is already gone counts as deleted, so its log row is
                                ' closed as a success.
                                If FTPCon.Exists(TargetPath & FileName) Then
                                    Deleted = TransferFile(TargetPath, DestinationPath, FileName, ProtocolName)
                                Else
                                    WriteMessage(" Page [" & TargetPath & FileName & "] not found on the server.")
                                    Deleted = True
                                End If
                            Catch ExistError As Exception
                                WriteMessage("1: ExistErrorFTP: " & FTPCon.ServerDirectory)
                                WriteMessage("1: Path: " & TargetPath & FileName)
                                WriteMessage("1: ExistError: " & ExistError.Message)
                                ' Only a failed existence check marks the row DeletedFailure; a
                                ' False result from TransferFile leaves the row's status
                                ' unchanged.
                                throwException = True
                            End Try
                        Else
                            ' An empty file name on a deletable class has nothing physical to
                            ' remove, so the row is treated as deleted.
                            If isDeletePhysicalFile Then
                                Deleted = True
                            End If
                        End If
                        If Deleted Then
                            UpdateStatus(LogStatus.DeletedSuccess, row.Item("_CUB_log_PublishedPages_Id").ToString)
                            WriteMessage(" Update status")
                            WriteMessageDebug($" Update status for _CUB_log_PublishedPages_Id={row.Item("_CUB_log_PublishedPages_Id")} on the {targetWeb.ObjName} Web")
                        Else
                            WriteMessage(" Could not delete page [" & TargetPath & FileName & "]")
                            If throwException Then
                                UpdateStatus(LogStatus.DeletedFailure, row.Item("_CUB_log_PublishedPages_Id").ToString)
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors are logged per row and the loop moves on to the next row.
                        WriteMessage("1: Error: " & ex.Message)
                        WriteMessage(ex.StackTrace)
                    End Try
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deleted becomes 1 only for DeletedSuccess and 0 for any other status. The status is written
    ''' as its integer value, and the row id is passed as a parameter.
    ''' </summary>
    Public Sub UpdateStatus(ByVal status As LogStatus, ByVal id As String)
        Dim deleted As Integer = 1
        If status <> LogStatus.DeletedSuccess Then
            deleted = 0
        End If
        Dim sqlCmd As String = String.Format("UPDATE [dbo].[_CUB_log_PublishedPages] SET [Deleted] = {0}, Status = {1} WHERE [_CUB_log_PublishedPages_Id] = @Id", deleted, CInt(status))
        Dim sqlParam(0) As SqlParameter
        sqlParam(0) = New SqlParameter("@Id", id)
        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlCmd, sqlParam)
    End Sub
    ''' <summary>
    ''' Class 6 is checked with CheckFileStatus and class 9 with CheckStatus, both against the
    ''' template path and file name; only Status.None allows deletion. Every other class always
    ''' returns True.
    ''' </summary>
    Public Function CheckDeleteFile(ByVal classId As Integer, ByVal fileName As String, ByVal templatePath As String) As Boolean
        If classId = 6 Then
            Dim fileObj As New Obj()
            Dim fileStatus = fileObj.CheckFileStatus(templatePath, fileName)
            If fileStatus = Status.None Then
                Return True
            Else
                Return False
            End If
        ElseIf classId = 9 Then
            Dim imageObj As New Obj()
            Dim imageStatus = imageObj.CheckStatus(templatePath, fileName)
            If imageStatus = Status.None Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Convenience overload that uses encryption mode 0.
    ''' </summary>
    Public Function OpenFtpConnection(ByVal server As String, ByVal user As String, ByVal password As String,
                                      ByVal connectionMode As String) As Boolean
        Return OpenFtpConnection(server, user, password, connectionMode, 0)
    End Function
    Public Function OpenFtpConnection(ByVal server As String, ByVal user As String, ByVal password As String,
                                      ByVal connectionMode As String, ByVal encryptionMode As Integer) As Boolean
        ' Returns whatever OpenSecureFtpConnection reports; the FTPCon field is handed over
        ' together with the settings.
        Return OpenSecureFtpConnection(server, user, password, connectionMode, encryptionMode, FTPCon)
    End Function

    ''' <summary>
    ''' Returns a new empty table with no columns when the stored procedure yields no result set.
    ''' </summary>
    Private Function GetDeletePages(ByVal webId As Integer) As DataTable
        Dim sqlParam(0) As SqlParameter

        sqlParam(0) = New SqlParameter("@WebId", webId)

        Dim table As New DataTable
        Dim ds As New DataSet

        ds = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, _
                   CommandType.StoredProcedure, "udsp_CU_Get_PageDelete_From_CUB_log_PublishedPages", sqlParam)

        If ds.Tables.Count > 0 Then
            table = ds.Tables(0)
        End If
        Return table
    End Function

    ''' <summary>
    ''' sourcePath is the remote or share folder and targetPath the local archive folder. True means
    ''' the source file is gone afterwards.
    ''' </summary>
    Private Function TransferFile(ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String,
                                  ByVal protocol As String) As Boolean
        ' SMB copies over any earlier archive copy, then deletes the source, and a missing source
        ' counts as success. Directory creation sits outside the Try, so a failure there reaches
        ' DeletePage's per-row Catch.
        If protocol = "SMB" Then
            If Not Directory.Exists(targetPath) Then
                Directory.CreateDirectory(targetPath)
            End If
            Try
                If IO.File.Exists(sourcePath & fileName) Then
                    IO.File.Copy(sourcePath & fileName, targetPath & fileName, True)
                    IO.File.Delete(sourcePath & fileName)
                    Return True
                Else
                    WriteMessage(" Page [" & sourcePath & fileName & "] not found on the server.")
                    Return True
                End If

            Catch ex As Exception
                WriteMessage("Error4: " & ex.Message)
                Return False
            End Try
        End If
        ' From here on only FTP is handled; the session is reopened if an earlier failure
        ' discarded it.
        Try
            If FTPCon Is Nothing Then
                OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
            End If
            If Not (FTPCon.IsConnected) Then
                FTPCon.Connect()
            End If
            ' An existing archive copy is removed so the download writes a fresh file; otherwise
            ' the archive folder is created first.
            If IO.File.Exists(targetPath & fileName) Then
                IO.File.Delete(targetPath & fileName)
            Else
                If Not Directory.Exists(targetPath) Then
                    Directory.CreateDirectory(targetPath)
                End If
            End If
            FTPCon.DownloadFile(targetPath & fileName, sourcePath & fileName)
            WriteMessage(" Copy page [" & sourcePath & fileName & "] to archived folder ")

            Dim err As String = ""
            ' A compression failure is only logged; the remote file is still deleted.
            If Not __GZipCompress(targetPath & fileName, True, err) Then
                WriteMessage("Error5: Zip [" & sourcePath & fileName & "] not work --")
                WriteMessageDebug(err)
            End If

            ' Success only when the server confirms the remote delete.
            If FTPCon.DeleteFile(sourcePath & fileName) Then
                WriteMessage(" Delete page [" & sourcePath & fileName & "]")
                Return True
            Else
                WriteMessage("Error3: Can not delete the source page --")

                Return False
            End If
        Catch ex As Exception
            WriteMessage("Error2: " & ex.Message & "--")
            ' Any failure closes and discards the session, so the next call reconnects with the
            ' stored credentials.
            FTPCon.Close()
            FTPCon = Nothing
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds the id of each class-1 object whose parent has class 0, in ascending order. On an
    ''' error, ids already read stay in the list, and the reader and connection are closed in
    ''' Finally.
    ''' </summary>
    Private Sub GetWebs(ByVal webs As Webs)
        Dim connection As SqlConnection = Nothing
        Dim reader As SqlDataReader = Nothing
        Try
            Dim id As Integer

            connection = New SqlConnection(Utility.ConnString)
            Dim sqlQuery = "SELECT obj.obj_id " & vbNewLine &
                "FROM   OBJ " & vbNewLine &
                "       INNER JOIN OBJ_RELATIONS " & vbNewLine &
                "            ON  obj.obj_id = obj_relations.child_obj_id " & vbNewLine &
                "       INNER JOIN obj obj_parent " & vbNewLine &
                "            ON  OBJ_RELATIONS.parent_obj_id = obj_parent.obj_id " & vbNewLine &
                "WHERE  OBJ.obj_class_id = 1 " & vbNewLine &
                "       AND obj_parent.obj_class_id = 0 " & vbNewLine &
                "ORDER BY " & vbNewLine &
                "       obj.obj_id ASC"
            Dim command As New SqlCommand(sqlQuery, connection)
            connection.Open()
            reader = command.ExecuteReader()
            While reader.Read()
                id = reader.GetInt32(0)

                webs.Add(id)
            End While
        Catch ex As System.Exception
            WriteMessage("GetWebs Error: " & ex.Message)
            WriteMessage(ex.StackTrace)
        Finally
            If reader IsNot Nothing Then reader.Close()
            If connection IsNot Nothing Then connection.Close()
        End Try
    End Sub
End Class
