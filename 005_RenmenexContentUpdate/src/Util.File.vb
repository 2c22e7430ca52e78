' Works with content files: removing a file object together with its parent, renaming a file in
' both its store records and on disk, and checking for existing store entries. It also sends
' form-encoded conversion requests to a PDF convert server and reads back page counts and queue
' status. Rename and the existence checks look up CubFile records by template path, file name and
' file store, and treat a FileID of 0 as "not found". A conversion request copies the caller's
' cookies, posts the file location and waits for the reply on a background callback. Two helpers
' normalize author names and compare two files in 8-byte blocks.
Imports System.Web.HttpContext
Imports System.IO
Imports System.Net
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.MessageHandler
Public Class UtilFile

#Region " Delete "

    ''' <summary>
    ''' The parent is read before the file is deleted, then deleted itself, so this removes the file
    ''' object and its containing object together. Any exception is logged and reported as False.
    ''' </summary>
    Public Shared Function DeleteFileObject(ByVal _CUObjectId As Integer) As Boolean

        Try
            Dim _CUObjectFile As New Obj(_CUObjectId)
            Dim parentDirectory As Obj = _CUObjectFile.Parent

            UtilDirectory.DeleteFileObject(_CUObjectFile)

            parentDirectory.Delete()

            Return True

        Catch ex As Exception
            DevLog.Write("Delete.File", ex.Message)
            Return False
        End Try

    End Function

#End Region

