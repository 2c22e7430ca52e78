Imports Renmenex.Common.Utilities
Imports System.Web
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.Business_Logic.FileHandling.Directories
Imports System.IO
Imports System.Drawing
Imports System.Web.Security
Imports System.Configuration
Imports Renmenex.Labelling
Imports System.Security.Principal
Partial Class JavaUpload
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' filePath is set once in Page_Load to the temp file that collects the uploaded bytes;
    ''' addFileToPageDirectory and AddToTempFolderOnly later move or delete that same file. savePath
    ''' is reassigned for each file name in addFileToPageDirectory.
    ''' </summary>
    Private savePath As String, tempPath As String, filePath As String
    ''' <summary>
    ''' Every response body that gets past the fileName check in Page_Load is wrapped in these tags,
    ''' and the ok or error elements are written between them.
    ''' </summary>
    Private openTag As String = "<javapowupload>", closeTag As String = "</javapowupload>"
    ''' <summary>
    ''' Template objects built in Page_Load from the defaultPageId and defaultPartId parameters. Val
    ''' turns a missing or non-numeric value into 0. They are passed on when missing directory pages
    ''' are created or repaired.
    ''' </summary>
    Private defaultPart As Obj, defaultPage As Obj
    Private CULabelling As Renmenex.Labelling.Labelling
    Private NLUserName As String = String.Empty
    Private langID As Integer = 0
    ''' <summary>
    ''' Read by addFileToPageDirectory when the uploaded name already exists in the target list.
    ''' True lets the existing file entry be updated and overwritten; otherwise the upload stays in
    ''' the tmp folder.
    ''' </summary>
    Private ReadOnly Property isReplace As Boolean
        Get
            'fix for order-in
            If Request.Params("chkOption") Is Nothing Then
                ' A request without chkOption never replaces existing files.
                Return False
            Else
                If Request.Params("chkOption").ToString.ToLower.IndexOf("on") > 0 Then
                    Return True
                End If
                Return False
            End If
        End Get
    End Property


    Private ReadOnly Property UserName() As String
        Get
            ' Contact users and token-based callers are resolved through the document manager web
            ' service; everyone else uses the authenticated identity name.
            If Renmenex.ContentUpdate.Security.IsNLContactUser Or Request.QueryString("token") IsNot Nothing Then
                ' The resolved name is cached in NLUserName, so the web service is called at most
                ' once per page instance.
                If String.IsNullOrEmpty(NLUserName) Then
                    Dim baseUri As String = String.Concat(ConfigurationManager.AppSettings("WebServiceDocumentManagerRoot"), "/token/GetUserID/")
                    Dim tokenRequest As System.Net.WebRequest = System.Net.WebRequest.Create(String.Concat(baseUri, Request.QueryString("token")))
                    Using tokenResponse As System.Net.WebResponse = tokenRequest.GetResponse()
                        Using reader As System.IO.StreamReader = New System.IO.StreamReader(tokenResponse.GetResponseStream())
                            ' The service replies with a plain integer user id. A negative id is
                            ' treated as a rejected token, and a non-numeric body makes
                            ' Integer.Parse throw.
                            Dim userID As Integer = Integer.Parse(reader.ReadToEnd)
                            If userID >= 0 Then
                                NLUserName = Renmenex.ContentUpdate.Security.GetUploadAuthor(userID)
                            Else
                                Throw New Exception("The token is not valid.")
                            End If
                        End Using
                    End Using
                End If
                Return NLUserName
            Else
                Return User.Identity.Name
            End If
        End Get
    End Property


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' TryParse leaves langID at 0 when lang is missing or invalid, so the labels fall back to
        ' language 0.
        Integer.TryParse(Request.QueryString("lang"), langID)
        CULabelling = New Renmenex.Labelling.Labelling(langID)
        Dim currentPageDirectory As New Obj()
        defaultPart = New Obj(CInt(Val(Request.Params("defaultPartId"))))
        defaultPage = New Obj(CInt(Val(Request.Params("defaultPageId"))))
        ' pageId is required: CInt fails on a missing or non-numeric value. Its template path
        ' decides where the temp folder lives.
        currentPageDirectory.Load(CInt(Request.Params("pageId")))
        tempPath = Server.MapPath(currentPageDirectory.Web.TemplatePath & "temp")
        ' A failed folder creation is only logged; the later file open will surface the real
        ' error.
        If Not UtilDirectory.MakeFolder(tempPath) Then
            DevLog.Write("JavaUpload.aspx", String.Format("Create temp directory failed! currentPageDirectory.Web.TemplatePath={0}", currentPageDirectory.Web.TemplatePath))
        End If

        Dim fileName As String = If(Request.QueryString("fileName"), String.Empty)
        ' Only the part after the last "/" is kept. For example, "docs/sub/a.txt" becomes "a.txt",
        ' and a name ending in "/" becomes empty, which ends the request at the check below.
        fileName = fileName.Substring(fileName.LastIndexOf("/") + 1)
        If (Not String.IsNullOrEmpty(fileName)) Then
            'file name was empty when creating local files on the client on the URL you type in to upload 
            fileName = HttpUtility.UrlDecode(fileName).Replace("..\\", "")
        End If

        ' Boolean.Parse accepts only "true" or "false" (any case); any other non-empty value
        ' throws before the response is opened.
        Dim isMultiPart As Boolean = If(String.IsNullOrEmpty(Request.QueryString("isMultiPart")), False, Boolean.Parse(Request.QueryString("isMultiPart")))

        Dim isCheckAction As Boolean = If(String.IsNullOrEmpty(Request.QueryString("action")), False, Request.QueryString("action").ToLower.Equals("check"))
        Dim isUploadAction As Boolean = If(String.IsNullOrEmpty(Request.QueryString("action")), False, Request.QueryString("action").ToLower.Equals("upload"))
        ' Without totalSize the expected size is 0, so the first chunk already counts as the
        ' complete file.
        Dim fileSize As Long = If(String.IsNullOrEmpty(Request.QueryString("totalSize")), 0, Long.Parse(Request.QueryString("totalSize")))

        ' fid is reduced to a bare file name. It is prefixed to the stored name so that parallel
        ' uploads of the same file name get separate temp files.
        Dim fid As String = If(String.IsNullOrEmpty(Request.QueryString("fid")), String.Empty, Path.GetFileName(HttpUtility.UrlDecode(Request.QueryString("fid"))))
        If String.IsNullOrEmpty(fileName) OrElse String.IsNullOrEmpty(tempPath) Then
            ' Returning here writes nothing, not even the open and close tags.
            Return
        End If
        Dim saveDirectory = GetPath(tempPath).Replace("/", "\")

        Response.Write(openTag)

        filePath = Path.Combine(saveDirectory, fid & UtilCommon.GetValidFilename(fileName, "file", False))
        Dim fi As New FileInfo(filePath)
        ' The check action lets the client resume: it reports how many bytes of this temp file
        ' already exist, or 0 when none do.
        If isCheckAction Then
            'check temp: exist?
            If Not Directory.Exists(saveDirectory) Then
                WriteError(CULabelling.getString("JavaUpload_PathNotFound") & saveDirectory)
            ElseIf Not fi.Exists Then
                Response.Write("<ok size='0'/>")
            Else
                Response.Write("<ok size='" & fi.Length.ToString() & "'/>")
            End If
        Else
            Dim fs As FileStream = Nothing
            Try
                ' IsEmptyFolder marks a request that only creates a folder structure, so no bytes
                ' are written and the structure is built at once.
                If Request.Params("IsEmptyFolder") Is Nothing Then
                    If isMultiPart AndAlso Request.Files.Count < 1 Then
                        WriteError(CULabelling.getString("JavaUpload_NoChunk"))
                    End If
                    ' Chunks are appended to an existing temp file, so repeated requests with the
                    ' same fid and name build the file piece by piece.
                    If System.IO.File.Exists(filePath) Then
                        fs = System.IO.File.Open(filePath, FileMode.Append)
                    Else
                        fs = System.IO.File.Create(filePath)
                    End If
                    If Not fs Is Nothing Then
                        ' A plain upload carries the bytes as the raw request body; a multipart
                        ' upload carries them in the first posted file.
                        If Not isMultiPart Then
                            SaveFile(Request.InputStream, fs)
                        Else
                            SaveFile(Request.Files(0).InputStream, fs)
                        End If
                        fs.Close()
                    End If
                    ' The directory structure is built only once the temp file reaches the
                    ' announced total size. For example, with totalSize 100000, a first chunk of
                    ' 40960 bytes stops here, and the chunk that brings the length to 100000
                    ' triggers the build.
                    If (New FileInfo(filePath).Length >= fileSize) Then
                        Dim [structure] As System.Collections.Hashtable = readUploadStructure(Request)
                        buildPageDirectoryStructure([structure], currentPageDirectory, defaultPage, defaultPart)
                    End If
                Else
                    Dim [structure] As System.Collections.Hashtable = readUploadStructure(Request)
                    buildPageDirectoryStructure([structure], currentPageDirectory, defaultPage, defaultPart)
                End If
                Response.Write("<ok />")
            Catch ex As Exception
                ' The stream is closed on failure so the temp file is not left locked for the next
                ' chunk request.
                If Not fs Is Nothing Then
                    fs.Close()
                End If
                WriteError("Error: " & ex.ToString())
            End Try
        End If
        Response.Write(closeTag)
        Response.Flush()
    End Sub
    Private Sub WriteError(ByVal err As String)
        ' DevLog.Write returns the id of the new log entry. That id is formatted into the labelled
        ' message, so the client sees a reference instead of the raw error text.
        Dim oid As Integer = DevLog.Write("javaupload.aspx", err)
        Response.Write(String.Format("<error message=""" & CULabelling.getString("javaupload_devlogerr") & """ />", oid))
        Response.Flush()
    End Sub

    ''' <summary>
    ''' Only virtual paths starting with "/" or "~" are mapped. Anything else, or a mapping that
    ''' throws, comes back unchanged.
    ''' </summary>
    Private Function GetPath(ByVal path As String) As String
        If path.StartsWith("/") OrElse path.StartsWith("~") Then
            Try
                path = Server.MapPath(path)
            Catch ex As Exception
            End Try
        End If
        Return path
    End Function

    Private Sub SaveFile(ByVal sourceStream As Stream, ByVal fs As FileStream)
        Dim bytesRead As Integer
        ' The buffer holds 40960 bytes; Read may return fewer, and only the count returned is
        ' written.
        Dim buffer As Byte() = New Byte(40959) {}
        bytesRead = sourceStream.Read(buffer, 0, buffer.Length)
        'write the required bytes 

        Do While bytesRead <> 0
            fs.Write(buffer, 0, bytesRead)
            bytesRead = sourceStream.Read(buffer, 0, buffer.Length)
        Loop
    End Sub

    ''' <summary>
    ''' Creates a page named directoryName under parentPage using defaultPage as the template and
    ''' returns only its id. The caller reloads the page by that id.
    ''' </summary>
    Private Function createNewDirectoryPage(ByVal parentPage As Obj, ByVal defaultPage As Obj, ByVal defaultPart As Obj, ByVal directoryName As String) As Integer
        Dim createdDirectoryPage As Obj = UtilDirectory.CreateDirectoryPage(parentPage.Id, directoryName, defaultPage)
        Return createdDirectoryPage.Id
    End Function
    Private Sub addFileToPageDirectory(ByVal directoryPage As Obj, ByVal fileList As List(Of String))
        ' Folder-only requests carry no file, so nothing is registered.
        If Request.Params("IsEmptyFolder") IsNot Nothing Then
            Return
        End If
        ' A directory page with PageAsFileDirectory set to "1" does not take file entries, so the
        ' uploaded temp file is simply discarded.
        If directoryPage.Properties("PageAsFileDirectory").Value.Equals("1") Then
            Try
                System.IO.File.Delete(filePath)
            Catch
            End Try
        Else
            Dim newEntry As New Obj
            Dim newFile As New Obj()
            Dim allFileNames As New List(Of String)
            Dim isFileStoreDocument As Boolean = directoryPage.FileStore.Equals(FileStoreStatus.Database)
            If fileList Is Nothing Then
                Return
            End If

            Dim ObjSetDirectChild As Renmenex.ContentUpdate.ObjectSet = New ObjectSet()

            ' An explicit listid chooses the target list. Empty, "null" and "undefined" values
            ' fall back to the page's part file container, and an unparsable id loads id 0.
            If Request.QueryString("listid") IsNot Nothing AndAlso Not String.IsNullOrEmpty(Request.QueryString("listid").ToString) AndAlso Not Request.QueryString("listid").ToLower.Equals("null") AndAlso Not Request.QueryString("listid").ToLower.Equals("undefined") Then
                Dim requestedId As Integer = 0
                Int32.TryParse(Request.QueryString("listid").ToString.Trim, requestedId)
                ObjSetDirectChild.Load(requestedId)
            Else
                Dim partFile As Obj = UtilDirectory.getPartFileContainer(directoryPage)
                If Not partFile Is Nothing Then
                    If Not partFile.ObjectSets Is Nothing AndAlso partFile.ObjectSets.Count > 0 Then
                        ObjSetDirectChild = partFile.ObjectSets.Item(1)
                    Else
                        ObjSetDirectChild = Nothing
                        DevLog.Write("JavaUpload", "JavaUpload.aspx.vb", "-", "partFile.ObjectSets(1) does not exist")
                    End If
                End If
            End If

            ' Files are registered only when a list with a positive id was found; otherwise the
            ' uploaded file stays where it is.
            If Not ObjSetDirectChild Is Nothing AndAlso ObjSetDirectChild.Id > 0 Then
                ' Existing file names are collected so each upload can be classified as a
                ' replacement or a new entry.
                Dim existingFiles As Renmenex.ContentUpdate.Objects = ObjSetDirectChild.GetDirectChildObjects(CUClass.File)
                For Each existingFile As Obj In existingFiles
                    allFileNames.Add(existingFile.Properties("filename").Value)
                Next

                For Each newFileName As String In fileList
                    newFileName = UtilCommon.GetValidFilename(newFileName, "file", False)
                    If Not existingFiles Is Nothing AndAlso existingFiles.Count > 0 Then
                        ' The physical target folder is taken from the template path of the first
                        ' existing file in the list; an empty list falls back to the application's
                        ' current folder.
                        savePath = Server.MapPath(existingFiles.Item(1).Properties("templatepath").Value)
                    Else
                        savePath = Server.MapPath("")
                        DevLog.Write("JavaUpload", "JavaUpload.aspx.vb", "-", "existingFiles(1) does not exist")
                    End If
                    Dim saveTempPath As String = savePath & "tmp\"
                    UtilDirectory.MakeFolder(saveTempPath)
                    UtilDirectory.MakeFolder(savePath)
                    ' The upload is first moved into a tmp subfolder of the target, so a
                    ' same-named existing file is not touched unless replacement is allowed. The
                    ' move result is written into the response.
                    Response.Write(UtilDirectory.MoveResetFileDate(filePath, saveTempPath & newFileName, Request.QueryString("fixedDate").ToString))
                    Dim fiTempnew As New FileInfo(Path.Combine(saveTempPath, newFileName))
                    If allFileNames.Contains(newFileName) Then
                        ' Without replacement, a duplicate name is left in the tmp folder and no
                        ' entry is changed.
                        If isReplace Then
                            Dim existFile As Obj = UtilDirectory.getExistingFile(newFileName, ObjSetDirectChild)
                            replaceExistFile(fiTempnew, existFile, directoryPage)
                            UtilDirectory.MoveResetFileDate(saveTempPath & newFileName, savePath & newFileName, Request.QueryString("fixedDate").ToString)
                        End If
                    Else
                        UtilDirectory.MoveResetFileDate(saveTempPath & newFileName, savePath & newFileName, Request.QueryString("fixedDate").ToString)
                        Dim fi As New FileInfo(Path.Combine(savePath, newFileName))
                        ' Each new file gets a new list entry, and the file object inside that
                        ' entry carries the metadata. An entry without a file child is logged and
                        ' skipped.
                        newEntry = ObjSetDirectChild.AddEntry()
                        If Not newEntry.GetChildObjects(CUClass.File) Is Nothing AndAlso newEntry.GetChildObjects(CUClass.File).Count > 0 Then
                            newFile = newEntry.GetChildObjects(CUClass.File).Item(1)
                        Else
                            newFile = Nothing
                            DevLog.Write("JavaUpload", "JavaUpload.aspx.vb", "-", "newEntry.GetChildObjects(CUClass.File)(1) does not exist")
                            Continue For
                        End If
                        ' The path and template path are copied from the directory page only when
                        ' the file's own setting flags are "1".
                        If newFile.Properties("PathSetting").Value.Equals("1") Then
                            newFile.Properties("path").Value = directoryPage.Properties("filepath").Value
                        End If
                        If newFile.Properties("TemplatepathSetting").Value.Equals("1") Then
                            newFile.Properties("templatepath").Value = directoryPage.Properties("filetemplatepath").Value
                        End If
                        newFile.Properties("filename").Value = newFileName
                        newFile.Properties("Filetype").Value = fi.Extension.Replace(".", "")
                        ' Size is stored in thousands of bytes with two decimals. For example,
                        ' 2500 bytes gives "2.50".
                        newFile.Properties("Size").Value = (fi.Length / 1000).ToString("f2")
                        newFile.Properties("Date").Value = Date.Now.ToString()
                        newFile.Properties("Author").Value = UserName
                        newFile.Properties("FileStore").Value = CStr(directoryPage.FileStore)

                        ' For database-backed directories the file content is inserted into the
                        ' document store and the disk copy is deleted, so only the stored record
                        ' remains.
                        If isFileStoreDocument Then
                            UtilDirectory.InsertDocumentStore(fi, directoryPage, UtilCommon.MimeType(fi.Extension))
                            fi.Delete()
                        End If
                        UtilDirectory.InsertCUBFile(newFile, langID)
                        ' The tmp folder is removed only after the file has been registered.
                        UtilDirectory.DeleteFolder(saveTempPath)

                        'Publisher Architektur Konzept, s.9 - create SFFile-Object
                        If UtilCommon.IsSettingTrue("PDFBrowser") AndAlso (newFile.Properties("UsePDFBrowser").Value = "true" Or newFile.Properties("UsePDFBrowser").Value = "1") AndAlso newFile.Properties("filename").Value.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = newFile.Properties("filename").Value.Length - 4 Then
                            Dim sfFile As New File()
                            sfFile.LanguageCode = newFile.LanguageCode
                            sfFile.Load(newFile.Id)
                            'SendPDFConvertRequest Obj
                            UtilFile.SendPDFConvertRequest(sfFile)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub buildPageDirectoryStructure(ByVal incommingUploadStructure As System.Collections.Hashtable, ByVal mainPageDirectory As Obj, ByVal defaultPageDirectory As Obj, ByVal defaultPart As Obj)
        Try
            Const delimitor As String = "/"
            Dim rebuildDirectoryPage As New Obj()
            Dim currentChildDirectoryPage As Obj
            Dim traceCreateDirectoryFromRootPath As String
            Dim allDirectoryStructures As String()
            Dim pageDirectoryChildId As Integer
            Dim traceId As Integer = DevLog.Write("buildPageDirectoryStructure", "BEGIN --")
            For Each itemKey As String In incommingUploadStructure.Keys
                DevLog.Append(traceId, "For 1, Key: " & itemKey)
                ' With Temp4FileDirectorySearch, files only go to a temp folder, and no pages or
                ' list entries are created.
                If Not Request.QueryString("Temp4FileDirectorySearch") Is Nothing Then
                    DevLog.Append(traceId, "AddToTempFolderOnly(): " & itemKey)
                    AddToTempFolderOnly(itemKey, DirectCast(incommingUploadStructure(itemKey), List(Of String)))
                    DevLog.Append(traceId, "AddToTempFolderOnly() -- END")
                    Continue For
                End If

                ' An empty key means the file sits at the upload root, so it goes straight to the
                ' main directory page.
                If itemKey.Trim.Length = 0 Then
                    addFileToPageDirectory(mainPageDirectory, DirectCast(incommingUploadStructure(""), List(Of String)))
                    Continue For
                End If

                ' Contact users and token callers cannot create subpages; all their files land in
                ' the main directory regardless of folder.
                If Renmenex.ContentUpdate.Security.IsNLContactUser Or Request.QueryString("token") IsNot Nothing Then
                    addFileToPageDirectory(mainPageDirectory, DirectCast(incommingUploadStructure(itemKey), List(Of String)))
                    Continue For
                End If

                rebuildDirectoryPage.Load(mainPageDirectory.Id)
                ' Each key is a folder path ending in "/". Empty segments, such as the one after
                ' the trailing "/", are skipped.
                allDirectoryStructures = itemKey.Split(delimitor)
                traceCreateDirectoryFromRootPath = ""
                DevLog.Append(traceId, "arr size: " & allDirectoryStructures.Length)
                For p As Integer = 0 To allDirectoryStructures.Length - 1
                    DevLog.Append(traceId, "For 2: " & itemKey)
                    If String.IsNullOrEmpty(allDirectoryStructures.GetValue(p).ToString.Trim) Then
                        Continue For
                    End If
                    ' The path is rebuilt one segment at a time. For "a/b/" it becomes "/a" and
                    ' then "/a/b", and each step descends into or creates that page.
                    traceCreateDirectoryFromRootPath += delimitor & allDirectoryStructures.GetValue(p)

                    currentChildDirectoryPage = findChildDirectoryPage(rebuildDirectoryPage, traceCreateDirectoryFromRootPath)
                    If currentChildDirectoryPage Is Nothing Then
                        pageDirectoryChildId = createNewDirectoryPage(rebuildDirectoryPage, defaultPageDirectory, defaultPart, allDirectoryStructures.GetValue(p))
                        rebuildDirectoryPage.Load(pageDirectoryChildId)
                    Else
                        rebuildDirectoryPage.Load(currentChildDirectoryPage.Id)
                    End If

                    UtilDirectory.RepairDirectoryPage(rebuildDirectoryPage, defaultPart)
                    ' The lookup key is the path so far without its leading "/" but with a
                    ' trailing "/". It matches the table key only at the last segment, so
                    ' intermediate levels get a missing list and addFileToPageDirectory stops at
                    ' its fileList check.
                    addFileToPageDirectory(rebuildDirectoryPage, DirectCast(incommingUploadStructure(traceCreateDirectoryFromRootPath.Remove(0, 1) & delimitor), List(Of String)))


                Next
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a table with exactly one key: the client's folder path, mapped to a list holding the
    ''' uploaded file's name.
    ''' </summary>
    Private Function readUploadStructure(ByVal uploadRequest As HttpRequest) As System.Collections.Hashtable
        Const delimitor As String = "/"
        Dim traceId As Integer = DevLog.Write("readUploadStructure", "Begin...")

        Dim currentFilesInFolder As New List(Of String)
        Dim tempUploadStructure As New Hashtable
        Dim folderPath As String
        ' An empty-folder request has no FilePath_, so the folder comes from IsEmptyFolder with
        ' backslashes turned into "/".
        If Request.Params("FilePath_") Is Nothing Then
            folderPath = Request.Params("IsEmptyFolder").Replace("\", delimitor)
        Else
            folderPath = Request.Params("FilePath_")
            ' Keeps everything up to and including the last "/". For example,
            ' "docs/sub/report.pdf" becomes "docs/sub/", and a path without "/" becomes the empty
            ' root key.
            folderPath = folderPath.Substring(0, folderPath.LastIndexOf(delimitor) + 1)
        End If

        folderPath = HttpUtility.UrlDecode(folderPath)
        DevLog.Append(traceId, "Path = " & folderPath)
        If Not tempUploadStructure.ContainsKey(folderPath) Then
            tempUploadStructure.Add(folderPath, New List(Of String))
        End If
        currentFilesInFolder = tempUploadStructure(folderPath)

        Dim name As String = HttpUtility.UrlDecode(Request.Params("fileName"))
        ' Only the last segment of the fileName parameter is stored.
        currentFilesInFolder.Add(name.Substring(name.LastIndexOf(delimitor) + 1))

        DevLog.Append(traceId, "End")
        Return tempUploadStructure
    End Function
    ''' <summary>
    ''' Fills directoryHas with a relative folder path for each child page, mapped to the file names
    ''' in that page's first object set. The page is repaired with defaultPart first.
    ''' </summary>
    Private Sub PageDirectoryStructure(ByVal pageDirectory As Obj, ByRef directoryHas As Hashtable)
        Dim currentExisitingFilesInFolder As List(Of String)
        Dim fileDirectory As New Obj()
        Dim path As String = ""
        Dim targetPageDirectories As ContentUpdate.Objects
        UtilDirectory.RepairDirectoryPage(pageDirectory, defaultPart)
        For Each childDirectory As Obj In pageDirectory.GetChildObjects(CUClass.Page)
            ParentPath(childDirectory, pageDirectory.Id, path)
            If Not directoryHas.ContainsKey(path) Then
                directoryHas.Add(path, New List(Of String))
            End If
            targetPageDirectories = childDirectory.GetChildObjects(CUClass.ObjectSet)
            If targetPageDirectories.Count > 0 Then
                fileDirectory = targetPageDirectories.Item(1)
            Else
                Continue For
            End If
            For Each childFile As Obj In fileDirectory.GetChildObjects(CUClass.File)
                currentExisitingFilesInFolder = directoryHas.Item(path)
                currentExisitingFilesInFolder.Add(childFile.Properties("filename").Value)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Prepends names while walking up parents until the parent is rootId. For root R with child A
    ''' and grandchild B, calling it on B gives "B/" and then "A/B/".
    ''' </summary>
    Private Sub ParentPath(ByVal pageDirectory As Obj, ByVal rootId As Integer, ByRef path As String)
        path = pageDirectory.ObjName & "/" & path
        If Not pageDirectory.ParentId = rootId Then
            ParentPath(pageDirectory.Parent, rootId, path)
        End If
    End Sub

    ''' <summary>
    ''' Walks up the Parent chain from the child and returns True when it reaches parentId.
    ''' </summary>
    Private Function isParentDirectory(ByVal parentId As Integer, ByVal childDirectoryPage As Obj) As Boolean
        If Not parentId = childDirectoryPage.Id Then
            Return isParentDirectory(parentId, childDirectoryPage.Parent)
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Only the last segment of the given path is matched, case-insensitively, against the captions
    ''' of rootDirectoryPage's direct child pages. The function returns Nothing when no caption
    ''' matches.
    ''' </summary>
    Private Function findChildDirectoryPage(ByVal rootDirectoryPage As Obj, ByVal findDirectoryPath As String) As Obj
        Const delimitor As Char = "/"
        Dim allDirectoryPaths As String() = findDirectoryPath.Split(delimitor)
        Dim path As String = ""

        For Each directoryPage As Obj In rootDirectoryPage.GetDirectChildObjects(CUClass.Page)
            If directoryPage.Caption.Equals(allDirectoryPaths.GetValue(allDirectoryPaths.Length - 1).ToString, StringComparison.OrdinalIgnoreCase) Then
                If isParentDirectory(rootDirectoryPage.Id, directoryPage) Then
                    ' A matched page is given status 1 before it is returned for reuse.
                    If directoryPage.Status_Obj <> 1 Then
                        directoryPage.Status_Obj = 1
                    End If
                    Return directoryPage
                End If
            End If
        Next
    End Function


    Private Sub AddToTempFolderOnly(ByVal targetPath As String, ByVal fileList As List(Of String))
        ' The target temp folder arrives Base64-encoded in the query string, with "-_-" standing
        ' for "=".
        Dim targetTempFolder As String = Utility.Base64Decode2(Request.QueryString("Temp4FileDirectorySearch").ToString.Replace("-_-", "="))
        Dim folderName As String = targetPath.Replace("/", "\").Replace("\\", "\")
        If folderName.Trim.StartsWith("\") Then
            folderName.Remove(0, 1)
        End If
        folderName = CStr(folderName.Split("\").GetValue(0))

        targetTempFolder = (targetTempFolder & targetPath).Replace("\\", "\").Replace("/", "\")
        ' The decoded folder plus the client path must lie inside the page's
        ' Temp4FileDirectorySearch folder; any other location aborts the request.
        If Not DownloadFile.IsInFolder(targetTempFolder, Server.MapPath(New Obj(CInt(Request.Params("pageId"))).Web.TemplatePath & "/Temp4FileDirectorySearch/")) Then Throw New Exception("The temp folder is not valid.")

        UtilDirectory.MakeFolder(targetTempFolder)

        If Request.Params("IsEmptyFolder") IsNot Nothing Then
            Return
        End If

        ' Only the first name is used, because the single temp file in filePath can be moved only
        ' once.
        For Each newFileName As String In fileList
            UtilDirectory.MoveResetFileDate(filePath, targetTempFolder & Path.GetFileName(newFileName), Request.QueryString("fixedDate").ToString)
            Exit For
        Next

    End Sub

    ''' <summary>
    ''' Updates size, date and author on an existing file entry. For database storage, the new
    ''' content is also inserted into the document store.
    ''' </summary>
    Private Sub replaceExistFile(ByVal newFile As FileInfo, ByVal existedFile As Obj, ByVal directoryPage As Obj)
        Try
            existedFile.Properties("Size").Value = (newFile.Length / 1000).ToString("f2")
            existedFile.Properties("Date").Value = Date.Now.ToString()
            existedFile.Properties("Author").Value = Identity.IdentityName
            If existedFile.FileStore = FileStoreStatus.Database Then
                UtilDirectory.InsertDocumentStore(newFile, directoryPage, UtilCommon.MimeType(newFile.Extension))
            End If
        Catch ex As Exception
            ' Failures are logged and swallowed, so the caller still moves the new file over the
            ' old one.
            DevLog.Write("JavaUpload", "replaceExistFile", "replaceExistFile", ex.ToString)
        End Try
    End Sub

End Class
