' Reconciles the download files and campaign images on disk with their database records, and can
' move file contents between the disk and a database document store. Each public entry point first
' sets up the shared log id and objFM, then calls the private RetrieveFileInfo. That method
' rebuilds five case-insensitive dictionaries: LoadPhysicalFiles and the recursive GetLocalFiles
' collect disk files keyed by web-relative path, and the database lists are keyed in the same way.
' Disk entries with no matching record are inserted with a status taken from object properties.
' Names with non-ASCII characters are copied to a valid name and the original is then deleted.
' Image inserts also produce a 90x70 copy through CreateCopiesImage.
Imports System.Web.HttpContext
Imports Renmenex.Labelling
Imports System.DirectoryServices
Imports System.IO

''' <summary>
''' Runs as a workflow step through OnStart, or is called directly through SynchronizeFiles or the
''' public RetrieveFileInfo. The dictionaries and objFM are instance state, so one instance should
''' not run two of these at once.
''' </summary>
Public Class RetrieveFileInformation : Inherits ProcessBase

    ''*********************************
    ''*** Declare Private Variables ***
    ''*********************************
#Region "Declare Private Variable"
    ''' <summary>
    ''' Disk files found under "files" folders, keyed by template path plus file name, for example
    ''' "/web1/files/a.pdf". The key comparer ignores case.
    ''' </summary>
    Private lstLocalFiles As Dictionary(Of String, FileInfo)
    ''' <summary>
    ''' Used only as a set of document-store paths: keys get Nothing as their value.
    ''' HideFileOrImageNotExistInCurrentObject checks against it alongside lstLocalFiles.
    ''' </summary>
    Private lstDBFilesChecking As Dictionary(Of String, FileInfo)
    ''' <summary>
    ''' Database file records not yet matched to a disk file. Matched keys are removed while the
    ''' local files are walked.
    ''' </summary>
    Private lstDBFiles As Dictionary(Of String, CubFile)
    Private lstLocalImages As Dictionary(Of String, FileInfo)
    ''' <summary>
    ''' Database image records keyed by TemplatePath plus FileName. Matched keys are removed in the
    ''' same way as for files.
    ''' </summary>
    Private lstDBImages As Dictionary(Of String, CubImage)
    ''' <summary>
    ''' Zero means no log entry exists yet. InitDevLogId replaces it once per instance, and every
    ''' DevLog.Append in this class writes to that entry.
    ''' </summary>
    Private devLogId As Integer = 0
    ''' <summary>
    ''' The object being processed. LoadPhysicalFiles, CreateCopiesImage and the "current object"
    ''' helpers read it, so it must be set before RetrieveFileInfo runs.
    ''' </summary>
    Private objFM As Obj
#End Region


    Public Sub New()

    End Sub

    ''************************************************************************************
    ''===========================<<< OVERRIDE METHODS >>>=======================================
    ''************************************************************************************
#Region "Implement Override Methods"
    ''' <summary>
    ''' Workflow entry point. It passes callByWorkflow True so each processed file and image is
    ''' echoed through WriteMessage, and any exception is reported as a message rather than
    ''' rethrown.
    ''' </summary>
    Public Overrides Sub OnStart()
        Me.WriteMessage(" Start Retrieving files & images information .....")
        Try
            ' Init LogId
            InitDevLogId()
            ' This must be assigned before RetrieveFileInfo, which falls back to objFM.Web when
            ' the workflow object has no webs.
            objFM = Me.Task.Workflow.Obj

            Me.RetrieveFileInfo(Me.Task.Workflow.Obj.Webs, Me.Task.Workflow.Obj.LastUserId, True)
        Catch ex As Exception
            Me.WriteMessage(" Error: " & ex.Message)
        End Try
        Me.WriteMessage(" End Retrieving files & images information.....")
    End Sub