#Region " Rename "

    ''' <summary>
    ''' Renames a file while keeping its extension, e.g. current "report.pdf" with filename
    ''' "summary" becomes "summary.pdf". It returns False with errorCode FILE_NAME_INVALID for a
    ''' blank name or one with invalid characters, FILE_NAME_IDENTICAL for an unchanged name, and
    ''' FILE_NAME_DUPLICATE when the new name already exists in the same store. It also returns
    ''' False with NONE when the current store record is missing or the file id is 0.
    ''' </summary>
    Public Shared Function RenameFileObject(ByVal objId As Integer, ByVal filename As String, _
                                                           ByRef errorCode As PublicFileOperationCODE) As Boolean

        errorCode = PublicFileOperationCODE.NONE

        ' Check if not same Name
        Dim objFile As New File()
        objFile.Load(objId)

        Dim fileInfo As New FileInfo(objFile.FileName)

        ' VB string equality treats Nothing as "", so a Nothing filename also fails here, before
        ' IndexOfAny could be called on it.
        If filename = "" Then
            errorCode = PublicFileOperationCODE.FILE_NAME_INVALID
            Return False
        End If

        If filename.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Then
            errorCode = PublicFileOperationCODE.FILE_NAME_INVALID
            Return False
        End If

        If (filename & fileInfo.Extension) = objFile.FileName Then
            errorCode = PublicFileOperationCODE.FILE_NAME_IDENTICAL
            Return False
        End If
        'Check duplicate File in cubfile table
        Dim objCubFile As New CubFile()
        Dim objNewCubFile As New CubFile()
        objCubFile.LoadByFilePath(objFile.Properties("TemplatePath").Value, objFile.Properties("Filename").Value, objFile.FileStore)
        objNewCubFile.LoadByFilePath(objFile.Properties("TemplatePath").Value, filename + fileInfo.Extension, objFile.FileStore)

        ' Both lookups use the same template path and store, so a FileID of 0 here means no record
        ' with the new name exists there.
        If objNewCubFile.FileID = 0 Then
            If objCubFile.FileID = 0 Then
                Return False
            End If
            ' The old name is saved before the records change, because it is needed afterward to
            ' find the physical file to move.
            Dim oleFileName As String
            If objFile.Id <> 0 Then
                oleFileName = objCubFile.FileName
                objFile.FileName = filename + fileInfo.Extension
                objCubFile.FileName = filename + fileInfo.Extension
                objCubFile.Update()
                objCubFile.UpdateAllFileName()

                'temporarily update file handling
                Dim ofi As New IO.FileInfo(Current.Server.MapPath(objFile.Properties("TemplatePath").Value & oleFileName))
                ' The physical file is moved only if it exists under the template path, e.g. when
                ' the file is kept on disk. Either way, True is returned once the records are
                ' updated.
                If ofi.Exists Then
                    ofi.MoveTo(IO.Path.Combine(ofi.Directory.FullName, objFile.FileName))
                End If
                Return True
            End If
            Return False
        Else
            errorCode = PublicFileOperationCODE.FILE_NAME_DUPLICATE
            Return False
        End If

    End Function

    ''' <summary>
    ''' True when a CubFile record with this path, name and store exists, i.e. its FileID is
    ''' positive.
    ''' </summary>
    Public Shared Function CheckExistCubFile(ByVal filePath As String, ByVal filename As String, ByVal fileStore As FileStoreStatus) As Boolean
        Dim objCubFile As New CubFile()

        objCubFile.LoadByFilePath(filePath, filename, fileStore)

        Return objCubFile.FileID > 0
    End Function

    '''<summary>
    ''' Check existing files in 'DocumentStore' table
    ''' </summary>
    ''' <param name="objFile"></param>
    ''' <param name="newFilename"></param>
    ''' <returns></returns>
    Public Shared Function CheckExistCubFile(ByVal objFile As Obj, ByVal newFilename As String) As Boolean
        Dim objNewCubFile As New CubFile()
        objNewCubFile.LoadByFilePath(objFile.Properties("TemplatePath").Value, newFilename, objFile.FileStore)
        Return objNewCubFile.FileID > 0
    End Function

#End Region

#Region "PDF Convert"

    ''' <summary>
    ''' Runs only when the file's UsePDFBrowser property is "1" or "true" in any letter case. It
    ''' posts the file id, name, source and destination folders, owner, size and creation time to
    ''' the PdfConvertServer URL. Failures are logged together with the post data.
    ''' </summary>
    Public Shared Sub SendPDFConvertRequest(ByVal File As File)

        Dim pdfConvertServer As String = Utility.GetSettingValue("PdfConvertServer")
        Dim postDataString As String = ""
        If Not File.Properties("UsePDFBrowser").Value = "1" AndAlso File.Properties("UsePDFBrowser").Value.ToLower <> "true" Then
            Exit Sub
        End If
        Try
            Dim WebRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(pdfConvertServer)
            WebRequest.Method = "POST"
            WebRequest.ContentType = "application/x-www-form-urlencoded"

            ReplicateCookies(WebRequest)

            Dim physicalFile As New FileInfo(File.PathInfo.LocalPath)

            ' A file found on local disk is sent with filestore=0, and its own directory, with a
            ' trailing backslash, serves as both source and destination.
            If physicalFile.Exists Then
                'LOCAL FILE_STORE
                postDataString = String.Format("file_id={0}&pdfname={1}&path.source={2}\&path.dest={2}\&owner={3}&filestore=0&size={4}&creation={5}", File.Id, Uri.EscapeDataString(physicalFile.Name), Uri.EscapeDataString(physicalFile.DirectoryName), Utility.GetSettingValue("dbowner"), physicalFile.Length, physicalFile.CreationTime.ToString("yyyyMMddhhmmss"))

            ElseIf File.Properties("FileStore").Value = "1" Or (File.Properties("FileStore").Value = "" And Utility.GetSettingValue("FileStore").ToLower = "db") Then
                'DB FILE_STORE
                Dim objCubFile As CubFile = File.GetCubFile
                Dim dBFile As New DBFile()
                dBFile.ID = objCubFile.Fk_DocumentStore_id
                dBFile.Load()

                Dim tmpFolder As String = Utility.GetSettingValue("PDF_FileStore_Temp")
                Dim outputFolder As String = Current.Server.MapPath("~/" & Utility.GetSettingValue("PDF_FileStore_Output") & _
                                                                    File.Properties("TemplatePath").Value)
                postDataString = String.Format("file_id={0}&pdfname={1}&path.source={2}&path.dest={3}&owner={4}&filestore=1&size={5}&creation={6}", _
                                               File.Id, Uri.EscapeDataString(physicalFile.Name), Uri.EscapeDataString(tmpFolder), Uri.EscapeDataString(outputFolder), Utility.GetSettingValue("dbowner"), _
                                               dBFile.Size, dBFile.CreationDate.ToString("yyyyMMddhhmmss"))

            End If

            Dim byteData As Byte() = Encoding.UTF8.GetBytes(postDataString)
            Dim dataStream As Stream = WebRequest.GetRequestStream()
            dataStream.Write(byteData, 0, byteData.Length)
            dataStream.Close()
            ' RespCallback only ends and closes the response, so its content and any server-side
            ' error are never read here.
            Dim AsyncOperation As IAsyncResult = WebRequest.BeginGetResponse(AddressOf RespCallback, WebRequest)

            DevLog.Write("UtilFile", "UtilFile.vb", "SendRequest", "PDF Convert server")
        Catch ex As Exception
            Dim devlogId As Integer = DevLog.Write("UtilFile", "UtilFile.vb", "SendRequest", "PDF Convert server: " & pdfConvertServer & _
                                                   vbNewLine & "Error: " & vbNewLine & ex.Message)

            ' The post data is appended to the same log entry, using the id that Write returned.
            DevLog.Append(devlogId, pdfConvertServer & ", postData: " & postDataString)

        End Try


    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread once the convert server replies. Errors, including HTTP error
    ''' statuses raised by EndGetResponse, are only logged.
    ''' </summary>
    Private Shared Sub RespCallback(ByVal asynchronousResult As System.IAsyncResult)
        ' State of request is asynchronous.
        Try
            Dim request As Net.HttpWebRequest = CType(asynchronousResult.AsyncState, Net.HttpWebRequest)
            Using response As Net.WebResponse = request.EndGetResponse(asynchronousResult)
            End Using
        Catch ex As Exception
            DevLog.Write("UtilFile", "RespCallback() error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every incoming request cookie except ASP.NET_SessionId onto the outgoing request, so
    ''' the convert server sees the caller's other cookies. A cookie with no domain gets the current
    ''' request host, because CookieContainer.Add rejects cookies without a domain.
    ''' </summary>
    Private Shared Sub ReplicateCookies(ByVal request As Net.HttpWebRequest)
        If Not System.Web.HttpContext.Current Is Nothing Then
            If request.CookieContainer Is Nothing Then
                request.CookieContainer = New Net.CookieContainer
            End If

            For Each key As String In System.Web.HttpContext.Current.Request.Cookies.Keys
                If Not key.Equals("ASP.NET_SessionId") Then
                    Dim cookie As System.Web.HttpCookie = System.Web.HttpContext.Current.Request.Cookies(key.ToString())
                    request.CookieContainer.Add(New System.Net.Cookie(cookie.Name, cookie.Value, cookie.Path, _
                                                                      If(String.IsNullOrEmpty(cookie.Domain), System.Web.HttpContext.Current.Request.Url.Host, cookie.Domain)))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts the 'swf' rows stored for the document as its page count. Any error is logged and 0
    ''' is returned.
    ''' </summary>
    Public Shared Function GetPdfTotalPages(ByVal docid As Integer) As Integer

        Dim totalPages As Integer
        Try
            Dim sqlString As String = "select count(*) FROM DocumentStore_PDF_Content where fk_documentstore_id=@docid AND [type]='swf'"

            Dim sqlparameters As SqlClient.SqlParameter()
            sqlparameters = New SqlClient.SqlParameter(0) {}

            sqlparameters(0) = New SqlClient.SqlParameter("docid", docid)

            Dim result As Object
            result = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlString, sqlparameters)
            totalPages = CInt(result)

        Catch ex As Exception
            DevLog.Write("UtilFile", "GetPdfTotalPages() error: " & ex.Message)
            GoTo RETURN_0
        End Try
        Return totalPages
RETURN_0:
        Return 0
    End Function

    Public Shared Function GetPdfConvertStatus(ByVal filename As String) As Integer

        Dim status As Integer
        Try
            ' The leading "%" added to the parameter below makes the LIKE match any
            ' input_filefolder ending in filename, and ORDER BY id desc picks the newest queue
            ' entry.
            Dim sqlString As String = "SELECT TOP 1 [status] FROM dbo.[_CUB_pdfConvert_queue] WHERE input_filefolder LIKE @filename ORDER BY[_CUB_pdfConvert_queue_id] desc"

            Dim sqlparameters As SqlClient.SqlParameter()
            sqlparameters = New SqlClient.SqlParameter(0) {}

            sqlparameters(0) = New SqlClient.SqlParameter("filename", "%" & filename)

            Dim result As Object
            result = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlString, sqlparameters)
            ' With no matching row, ExecuteScalar returns Nothing and CInt gives 0. A database
            ' NULL makes CInt throw, which the catch also turns into 0.
            status = CInt(result)

        Catch ex As Exception
            DevLog.Write("UtilFile", "GetPdfConvertStatus() error: " & ex.Message)
            GoTo RETURN_0
        End Try

        Return status
RETURN_0:
        Return 0
    End Function
#End Region
    ''' <summary>
    ''' Replaces a placeholder author with the current contact's upload author. For example,
    ''' "Unspecified" is found at index 10 of the pattern, so it is replaced, while a real name such
    ''' as "Editor" gives -1 and is returned unchanged. If the lookup throws, the result is an empty
    ''' string.
    ''' </summary>
    Public Shared Function CleanUpFileAuthor(ByVal fileAuthor As String) As String
        Dim patterns As String = "#Document#Unspecified#"
        If patterns.IndexOf(fileAuthor, StringComparison.OrdinalIgnoreCase) > 0 Then
            Dim cubAuthor As String = ""
            Try
                cubAuthor = Security.GetUploadAuthor(Identity.ContactId, String.Empty)
            Catch ex As Exception
                DevLog.Write("CleanUpFileAuthor", ex.Message)
            End Try
            Return cubAuthor.Trim()
        End If
        Return fileAuthor
    End Function

    ''' <summary>
    ''' Files of different lengths are unequal at once. Otherwise both are read in 8-byte blocks,
    ''' compared as Int64 values, and the first differing block returns False.
    ''' </summary>
    Public Shared Function FilesAreEqual(ByVal first As FileInfo, ByVal second As FileInfo) As Boolean
        If first.Length <> second.Length Then
            Return False
        End If

        ' The number of 8-byte blocks, rounded up, e.g. a 20-byte file gives Ceiling(2.5) = 3
        ' blocks.
        Dim length As Integer = CInt(Math.Ceiling(first.Length / 8))

        Using fs1 As FileStream = first.OpenRead(), fs2 As FileStream = second.OpenRead()
            Dim one As Byte() = New Byte(7) {}, two As Byte() = New Byte(7) {}

            For i As Integer = 0 To length - 1
                fs1.Read(one, 0, 8)
                fs2.Read(two, 0, 8)

                If BitConverter.ToInt64(one, 0) <> BitConverter.ToInt64(two, 0) Then
                    Return False
                End If
            Next
        End Using

        Return True
    End Function
End Class
