' Mirrors a folder on disk into the page tree, or cleans up a page's template folder on disk,
' depending on the task's RetrieveDirection. OnStart first runs LoadParameter, which fills the
' fields from the task values and loads the default page and part objects. Direction 1 fills blank
' settings on the target page from the default page and then calls RetrieveDirectory.
' RetrieveDirectory repairs the page, lets AddPhysicalFiles register the disk files, and, when
' IncludeSubDirectory is set, creates a child page per subfolder and recurses into it. Direction 2
' walks the page's folder through CleanUpDirectory and CleanUpFile, deleting files no longer in
' use and then folders left empty. WebPath and mLogID are shared by all of these methods, so
' LoadParameter (or SetWebPath) must run before any file is copied.
Imports System.IO
Imports Renmenex.Utility.DirectoryUtil
Imports Renmenex.ObjectConstant

Public Class RetrieveFileExtended
    Inherits ProcessBase


#Region " Global Variables "
    ''' <summary>
    ''' Log entry id returned by DevLog.Write in OnStart; every later DevLog.Append attaches to it,
    ''' so it is 0 until OnStart has run.
    ''' </summary>
    Private mLogID As Integer
    ''' <summary>
    ''' Loaded in LoadParameter from the "DefaultPage:" entry; OnStart copies its directory settings
    ''' into blank properties of the target page, and it stays an unloaded Obj when no such entry
    ''' exists.
    ''' </summary>
    Private defaultPageObject As New Obj

    ''' <summary>
    ''' Loaded from the "DefaultPart:" entry and handed to RepairDirectoryPage for every page that
    ''' RetrieveDirectory processes.
    ''' </summary>
    Private defaultPartObject As New Obj
    ''' <summary>
    ''' Root folder used to build copy targets in AddPhysicalFiles; LoadParameter overwrites it from
    ''' the "webpath" setting on each OnStart.
    ''' </summary>
    Private WebPath As String = String.Empty
    ''' <summary>
    ''' When True, RetrieveDirectory rethrows after logging; otherwise errors are only logged and
    ''' the caller carries on.
    ''' </summary>
    Private throwException As Boolean = False
    ''' <summary>
    ''' 1 imports the source folder, 2 cleans up the target page's folder; OnStart ignores any other
    ''' value.
    ''' </summary>
    Private mRetrieveDirection As Integer = 1
    Private mSourceDirectory As String = String.Empty
    Private mIncludeSubDirectory As Boolean = False
    Private mTargetPageId As Integer = 0
    Private mDefaultPageId As Integer = 0
    Private mDefaultPartId As Integer = 0
    Private mInsideWebApplication As Boolean = False
#End Region

#Region " Properties "
    '/// <summary>
    '/// Gets or sets the value of RetrieveDirection
    '/// </summary>
    Public Property RetrieveDirection() As Integer
        Get
            Return mRetrieveDirection
        End Get
        Set(ByVal Value As Integer)
            mRetrieveDirection = Value
        End Set
    End Property
    '/// <summary>
    '/// Gets or sets the value of SourceDirectory
    '/// </summary>
    Public Property SourceDirectory() As String
        Get
            Return mSourceDirectory
        End Get
        Set(ByVal Value As String)
            mSourceDirectory = Value
        End Set
    End Property
    '/// <summary>
    '/// Gets or sets the value of IncludeSubDirectory
    '/// </summary>
    Public Property IncludeSubDirectory() As Boolean
        Get
            Return mIncludeSubDirectory
        End Get
        Set(ByVal Value As Boolean)
            mIncludeSubDirectory = Value
        End Set
    End Property

    Public Property IsThrowException() As Boolean
        Get
            Return throwException
        End Get
        Set(ByVal Value As Boolean)
            throwException = Value
        End Set
    End Property

    '/// <summary>
    '/// Gets or sets the value of TargetPageId
    '/// </summary>
    Public Property TargetPageId() As Integer
        Get
            Return mTargetPageId
        End Get
        Set(ByVal Value As Integer)
            mTargetPageId = Value
        End Set
    End Property
    '/// <summary>
    '/// Gets or sets the value of DefaultPageId
    '/// </summary>
    Public Property DefaultPageId() As Integer
        Get
            Return mDefaultPageId
        End Get
        Set(ByVal Value As Integer)
            mDefaultPageId = Value
        End Set
    End Property
    '/// <summary>
    '/// Gets or sets the value of DefaultPartId
    '/// </summary>
    Public Property DefaultPartId() As Integer
        Get
            Return mDefaultPartId
        End Get
        Set(ByVal Value As Integer)
            mDefaultPartId = Value
        End Set
    End Property

    '/// <summary>
    '/// Gets or sets the value of InsideWebApplication
    '/// </summary>
    Public Property InsideWebApplication() As Boolean
        Get
            Return mInsideWebApplication
        End Get
        Set(ByVal Value As Boolean)
            mInsideWebApplication = Value
        End Set
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Entry point of the task; both branches do nothing unless TargetPageId loads a page with Id
    ''' &gt; 0.
    ''' </summary>
    Public Overrides Sub OnStart()

        mLogID = DevLog.Write("RetrieveFileExtended", "RetrieveFileExtended.vb", "RetrieveFileExtended", "")

        ' Must run before the page load because TargetPageId comes from Value4.
        LoadParameter()

        Dim targetPage As New Page
        targetPage.Load(TargetPageId)

        If RetrieveDirection = 1 Then

            DevLog.Append(mLogID, "RetrieveFileExtended: RetrieveDirection = 1 (Retrieve all files/folders)")

            If targetPage.Id > 0 Then


                ' A value of "0" is treated the same as a blank one, so the default page's setting
                ' replaces it.
                If String.IsNullOrEmpty(targetPage.Properties("PageAsFileDirectory").Value) Or targetPage.Properties("PageAsFileDirectory").Value = "0" Then
                    'Update targetPage PageAsFileDirectory with Default Page PageAsFileDirectory Value'
                    targetPage.Properties("PageAsFileDirectory").Value = defaultPageObject.Properties("PageAsFileDirectory").Value
                End If

                If String.IsNullOrEmpty(targetPage.Properties("DirectoryName").Value) Then
                    'Update targetPage DirectoryName with Default Page DirectoryName Value'
                    targetPage.Properties("DirectoryName").Value = defaultPageObject.Properties("DirectoryName").Value
                End If

                If String.IsNullOrEmpty(targetPage.Properties("FilePath").Value) Then
                    'Update targetPage FilePath with Default Page FilePath Value'
                    targetPage.Properties("FilePath").Value = defaultPageObject.Properties("FilePath").Value
                End If

                If String.IsNullOrEmpty(targetPage.Properties("FileTemplatePath").Value) Then
                    'Update targetPage FileTemplatePath with Default Page FileTemplatePath Value'
                    targetPage.Properties("FileTemplatePath").Value = defaultPageObject.Properties("FileTemplatePath").Value
                End If

                ' The two-argument overload imports without replacing files that are already
                ' registered.
                RetrieveDirectory(SourceDirectory, targetPage)

            End If
        ElseIf RetrieveDirection = 2 Then

            If targetPage.Id > 0 Then

                Dim folderPath As String = targetPage.Properties("FileTemplatePath").Value

                ' A template path made only of slashes, such as "/", trims to empty, so the site
                ' root is never cleaned.
                If folderPath.Trim("/".ToCharArray()) <> String.Empty Then

                    Dim dirRoot As String = Utility.GetSettingValue("webpath")
                    If dirRoot.EndsWith("\") = False Then
                        dirRoot = dirRoot & "\"
                    End If

                    Dim directoryFullName As String = folderPath
                    ' Example: webpath "C:\web" and FileTemplatePath "/files/docs/" give
                    ' "C:\web\files\docs".
                    directoryFullName = Path.Combine(dirRoot.TrimEnd("\".ToCharArray()), folderPath.Replace("/", "\").Trim("\".ToCharArray()))

                    If Directory.Exists(directoryFullName) Then
                        Dim di As New DirectoryInfo(directoryFullName)
                        ' The original slash form of folderPath is passed on because CleanUpFile
                        ' looks records up by template path, not by disk path.
                        CleanUpDirectory(di, folderPath)
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the task values: Value1 direction, Value2 source folder, Value3 subfolder flag, Value4
    ''' target page, Value5 default page/part list.
    ''' </summary>
    Private Sub LoadParameter()


        ' Replaces each run of four backslashes in the setting with two.
        WebPath = Utility.GetSettingValue("webpath").Replace("\\\\", "\\")

        If Not String.IsNullOrEmpty(Me.Task.Value1) Then
            ' TryParse sets the field to 0 on bad input, and OnStart then does nothing.
            Integer.TryParse(Me.Task.Value1, mRetrieveDirection)
        End If

        If Not String.IsNullOrEmpty(Me.Task.Value2) Then
            mSourceDirectory = Me.Task.Value2
            ' Adding the trailing backslash makes the StartsWith check below compare whole folder
            ' names.
            If Not mSourceDirectory.EndsWith("\") Then
                mSourceDirectory &= "\"
            End If

            If String.IsNullOrEmpty(WebPath) = False Then
                If WebPath.EndsWith("\") = False Then
                    WebPath = WebPath & "\"
                End If

                ' Example: source "C:\web\files\" with WebPath "C:\web\" gives True; the flag
                ' keeps its old value when Value2 or webpath is empty.
                mInsideWebApplication = mSourceDirectory.StartsWith(WebPath)

            End If

        End If

        If Not String.IsNullOrEmpty(Me.Task.Value3) Then
            ' Only "1" or "true" (any case) switch subfolders on; any other non-empty text
            ' switches them off, and an empty value leaves the setting unchanged.
            If Me.Task.Value3 = "1" Or Me.Task.Value3.Equals("true", StringComparison.OrdinalIgnoreCase) = True Then
                mIncludeSubDirectory = True
            Else
                mIncludeSubDirectory = False
            End If
        End If

        If Not String.IsNullOrEmpty(Me.Task.Value4) Then
            Integer.TryParse(Me.Task.Value4, mTargetPageId)
        End If

        '/// load default parameter
        Dim parameterArray As String() = Me.Task.Value5.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        For Each param As String In parameterArray
            If param.StartsWith("DefaultPage:", StringComparison.OrdinalIgnoreCase) Then
                param = param.Remove(0, "DefaultPage:".Length).Trim
                Integer.TryParse(param, mDefaultPageId)

                defaultPageObject.Load(mDefaultPageId)
            ElseIf param.StartsWith("DefaultPart:", StringComparison.OrdinalIgnoreCase) Then
                param = param.Remove(0, "DefaultPart:".Length).Trim
                Integer.TryParse(param, mDefaultPartId)

                defaultPartObject.Load(mDefaultPartId)
            End If
        Next
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Passing 1 as the first-child slot means the capture inside the full overload never fires for
    ''' calls made through this overload.
    ''' </summary>
    Public Sub RetrieveDirectory(ByVal directoryFullPath As String, ByVal pageObject As Page, ByVal isReplaceFileIfExist As Boolean)

        RetrieveDirectory(directoryFullPath, pageObject, 1, isReplaceFileIfExist)

    End Sub
    '/// <summary>
    '/// RetrieveDirectory
    '/// </summary>
    '/// <param name="directoryFullPath"></param>
    '/// <param name="pageObject"></param>
    Public Sub RetrieveDirectory(ByVal directoryFullPath As String, ByVal pageObject As Page, ByRef newRootChildPageId As Integer, ByVal isReplaceFileIfExist As Boolean)

        Try


            ' A missing folder is skipped without logging.
            If Directory.Exists(directoryFullPath) Then

                UtilDirectory.CorrectFileTemplatePath(pageObject)

                UtilDirectory.RepairDirectoryPage(pageObject, defaultPartObject)

                ' Reloads the page so the file section below sees the state written by the repair
                ' calls.
                pageObject.Load(pageObject.Id)

                Dim di As New DirectoryInfo(directoryFullPath)

                '/// files section
                AddPhysicalFiles(di, pageObject, isReplaceFileIfExist)

                '/// folders section
                If IncludeSubDirectory Then
                    Dim subDirectories() As DirectoryInfo = di.GetDirectories()
                    For Each subDirectory As DirectoryInfo In subDirectories
                        '/// Create Directory Page
                        Dim errCode As PublicFileOperationCODE

                        ' Creates a child page named after the subfolder; the returned error code
                        ' is not examined here.
                        Dim subPageId As Integer = UtilDirectory.CreateDirPage(pageObject, subDirectory.Name, DefaultPageId, DefaultPartId, True, errCode)

                        If newRootChildPageId <= 0 Then
                            newRootChildPageId = subPageId
                        End If

                        Dim subPageObj As New Page
                        subPageObj.Load(subPageId)

                        '/// Retrieve directory
                        If subPageObj.Id > 0 Then

                            ' The recursion uses the three-argument overload, so deeper pages
                            ' never change newRootChildPageId; the replace flag is carried down.
                            RetrieveDirectory(subDirectory.FullName, subPageObj, isReplaceFileIfExist)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            DevLog.Append(mLogID, String.Format("RetrieveDirectory: directoryFullPath=[{0}]; pageObject=[{1}]; Message: {2}", directoryFullPath, pageObject.Id.ToString(), ex.Message))
            ' Without the flag the exception is swallowed, and a sibling call in the parent loop
            ' still runs.
            If (IsThrowException) Then
                Throw ex
            End If
        End Try

    End Sub


    Public Sub RetrieveDirectory(ByVal directoryFullPath As String, ByVal pageObject As Page)

        RetrieveDirectory(directoryFullPath, pageObject, False)

    End Sub

    ''' <summary>
    ''' Builds a lowercase list of file names already registered on the page, then registers each
    ''' disk file not in it; when isReplaceIfExist is set, it instead refreshes the record of each
    ''' disk file already listed.
    ''' </summary>
    Private Sub AddPhysicalFiles(ByVal inputDirectory As DirectoryInfo, ByVal targetPage As Page, ByVal isReplaceIfExist As Boolean)
        '/// add only files that not exist in current page

        Dim mFileNameList As New List(Of String)

        '/// Get current PageAsFileObj files (in database)
        Dim partFileContainer As Obj = UtilDirectory.getPartFileContainer(targetPage)
        Dim os As ObjectSet
        If Not partFileContainer Is Nothing AndAlso partFileContainer.Objects.Count > 0 Then

            os = partFileContainer.ObjectSets(1)
            For Each cubFileObject As Obj In os.GetChildObjects(9)

                Dim cubLowerFilename As String = cubFileObject.Properties("Filename").Value.ToLower()
                ' Names are lowercased so that "Report.PDF" and "report.pdf" count as the same
                ' file; blank names are ignored.
                If cubLowerFilename <> String.Empty AndAlso (Not mFileNameList.Contains(cubLowerFilename)) Then

                    mFileNameList.Add(cubLowerFilename)

                End If


            Next

        End If

        '/// loop through all directoryInfo and add file 
        Try

            Dim fileInfoArray() As FileInfo = inputDirectory.GetFiles()

            For Each fileInfo As FileInfo In fileInfoArray
                Dim filename As String = fileInfo.Name.Trim()

                If Not mFileNameList.Contains(filename.ToLower()) Then

                    Dim targetObj As Obj = New Obj()
                    Dim objFile As Obj = New Obj()


                    targetObj = os.AddEntry()
                    objFile = targetObj.GetChildObjects(9)(1)


                    objFile.Properties("filename").Value = filename
                    objFile.Properties("Filetype").Value = fileInfo.Extension.Replace(".", "")
                    ' Size is in thousands of bytes to two decimals: 2048 bytes gives "2.05" (the
                    ' decimal separator follows the current culture).
                    objFile.Properties("Size").Value = (CDbl(fileInfo.Length) / 1000.0).ToString("f2")
                    objFile.Properties("Date").Value = System.DateTime.Now.ToString()
                    objFile.Properties("Author").Value = Identity.Name
                    objFile.Properties("FileStore").Value = CType(targetPage.FileStore, Integer).ToString()


                    '/// Copy Physical File To the pageObject's directory
                    Dim directoryFullPath As String = objFile.Properties("TemplatePath").Value.Replace("/", "\").Trim("\".ToCharArray())
                    ' Example: TemplatePath "/files/docs/" becomes "files\docs", then
                    ' WebPath\files\docs\name.ext.
                    directoryFullPath = Path.Combine(WebPath, directoryFullPath)
                    directoryFullPath = Path.Combine(directoryFullPath, fileInfo.Name)

                    If objFile.FileStore = FileStoreStatus.Database Then
                        UtilDirectory.InsertDocumentStore(fileInfo, targetPage, UtilCommon.MimeType(fileInfo.Extension))
                    Else
                        Try


                            ' Skips the copy when the source already sits at the target, since
                            ' File.Copy cannot copy a file onto itself.
                            If Not fileInfo.FullName.Equals(directoryFullPath, StringComparison.OrdinalIgnoreCase) Then
                                IO.File.Copy(fileInfo.FullName, directoryFullPath, True)
                            End If


                        Catch ex As Exception
                            ' A failed copy is only logged; the file record is still inserted
                            ' below.
                            DevLog.Append(mLogID, String.Format("AddPhysicalFiles: fileFullPath=[{0}]; target=[{1}]; Message: {2}", fileInfo.FullName, directoryFullPath, ex.Message))
                        End Try
                    End If

                    UtilDirectory.InsertCUBFile(objFile, -1)
                Else


                    ' Files already registered are left alone unless the caller asked for
                    ' replacement.
                    If isReplaceIfExist = True Then
                        '/// replace the existing file
                        Dim curFile As File = UtilDirectory.getExistingFile(filename.ToLower(), targetPage)
                        If curFile IsNot Nothing Then
                            '/// replace file 
                            curFile.Properties("Size").Value = (CDbl(fileInfo.Length) / 1000.0).ToString("f2")
                            curFile.Properties("Date").Value = System.DateTime.Now.ToString()
                            curFile.Properties("Author").Value = Identity.IdentityName

                            If curFile.FileStore = FileStoreStatus.Database Then
                                UtilDirectory.InsertDocumentStore(fileInfo, targetPage, UtilCommon.MimeType(fileInfo.Extension))
                            Else
                                Try
                                    Dim directoryFullPath As String = curFile.Properties("TemplatePath").Value.Replace("/", "\").Trim("\".ToCharArray())
                                    directoryFullPath = Path.Combine(WebPath, directoryFullPath)
                                    directoryFullPath = Path.Combine(directoryFullPath, fileInfo.Name)
                                    ' Overwrites the stored copy; any failure here is swallowed
                                    ' without a log entry.
                                    IO.File.Copy(fileInfo.FullName, directoryFullPath, True)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If

                End If
            Next
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Default overload: existing files are never replaced.
    ''' </summary>
    Private Sub AddPhysicalFiles(ByVal inputDirectory As DirectoryInfo, ByVal targetPage As Page)

        AddPhysicalFiles(inputDirectory, targetPage, False)

    End Sub

    ''' <summary>
    ''' OnStart resets WebPath in LoadParameter, so this value only holds for RetrieveDirectory
    ''' calls made directly after setting it.
    ''' </summary>
    Public Sub SetWebPath(ByVal value As String)

        WebPath = value

    End Sub

    ''' <summary>
    ''' Depth-first: files here are checked first, then each subfolder with its name appended to the
    ''' template path, so record lookups follow the folder layout.
    ''' </summary>
    Private Sub CleanUpDirectory(ByVal inputDirectory As DirectoryInfo, ByVal templatePath As String)

        Try

            Dim fileInfoArray() As FileInfo = inputDirectory.GetFiles()

            For Each fileInfo As FileInfo In fileInfoArray
                CleanUpFile(fileInfo, templatePath)
            Next

            Dim subDirectories() As DirectoryInfo = inputDirectory.GetDirectories()

            For Each subDirectory As DirectoryInfo In subDirectories
                CleanUpDirectory(subDirectory, Utility.AddLastSlash(templatePath) & subDirectory.Name)
            Next

            '/// Delete FolderInfo if not contain any file (so that when restore directory next time, it will not related pageasfile obj)
            '/// this true flag is for delete all files and folder recursively
            If inputDirectory.GetFiles("*.*", SearchOption.AllDirectories).Length = 0 Then
                inputDirectory.Delete(True)
            End If
        Catch ex As Exception
            ' One failure skips the remaining steps for this folder, including its own deletion,
            ' but the parent continues with its other subfolders.
            DevLog.Append(mLogID, String.Format("CleanUpDirectory: inputDirectory=[{0}]; Message: {1}", inputDirectory.FullName, ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the disk file only when the file record is unused or hidden and the image check also
    ''' finds it unused.
    ''' </summary>
    Private Sub CleanUpFile(ByVal inputFile As FileInfo, ByVal templatePath As String)

        Dim filename As String = inputFile.Name
        templatePath = Utility.AddFirstSlash(Utility.AddLastSlash(templatePath))

        ' Starts True, so a file with no visible image record passes the image half of the test.
        Dim nonInusedImage As Boolean = True

        Dim imageObj As New CubImage
        imageObj.LoadByFilePath(templatePath, filename)
        ' Hidden images are not checked and count as unused.
        If imageObj.ImageID > 0 And (imageObj.Hide = False) Then
            nonInusedImage = imageObj.FileIsUnused(imageObj.ImageID)
        End If

        Dim fileObj As New CubFile
        fileObj.LoadByFilePath(templatePath, filename)
        If fileObj.FileID > 0 And (fileObj.Hide = False) Then
            '/// Need to Update UsageCount, because leaving new page will not release objects
            fileObj.UpdateUsageCount()
            ' Reloads after UpdateUsageCount so that Inused reflects the refreshed count.
            fileObj.LoadByFilePath(templatePath, filename)
        End If

        If (fileObj.Inused = False Or fileObj.Hide = True) And nonInusedImage Then
            Try
                inputFile.Delete()
            Catch ex As Exception
                ' A locked or protected file is logged and skipped; the folder walk continues.
                DevLog.Append(mLogID, String.Format("CleanUpFile: inputFile=[{0}]; Message: {1}", inputFile.FullName, ex.Message))
            End Try
        End If

    End Sub


#End Region

#Region "Editor"

    ''' <summary>
    ''' Adds nothing to the base editor output.
    ''' </summary>
    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)
        MyBase.RenderEditorHtml(writer)

    End Sub


#End Region

End Class