#End Region

    ' Synchronize all files from DB to local then load files information and save into DB.
    Public Sub SynchronizeFiles(ByVal runObj As Obj)
        '' Init LogId
        InitDevLogId()

        ' Order matters here: stored contents are pulled to disk first, then disk is scanned into
        ' records, then object data is created, and finally usage is recalculated over the new
        ' records.
        DevLog.Append(devLogId, vbNewLine & "SynchronizeFiles - START")

        objFM = runObj
        ' Only download-class objects are synchronized; for any other object, or Nothing, only the
        ' start and end log lines are written.
        If Not objFM Is Nothing AndAlso objFM.ClassId = ObjectClass.CUS_DOWNLOAD Then
            ' Retrieve all files from DB to local.
            Dim CubFiles As CubFile = New CubFile
            ' Rebuilds local copies from the document store, so the scan that follows sees those
            ' files on disk.
            CubFiles.RetrieveFromDocumentStoreToCubFiles()
            ' Retrieve all files from local into DB.
            RetrieveFileInfo(runObj.Webs, runObj.LastUserId, False)
            ' Create new file object data
            CubFiles.Create_CUB_FILES_Object_Data(objFM.Properties("TemplatePath").Value)
            ' Re-calculate usage value after retrieve files information to db
            CubFiles.UpdateUsageForAllCubFiles()
        End If

        DevLog.Append(devLogId, vbNewLine & "SynchronizeFiles - END")
    End Sub

    ''' <summary>
    ''' Switches storage mode according to UtilCommon.IsSaveFileOnDB. In DB mode, loose files of a
    ''' download object are pushed into the document store. Otherwise every stored file is written
    ''' back to disk and the store is emptied. Both modes end with a rescan of disk into the
    ''' records.
    ''' </summary>
    Public Sub RetrieveFileInfo(ByVal runObj As Obj)
        '' Init LogId
        InitDevLogId()

        DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo(ByVal runObj As Obj) - START")

        objFM = runObj
        ' Neu class id la CUS_DOWNLOAD thi delete tat ca cac file hien tai tren he thong
        ' Insert cac file dang co tu folder file vao DB
        If UtilCommon.IsSaveFileOnDB Then
            DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo IsSaveFileOnDB")

            ' Moving files into the store applies only to download-class objects; other classes go
            ' straight to the rescan below.
            If Not objFM Is Nothing AndAlso objFM.ClassId = ObjectClass.CUS_DOWNLOAD Then
                Dim CubFiles As CubFile = New CubFile
                ' Retrieve all files from DB to local.
                CubFiles.RetrieveFromDocumentStoreToCubFiles()
                ' Lay tat cac cac file khong nam trong Document_Store
                Dim lstCubFiles As List(Of CubFile) = CubFiles.GetFilesNotIn_DocumentStore

                ' Each record with no document-store link is handled here. Its disk file under
                ' webpath plus TemplatePath is read fully into memory and saved as a DBFile row.
                For Each itm As CubFile In lstCubFiles
                    ' Records with a blank FileType are skipped and keep their disk file.
                    If Not itm.FileType.Trim = "" Then
                        ' Slashes are trimmed on both sides so the parts join with exactly one
                        ' "/". For example, webpath "C:/site/" and TemplatePath "/web1/files/"
                        ' give "C:/site/web1/files/a.pdf".
                        Dim filePath As String = Utility.RemoveEndSlash(Utility.GetSettingValue("webpath")) & "/" & _
                                Utility.RemoveBeginSlash(Utility.RemoveEndSlash(itm.TemplatePath)) & "/" & itm.FileName
                        If System.IO.File.Exists(filePath) Then
                            Dim newFileStream As IO.FileStream = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
                            ' The Long stream length is narrowed to Integer, and the byte array is
                            ' sized from it. A file of 2,500 bytes gives indexes 0 to 2499.
                            Dim fileLength As Integer = newFileStream.Length
                            Dim fileBinary(fileLength - 1) As Byte
                            newFileStream.Read(fileBinary, 0, fileLength)
                            newFileStream.Flush()
                            newFileStream.Close()
                            newFileStream = Nothing

                            ' Insert thong tin file vao DB
                            Dim rfi As DBFile = New DBFile
                            rfi.Filename = itm.FileName
                            rfi.Path = itm.TemplatePath
                            rfi.Filetype = itm.FileType
                            rfi.Size = fileLength
                            rfi.Counter = 0
                            ' The content type is built from the extension alone, so a record of
                            ' type "pdf" is stored as "application/pdf".
                            rfi.ContentType = String.Format("application/{0}", itm.FileType)
                            rfi.CreationDate = DateTime.Now
                            rfi.File = fileBinary
                            rfi.Save()
                            ' Insert thanh cong. Update DocumentStoreId values cho rfi va xoa file trong folder file
                            Try
                                ' Search is called after Save to get the new row's ID, which is
                                ' then written back to the record as its document-store link.
                                rfi.Search()
                                itm.Fk_DocumentStore_id = rfi.ID
                                itm.Update_DocumentStore_id()
                                ' Xoa file trong folder files neu khong co loi khi cap nhat DocumentStoreId
                                System.IO.File.Delete(filePath)
                            Catch
                            End Try
                        End If
                    End If
                Next
                ' After the move, the records in this template path that still have no
                ' document-store link are marked hidden.
                CubFiles.Update_CubFiles_NotIn_DocumentStoreToHide(objFM.Properties("templatePath").Value.Trim)
            End If
        Else
            ' File-system mode: any failure inside this block is only logged, and the rescan below
            ' still runs.
            Try
                ' Thuc hien phuc hoi lai trang thai ban dau truoc khi chuyen doi che do
                DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo FileSystem")
                Dim CubFiles As CubFile = New CubFile

                ' Retrieve all files from DB to local.
                CubFiles.RetrieveFromDocumentStoreToCubFiles()
                ' Every stored file is loaded with its contents, so memory use grows with the
                ' total size of the store.
                Dim DbFiles As New DBFile
                Dim lst As List(Of DBFile) = DbFiles.GetAll

                For Each itm As DBFile In lst
                    ' FileName
                    Dim fPath As String = Utility.RemoveEndSlash(Utility.GetSettingValue("webpath")) & "/" & _
                    Utility.RemoveBeginSlash(Utility.RemoveEndSlash(itm.Path))

                    ' The target folder is created on demand so nested template paths can be
                    ' restored.
                    If Not System.IO.Directory.Exists(fPath) Then
                        System.IO.Directory.CreateDirectory(fPath)
                    End If

                    Dim fName As String = fPath & "/" & itm.Filename

                    ' FileMode.CreateNew throws if the file already exists, so an existing disk
                    ' file is kept as it is and the stored copy is dropped.
                    If Not System.IO.File.Exists(fName) Then
                        Dim fs As New System.IO.FileStream(fName, IO.FileMode.CreateNew)
                        Try
                            fs.Write(itm.File, 0, itm.File.Length)

                            fs.Flush()
                        Finally
                            fs.Close()
                        End Try
                    End If
                    ' Clear stream in itm before deleting file.
                    itm.File = Nothing
                    ' The stored row is deleted even when the disk file already existed and
                    ' nothing was written.
                    itm.DeleteFile()

                    itm = Nothing
                Next

                Try
                    ' Links are cleared before DeleteAll so no record points at a removed store
                    ' row. A failure here is ignored.
                    CubFiles.Clear_All_DocumentStore_id()
                Catch ex As Exception
                End Try

                ' Xoa tat ca cac entry trong DB
                DbFiles.DeleteAll()
            Catch ex As Exception
                DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo FileSystem Error: " & ex.Message)
            End Try
        End If

        ' Runs in both modes. Any error is logged instead of propagating to the caller.
        Try
            Dim CubFiles As CubFile = New CubFile

            ' Retrieve all files from local into DB.
            Me.RetrieveFileInfo(runObj.Webs, runObj.LastUserId, False)

            ' Create new file object data
            CubFiles.Create_CUB_FILES_Object_Data(objFM.Properties("TemplatePath").Value)
        Catch ex As Exception
            DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo(runObj.Webs, runObj.LastUserId, False) Error: " & ex.Message)
        End Try

        DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo(ByVal runObj As Obj) - END")
    End Sub

    ''' <summary>
    ''' Scans one web's "files" folder as documents and its "img" and "headerbilder" folders as
    ''' images. Keys are prefixed with the template path, so TemplatePath "/web1" gives keys
    ''' starting "/web1/files/".
    ''' </summary>
    Private Sub LoadPhysicalFiles(ByVal web As Web)
        DevLog.Append(devLogId, vbNewLine & "LoadPhysicalFiles - Start")

        Dim dir As IO.DirectoryInfo
        Dim pathList As List(Of String) = New List(Of String)
        Dim Path As String
        Dim tmpObj As Obj = New Obj
        Dim listFiles As String = String.Empty
        Dim listImages As String = String.Empty

        Dim strTemplatePath As String = Utility.AddLastSlash(web.TemplatePath)

        ' check folder is loaded or not
        Path = Utility.GetSettingValue("webpath") & strTemplatePath
        ' Path is the webpath setting joined directly to the template path with its trailing
        ' slash, so the setting is expected to carry no trailing separator of its own.
        DevLog.Append(devLogId, vbNewLine & "Path = [" & Path & "]")

        ' pathList is a new local list on each call, so this check passes and the three folders
        ' are always scanned.
        If Not pathList.Contains(Path) Then
            pathList.Add(Path)

            dir = New DirectoryInfo(Path & Utility.AddLastSlash("files"))
            GetLocalFiles(dir, strTemplatePath & Utility.AddLastSlash("files"), False)

            dir = New DirectoryInfo(Path & Utility.AddLastSlash("img"))
            GetLocalFiles(dir, strTemplatePath & Utility.AddLastSlash("img"), True)

            dir = New DirectoryInfo(Path & Utility.AddLastSlash("headerbilder"))
            GetLocalFiles(dir, strTemplatePath & Utility.AddLastSlash("headerbilder"), True)

            'If objFM is Nothing then retrieve all files from all subdirectories.
            'The code below is used for retrieving files and images into the current object only.
            If Not objFM Is Nothing AndAlso (objFM.ClassId = ObjectClass.CUS_DOWNLOAD Or objFM.ClassId = ObjectClass.CUS_KAMPAGNE) Then
                Dim templatePath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(objFM.Properties("templatePath").Value))
                Dim basePath As String = Utility.RemoveBeginSlash(Utility.GetSettingValue("webpath")) & "\" & templatePath & "\"

                ' An empty template path would point the extra scan at the web root, so it is
                ' skipped.
                If templatePath.Trim.Length > 0 Then
                    If objFM.ClassId = ObjectClass.CUS_DOWNLOAD Then
                        Me.GetLocalFilesByCurrentObject(listFiles & ";files")
                    ElseIf objFM.ClassId = ObjectClass.CUS_KAMPAGNE Then
                        Me.GetLocalFilesByCurrentObject(listImages & ";img;headerbilder")
                    End If
                End If
            End If
        End If

        DevLog.Append(devLogId, vbNewLine & "LoadPhysicalFiles - End")
    End Sub


    ''************************************************************************************
    ''===========================<<< PRIVATE METHODS >>>=======================================
    ''************************************************************************************
    Private Sub RetrieveFileInfo(ByVal TargetWebs As Webs, ByVal lastUserId As Integer, ByVal callByWorkflow As Boolean)
        DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo - START")
        ' All five dictionaries are recreated on each call, so nothing carries over from an
        ' earlier run on the same instance.
        lstLocalFiles = New Dictionary(Of String, FileInfo)(StringComparer.CurrentCultureIgnoreCase)
        lstDBFilesChecking = New Dictionary(Of String, FileInfo)(StringComparer.CurrentCultureIgnoreCase)
        lstDBFiles = New Dictionary(Of String, CubFile)(StringComparer.CurrentCultureIgnoreCase)
        lstLocalImages = New Dictionary(Of String, FileInfo)(StringComparer.CurrentCultureIgnoreCase)
        lstDBImages = New Dictionary(Of String, CubImage)(StringComparer.CurrentCultureIgnoreCase)

        Dim imgcRootImage As CubImage = New CubImage
        Dim curFile As CubFile = New CubFile
        Dim pathList As List(Of String) = New List(Of String)
        Dim tmpObj As Obj = New Obj


        Dim filestatus As Status

        ' Browse file & folder system and push to list
        If TargetWebs.Count > 0 Then
            For Each web As Web In TargetWebs
                LoadPhysicalFiles(web)
            Next
        Else
            LoadPhysicalFiles(objFM.Web)
        End If

        Dim lstRootImages As List(Of CubImage) = imgcRootImage.GetAll()
        Dim lstCubFile As List(Of CubFile) = curFile.GetAll()

        ' push to list without duplicate file element
        For Each dbCubFile As CubFile In lstCubFile ' check list isn't exist
            ' Duplicate records collapse to the first one added under each key.
            If Not lstDBFiles.ContainsKey(dbCubFile.Fk_DocumentStore_id & "_" & dbCubFile.TemplatePath & dbCubFile.FileName) Then
                ' A record with no document-store link is keyed as TemplatePath plus FileName,
                ' such as "/web1/files/a.pdf", which matches the disk key form. A linked record
                ' with id 12 is keyed "/web1/files/12_a.pdf" instead.
                If dbCubFile.Fk_DocumentStore_id = 0 Then
                    If Not lstDBFiles.ContainsKey(dbCubFile.TemplatePath & dbCubFile.FileName) Then
                        lstDBFiles.Add(dbCubFile.TemplatePath & dbCubFile.FileName, dbCubFile)
                    End If
                Else
                    If Not lstDBFiles.ContainsKey(dbCubFile.TemplatePath & dbCubFile.Fk_DocumentStore_id & "_" & dbCubFile.FileName) Then
                        lstDBFiles.Add(dbCubFile.TemplatePath & dbCubFile.Fk_DocumentStore_id & "_" & dbCubFile.FileName, dbCubFile)
                    End If
                End If
            End If
        Next

        ' push to list without duplicate image element
        For Each rootImage As CubImage In lstRootImages ' check list isn't exist
            ' The first image record per TemplatePath plus FileName wins; later duplicates are
            ' ignored.
            If Not lstDBImages.ContainsKey(rootImage.TemplatePath & rootImage.FileName) Then
                lstDBImages.Add(rootImage.TemplatePath & rootImage.FileName, rootImage)
            End If
        Next

        ' Browse list of local files and modify the same in table
        For Each itm As KeyValuePair(Of String, FileInfo) In lstLocalFiles
            curFile = New CubFile

            ' A disk file with a matching record keeps its record. The record changes only when
            ' the name has non-ASCII characters and no record yet refers to that original name.
            If lstDBFiles.ContainsKey(itm.Key) Then
                'Check file name has Non-ASCII char or not
                If UtilCommon.HaveNonASCIIChar(itm.Value.Name) Then
                    ''Check reffile name is exist
                    If Not curFile.IsExistedReferFile(itm.Key.Replace(itm.Value.Name, ""), itm.Value.Name) Then
                        ' The existing record takes the valid name, and the original name is kept
                        ' in ReferFileName. The disk file is copied to the new name before the
                        ' update and deleted afterwards, so a failure in between leaves the
                        ' original in place.
                        curFile = lstDBFiles(itm.Key)
                        curFile.ReferFileName = itm.Value.Name
                        curFile.FileName = UtilCommon.GetValidFilename(itm.Value.Name, "file", True)
                        itm.Value.CopyTo(itm.Value.Directory.FullName & "\" & curFile.FileName)
                        curFile.Update()
                        'Update filename to object property
                        UtilCommon.UpdateObj_Prop_Value_FileName(curFile.TemplatePath, curFile.FileName, curFile.ReferFileName, ObjectClass.CUS_DOWNLOAD)
                        itm.Value.Delete()
                    End If
                End If
                ' Removing the key marks this record as matched.
                lstDBFiles.Remove(itm.Key)
            Else
                ' The template path is the key with the file name removed. "/web1/files/a.pdf"
                ' becomes "/web1/files/".
                curFile.TemplatePath = itm.Key.Replace(itm.Value.Name, "")
                ' Size is stored in thousands of bytes: 2,500 bytes gives 2.5.
                curFile.FileSize = CDec(itm.Value.Length / 1000)
                curFile.Hide = False
                curFile.FileType = itm.Value.Extension.Replace(".", "")
                curFile.LastUser = lastUserId
                curFile.Created = itm.Value.CreationTime
                curFile.Modified = itm.Value.LastWriteTime

                'Check file name has Non-ASCII char or not
                If UtilCommon.HaveNonASCIIChar(itm.Value.Name) Then
                    curFile.ReferFileName = itm.Value.Name
                    curFile.FileName = UtilCommon.MakeNewFileName(itm.Value.DirectoryName, UtilCommon.GetValidFilename(itm.Value.Name, "file", True))
                    ' Status is looked up by the original name, because object properties still
                    ' refer to the file by that name.
                    filestatus = tmpObj.CheckStatus(curFile.TemplatePath, curFile.ReferFileName)
                Else
                    curFile.FileName = itm.Value.Name
                    curFile.ReferFileName = Nothing
                    filestatus = tmpObj.CheckStatus(curFile.TemplatePath, curFile.FileName)
                End If
                curFile.Path = Me.GetPath(curFile.TemplatePath)

                ' None means nothing refers to the file, Enable means in use and shown, and
                ' Disable means in use but disabled. Any other value is treated like None.
                If filestatus = Status.None Then
                    curFile.Disabled = False
                    curFile.Inused = False
                ElseIf filestatus = Status.Enable Then
                    curFile.Disabled = False
                    curFile.Inused = True
                ElseIf filestatus = Status.Disable Then
                    curFile.Disabled = True
                    curFile.Inused = True
                Else '' if no property value of obj exists.
                    curFile.Disabled = False
                    curFile.Inused = False
                End If

                ' Set Fk_DocumentStore_id for cub_file if files are saved on DB
                If UtilCommon.IsSaveFileOnDB Then
                    Try
                        ' When contents live in the document store, the new record is linked to
                        ' the store row with the same path and name; a lookup failure leaves the
                        ' link unset.
                        curFile.Fk_DocumentStore_id = CubFile.GetDocumentStoreID(curFile.TemplatePath, curFile.FileName)
                    Catch
                    End Try
                End If
                If Not curFile.ReferFileName Is Nothing Then '  'Check file name has Non-ASCII char or not
                    Dim objCubFile As CubFile = New CubFile
                    ' If a record already refers to this original name, nothing is inserted or
                    ' renamed, and the non-ASCII file stays on disk.
                    If Not objCubFile.IsExistedReferFile(curFile.TemplatePath, curFile.ReferFileName) Then
                        itm.Value.CopyTo(itm.Value.Directory.FullName & "\" & curFile.FileName)
                        curFile.Insert()

                        'Update filename to object property
                        If filestatus = Status.Enable Or filestatus = Status.Disable Then
                            ' Only properties that already refer to the file need their file name
                            ' rewritten to the new valid name.
                            UtilCommon.UpdateObj_Prop_Value_FileName(curFile.TemplatePath, curFile.FileName, curFile.ReferFileName, ObjectClass.CUS_DOWNLOAD)
                        End If
                        itm.Value.Delete()
                    End If
                Else
                    ' Create new for files
                    curFile.Insert()
                    '' Create new file object data
                    curFile.Create_CUB_FILES_Object_Data(curFile.TemplatePath)
                End If
            End If

            ' Logs the last name held by curFile. For a matched ASCII file, that is a new empty
            ' instance rather than the file's own record.
            If callByWorkflow Then
                ' update message to log
                WriteMessage(" Retrieving file " & curFile.FileName)
            End If
        Next

        ' Re-calculate usage value after retrieve files information to db
        curFile.UpdateUsageForAllCubFiles()

        ' Browse list of local image as Next
        For Each itm As KeyValuePair(Of String, FileInfo) In lstLocalImages
            ' Same matching rules as for files. A rename also rebuilds the resized copy and
            ' removes the old copies kept in "cuimgpath".
            If lstDBImages.ContainsKey(itm.Key) Then

                'Check file name has Non-ASCII char or not
                If UtilCommon.HaveNonASCIIChar(itm.Value.Name) Then
                    ''Check reffile name is exist
                    If Not imgcRootImage.IsExistedReferFile(itm.Key.Replace(itm.Value.Name, ""), itm.Value.Name) Then

                        ' The matched record replaces the shared instance, so later iterations
                        ' start from it until a new image instance is created.
                        imgcRootImage = lstDBImages(itm.Key)
                        imgcRootImage.ReferFileName = itm.Value.Name
                        imgcRootImage.FileName = UtilCommon.GetValidFilename(itm.Value.Name, "img", True)

                        itm.Value.CopyTo(itm.Value.Directory.FullName & "\" & imgcRootImage.FileName)
                        Me.CreateCopiesImage(imgcRootImage)
                        imgcRootImage.Update()

                        'Update filename to object property
                        UtilCommon.UpdateObj_Prop_Value_FileName(imgcRootImage.TemplatePath, imgcRootImage.FileName, imgcRootImage.ReferFileName, ObjectClass.CUS_KAMPAGNE)

                        'Delete old image file if replace image with new image 
                        Dim imgtmp As String = itm.Value.DirectoryName & "\cuimgpath"
                        ' Old copies are found by the original name and the recorded size list,
                        ' then removed once the renamed copy exists.
                        UtilCommon.DeleteCopiesImage(imgtmp, imgcRootImage.SizeHistory, imgcRootImage.ReferFileName)
                        itm.Value.Delete()
                    End If
                End If
                lstDBImages.Remove(itm.Key)
            Else
                imgcRootImage = New CubImage
                imgcRootImage.TemplatePath = itm.Key.Replace(itm.Value.Name, "")
                imgcRootImage.FileType = itm.Value.Extension.Replace(".", "")
                imgcRootImage.FileSize = CDec(itm.Value.Length / 1000)
                imgcRootImage.Hide = False
                ' The default size list matches the single 90x70 copy that CreateCopiesImage
                ' produces.
                imgcRootImage.SizeHistory = "90x70"
                imgcRootImage.Description = ""

                'Check file name has Non-ASCII char or not
                If UtilCommon.HaveNonASCIIChar(itm.Value.Name) Then
                    imgcRootImage.ReferFileName = itm.Value.Name
                    imgcRootImage.FileName = UtilCommon.MakeNewFileName(itm.Value.DirectoryName, UtilCommon.GetValidFilename(itm.Value.Name, "img", True))
                    filestatus = tmpObj.CheckStatus(imgcRootImage.TemplatePath, imgcRootImage.ReferFileName)
                Else
                    imgcRootImage.ReferFileName = Nothing
                    imgcRootImage.FileName = itm.Value.Name
                    filestatus = tmpObj.CheckStatus(imgcRootImage.TemplatePath, imgcRootImage.FileName)
                End If
                imgcRootImage.Path = Me.GetPath(imgcRootImage.TemplatePath)

                If filestatus = Status.None Then
                    imgcRootImage.Disabled = False
                    imgcRootImage.Inused = False
                ElseIf filestatus = Status.Enable Then
                    imgcRootImage.Disabled = False
                    imgcRootImage.Inused = True
                ElseIf filestatus = Status.Disable Then
                    imgcRootImage.Disabled = True
                    imgcRootImage.Inused = True
                Else '' if no property value  of obj exists.
                    imgcRootImage.Disabled = False
                    imgcRootImage.Inused = False
                End If

                imgcRootImage.LastUser = lastUserId
                imgcRootImage.Created = itm.Value.CreationTime
                imgcRootImage.Modified = itm.Value.LastWriteTime


                If Not imgcRootImage.ReferFileName Is Nothing Then ' 'Check file name has Non-ASCII char or not
                    Dim tmpImage As CubImage = New CubImage
                    ' A record already referring to this original name blocks the copy, the insert
                    ' and the delete, so the file is left as it is.
                    If Not tmpImage.IsExistedReferFile(imgcRootImage.TemplatePath, imgcRootImage.ReferFileName) Then
                        itm.Value.CopyTo(itm.Value.Directory.FullName & "\" & imgcRootImage.FileName)
                        Me.CreateCopiesImage(imgcRootImage)
                        imgcRootImage.Insert()

                        'Update filename to object property
                        If Not imgcRootImage.ReferFileName Is Nothing Then
                            If filestatus = Status.Enable Or filestatus = Status.Disable Then
                                UtilCommon.UpdateObj_Prop_Value_FileName(imgcRootImage.TemplatePath, imgcRootImage.FileName, imgcRootImage.ReferFileName, ObjectClass.CUS_KAMPAGNE)
                            End If
                        End If

                        itm.Value.Delete()
                    End If
                Else
                    ' An ASCII-named new image is inserted in place, with no rename and no
                    ' property update.
                    Me.CreateCopiesImage(imgcRootImage)
                    imgcRootImage.Insert()
                End If
            End If

            If callByWorkflow Then
                ' update message to log
                WriteMessage(" Retrieving image " & imgcRootImage.FileName)
            End If
        Next
        DevLog.Append(devLogId, vbNewLine & "RetrieveFileInfo - End")
    End Sub

    ' Get filename, file extension and create date and store to List
    Private Sub GetLocalFiles(ByVal folder As DirectoryInfo, ByVal templatepath As String, ByVal isImage As Boolean)
        ' Builds dictionary keys for one folder and recurses into its subfolders, with
        ' templatepath as the key prefix built up so far.
        Dim strKey As String

        DevLog.Append(devLogId, vbNewLine & "GetLocalFiles - Start")
        DevLog.Append(devLogId, vbNewLine & "templatepath = [" & templatepath & "]")
        ' A missing folder is logged and skipped, so webs without "img" or "headerbilder" folders
        ' are allowed.
        If Not folder.Exists Then
            DevLog.Append(devLogId, vbNewLine & "folder not exists [" & folder.FullName & "]")
            Return
        End If

        Dim files As FileInfo() = folder.GetFiles()
        Dim Name As String = ""
        DevLog.Append(devLogId, vbNewLine & "files count = " & files.Length)

        For Each fi As FileInfo In files
            Name = fi.Name
            If isImage Then
                ' Images are filtered by extension, ignoring case. Other files in image folders
                ' are ignored.
                If fi.Extension.ToUpper = ".JPG" Or fi.Extension.ToUpper = ".GIF" Or fi.Extension.ToUpper = ".BMP" Or fi.Extension.ToUpper = ".JPEG" Or fi.Extension.ToUpper = ".PNG" Then
                    If Not lstLocalImages.ContainsKey(templatepath & Name) Then
                        lstLocalImages.Add(templatepath & Name, fi)
                    End If
                End If
            Else
                If Not lstLocalFiles.ContainsKey(templatepath & Name) Then
                    'Save only pdf file in case of both existing (pdf version and swf version)
                    If fi.Extension.ToUpper = ".PDF" Then
                        lstLocalFiles.Add(templatepath & Name, fi)
                        ' The ".SWF" name assumes a three-letter extension. For "manual.pdf" the
                        ' key "/web1/files/manual.SWF" is removed, and the case-insensitive
                        ' comparer also matches "manual.swf".
                        strKey = templatepath & Name.Substring(0, Name.Length - 4) + ".SWF"
                        If lstLocalFiles.ContainsKey(strKey) Then
                            lstLocalFiles.Remove(strKey)
                        End If
                    ElseIf fi.Extension.ToUpper = ".SWF" Then
                        ' An SWF file is kept only if no PDF with the same base name is already
                        ' listed. Together with the PDF branch, this holds whichever of the two
                        ' comes first.
                        If Not lstLocalFiles.ContainsKey(templatepath & Name.Substring(0, Name.Length - 4) + ".PDF") Then
                            lstLocalFiles.Add(templatepath & Name, fi)
                        End If
                    Else
                        lstLocalFiles.Add(templatepath & Name, fi)
                    End If
                End If
            End If

        Next

        ' Subfolders are walked after the folder's own files, so PDF keys from this level are
        ' already present for the check below.
        Dim subfolders As DirectoryInfo() = folder.GetDirectories()

        For Each fi As DirectoryInfo In subfolders
            Name = fi.Name
            If isImage Then
                ' "cuimgpath" folders hold resized copies and are not treated as source images.
                If Not fi.Name.ToLower.EndsWith("cuimgpath") Then
                    Me.GetLocalFiles(fi, templatepath & Utility.AddLastSlash(Name), isImage)
                End If
            Else
                'Avoid scanning files in a folder if the PDF has already existed in lstLocalFiles
                If Not lstLocalFiles.ContainsKey(templatepath + fi.Name + ".PDF") Then
                    Me.GetLocalFiles(fi, templatepath & Utility.AddLastSlash(Name), isImage)
                End If
            End If
        Next

        DevLog.Append(devLogId, vbNewLine & "GetLocalFiles - End")
    End Sub

    ''' <summary>
    ''' Builds a comma list of copy sizes from "cuimgpath". For "banner.jpg" with copies
    ''' "banner90x70.jpg" and "banner200x100.jpg" it returns "90x70,200x100".
    ''' </summary>
    Private Function GetSizeHistory(ByVal fi As FileInfo) As String
        Dim listHis As String = ""
        Dim filename As String = fi.Name
        Dim imgPathHistory As New DirectoryInfo(fi.Directory.FullName & "\" & "cuimgpath")
        Dim fileOnlyname As String = filename.Substring(0, filename.Length - fi.Extension.Length)

        If imgPathHistory.Exists Then
            Dim heightwidth As String

            ' The pattern "banner*.jpg" also matches names such as "banner_old.jpg". These are
            ' dropped below because "_old" does not split into two numbers.
            For Each fis As FileInfo In imgPathHistory.GetFiles(fileOnlyname & "*" & fi.Extension)
                heightwidth = fis.Name.Substring(fileOnlyname.Length)
                heightwidth = heightwidth.Substring(0, heightwidth.Length - fi.Extension.Length)
                Dim splvalue() As String = heightwidth.Split("x")
                If splvalue.Length = 2 Then
                    If IsNumeric(splvalue(0)) Then
                        If IsNumeric(splvalue(1)) Then
                            listHis += "," & heightwidth
                        End If
                    End If
                End If
            Next

            If listHis.Length > 0 Then
                ' Removes the leading comma added by the first entry.
                listHis = listHis.Substring(1)

            End If

        End If

        Return listHis
    End Function

    ''' <summary>
    ''' Produces one 90x70 copy through the Image class, loaded with the current object's id, so
    ''' objFM must be set.
    ''' </summary>
    Private Sub CreateCopiesImage(ByVal rootImg As CubImage)
        Dim clsImg As New Image
        clsImg.Load(objFM.Id) 'id of parent obj
        clsImg.FileName = rootImg.FileName
        clsImg.ProcessImage(rootImg.FileName, 90, 70)
    End Sub

    ''' <summary>
    ''' Returns the last segment of a template path wrapped in slashes. "/web1/files/" gives
    ''' "/files/", while a path with no slash gives an empty string.
    ''' </summary>
    Private Function GetPath(ByVal templatePath As String) As String
        Dim path As String = String.Empty
        Dim tplPath = Utility.RemoveEndSlash(templatePath)
        If tplPath IsNot Nothing Then
            If tplPath.IndexOf("/") >= 0 And tplPath.IndexOf("/") < tplPath.Length Then
                path = tplPath.Substring(tplPath.LastIndexOf("/") + 1)
            End If
        End If
        If path <> String.Empty Then
            path = Utility.AddFirstSlash(Utility.AddLastSlash(path))
        End If
        Return path
    End Function

    ''' <summary>
    ''' Collect the DB files whose path is $listFolders for the current object.
    ''' </summary>
    ''' <param name="listFolders"></param>
    ''' <remarks></remarks>
    Private Sub GetDBFilesByCurrentObject(ByVal listFolders As String)
        ' Collects store entries whose Path equals the given string exactly. Only the keys are
        ' used, as a lookup set.
        If Not objFM Is Nothing AndAlso (objFM.ClassId = ObjectClass.CUS_DOWNLOAD Or objFM.ClassId = ObjectClass.CUS_KAMPAGNE) Then
            Dim dbFileObj As New DBFile
            Dim allDbFiles As List(Of DBFile) = dbFileObj.GetAll
            For Each dbf As DBFile In allDbFiles
                If dbf.Path = listFolders AndAlso Not lstDBFilesChecking.ContainsKey(dbf.Path & dbf.Filename) Then
                    lstDBFilesChecking.Add(dbf.Path & dbf.Filename, Nothing)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Load the local files or images located in the template path of the current object.
    ''' </summary>
    ''' <param name="listFolders"></param>
    ''' <remarks></remarks>
    Private Sub GetLocalFilesByCurrentObject(ByVal listFolders As String)
        ' Scans the current object's template folder, with keys prefixed by that path in slashes,
        ' such as "/web1/kampagne1/".
        If Not objFM Is Nothing AndAlso (objFM.ClassId = ObjectClass.CUS_DOWNLOAD Or objFM.ClassId = ObjectClass.CUS_KAMPAGNE) Then
            Dim templatePath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(objFM.Properties("templatePath").Value))
            ' The folder is webpath with its leading slash removed, joined with backslashes to the
            ' trimmed template path.
            Dim basePath As String = Utility.RemoveBeginSlash(Utility.GetSettingValue("webpath")) & "\" & templatePath & "\"

            ' ClassID = 9: Data
            ' ClassID = 6: Image
            Dim childPath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(Me.GetPath(objFM.Properties("templatePath").Value)))
            ' GetPath returns empty when the template path has no segment after a slash. In that
            ' case no scan is made.
            If Not String.IsNullOrEmpty(childPath) Then
                Dim childDir As New DirectoryInfo(basePath)

                If objFM.ClassId = ObjectClass.CUS_DOWNLOAD Then
                    Me.GetLocalFiles(childDir, Utility.AddFirstSlash(Utility.AddLastSlash(templatePath)), False)
                ElseIf objFM.ClassId = ObjectClass.CUS_KAMPAGNE Then
                    Me.GetLocalFiles(childDir, Utility.AddFirstSlash(Utility.AddLastSlash(templatePath)), True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits a semicolon list and tests for an exact match, ignoring case. ";files" yields "" and
    ''' "files", so "FILES" matches and an empty list returns False.
    ''' </summary>
    Private Function IsContainFolder(ByVal listFolder As String, ByVal folder As String) As Boolean
        Dim blnResult As Boolean = False
        If Not String.IsNullOrEmpty(listFolder) Then
            Dim arrFolders() As String = listFolder.Split(";")
            For Each itm As String In arrFolders
                If itm.Equals(folder, StringComparison.OrdinalIgnoreCase) Then
                    blnResult = True
                    Exit For
                End If
            Next
        End If
        Return blnResult
    End Function

    ''' <summary>
    ''' Marks records of the current object as hidden when their file is not found on disk. For
    ''' downloads, a file that exists in the document store is also kept.
    ''' </summary>
    Private Sub HideFileOrImageNotExistInCurrentObject()

        If Not objFM Is Nothing Then
            Dim templatePath As String = objFM.Properties("templatePath").Value.Trim
            Dim sPath As String = ""

            If Not String.IsNullOrEmpty(templatePath) Then
                If objFM.ClassId = ObjectClass.CUS_DOWNLOAD Then
                    Dim fl As New CubFile
                    ' Nothing from LoadByPath skips the whole check; an empty list simply hides
                    ' nothing.
                    Dim lstFiles As List(Of CubFile) = fl.LoadByPath(templatePath)

                    If lstFiles IsNot Nothing Then
                        lstLocalFiles.Clear()
                        lstDBFilesChecking.Clear()

                        Dim childPath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(Me.GetPath(objFM.Properties("templatePath").Value)))

                        Me.GetLocalFilesByCurrentObject(childPath)
                        Me.GetDBFilesByCurrentObject(objFM.Properties("templatePath").Value)

                        ' If the rescan finds no local files at all, no download records are
                        ' hidden.
                        If Not lstLocalFiles Is Nothing AndAlso lstLocalFiles.Count > 0 Then
                            For Each it As CubFile In lstFiles
                                ' Rebuilds the same key form the rescan uses. TemplatePath
                                ' "web1/kampagne1/" and file "a.pdf" give "/web1/kampagne1/a.pdf".
                                sPath = "/" & Utility.RemoveFirstSlash(Utility.RemoveLastSlash(it.TemplatePath)) & "/" & it.FileName
                                If Not lstLocalFiles.ContainsKey(sPath) AndAlso Not lstDBFilesChecking.ContainsKey(sPath) Then
                                    it.Hide = True
                                    it.Update()
                                End If
                            Next
                        End If
                    End If
                Else
                    ' Neu la anh
                    ' Se tien hanh kiem tra xem nhung anh nao trong folder thu muc khong co trong database
                    ' thi chung ta se tien hanh set Hide = 1 doi voi nhung anh do
                    Dim imgObj As New CubImage
                    Dim lstImgs As List(Of CubImage) = imgObj.LoadByPath(templatePath)

                    If lstImgs IsNot Nothing Then
                        lstLocalImages.Clear()

                        Dim childPath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(Me.GetPath(objFM.Properties("templatePath").Value)))

                        Me.GetLocalFilesByCurrentObject(childPath)

                        For Each itm As CubImage In lstImgs
                            sPath = "/" & Utility.RemoveFirstSlash(Utility.RemoveLastSlash(itm.TemplatePath)) & "/" & itm.FileName
                            ' Unlike the download branch, images are hidden even when the rescan
                            ' found no local images.
                            If Not lstLocalImages.ContainsKey(sPath) Then
                                itm.Hide = True
                                itm.Update()
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    '' Init LogId
    Private Sub InitDevLogId()
        ' Lazy creation means repeated calls on one instance all log under a single entry.
        If devLogId = 0 Then
            devLogId = DevLog.Write("", "RetrieveFileInformation")
        End If
    End Sub
End Class
