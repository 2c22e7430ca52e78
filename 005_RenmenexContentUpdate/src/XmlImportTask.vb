' Imports XML files from a local folder or an FTP server into a content object tree, then copies
' the files and images the XML names, archives or deletes the source files, and mails a success or
' failure report. OnStart reads the target and settings object ids from the task. ImportXML loads
' the settings and walks each matching XML file. set_value_to_CU_Obj then recursively pairs XML
' nodes with objects through each object's XMLInNode path. Container sets go through
' updateContainerSet, which matches rows by reference key, adds, updates or deletes entries and
' fills each row through set_value_to_CU_Row_Obj and updateValue. Settings, upload queues, delete
' and archive queues, the reference-text cache and the mail parameters are instance fields that
' all these methods share, so ImportXML must set them before the other methods run.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO
Imports Renmenex.Contact
Imports Renmenex.Components.DSE
Imports Renmenex.Utility
Imports Renmenex.MessageHandler
Imports Renmenex.Labelling

''' <summary>
''' OnStart, which overrides ProcessBase, is the entry point; every other method is reached from it
''' through ImportXML.
''' </summary>
Public Class XmlImportTask
    Inherits ProcessBase
    ''' <summary>
    ''' Connection opened by OpenFtpConnection when transfertype is "2"; every FTP listing,
    ''' download, existence check and delete in this class goes through it.
    ''' </summary>
    Dim FTPCon As EnterpriseDT.Net.Ftp.SecureFTPConnection

    ''' <summary>
    ''' Language code of the import target object; updateValue resets each object to it after its
    ''' language loop and uses it to pick the plain "Filename" child for files and images.
    ''' </summary>
    Dim defaultLanguageCode As Integer
    Dim currentLanguageCode As Integer
    ''' <summary>
    ''' Languages of the import target; updateValue builds its per-language loop from this and
    ''' returns False without touching an object when it is empty.
    ''' </summary>
    Dim LanguageList As Languages
    ''' <summary>
    ''' Settings flags and paths read from the settings object in ImportXML; they stay fixed for the
    ''' rest of the run and steer copying, archiving, deleting and page renaming.
    ''' </summary>
    Dim includingpicturecopy As Boolean = False
    Dim includingfilecopy As Boolean = False
    Dim deletecheckbox As Boolean = False
    Dim archive As Boolean = False
    Dim archivepath As String = ""
    Dim sameFolder As Boolean = False
    Dim deleteOldFiles As Boolean = False
    Dim filenameSet As Boolean = False
    Dim filenameDefault As String = ""
    Dim filenameNode As String = ""
    Dim filenameNode_Objname As String = ""
    ''' <summary>
    ''' True only when Task.Value3 is exactly the lowercase string "true"; then rows whose reference
    ''' key is absent from the XML are kept rather than deleted by
    ''' DeleteEntriesInCuListWithoutInXmlFile.
    ''' </summary>
    Dim XMLNotRefEntryNotDelete As Boolean = False

    ''' <summary>
    ''' Files to copy for the current XML file, keyed by the file name from the XML, with the
    ''' object's local storage path as value; ImportXML replaces it before each file and
    ''' CopyFileList consumes it.
    ''' </summary>
    Dim uploadFileList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Images to copy for the current XML file, keyed by file name with the image object and the
    ''' language it was read for; the first object that names a given file name wins.
    ''' </summary>
    Dim uploadImageList As New Dictionary(Of String, Obj_LanguageCode)
    ''' <summary>
    ''' Cache from a referenced container set id to a map of display text to object id string;
    ''' updateValue fills it on the first use of a set and keeps it for every later file and row in
    ''' this run.
    ''' </summary>
    Dim ReferenceTextList As New Dictionary(Of Integer, Dictionary(Of String, String))
    ''' <summary>
    ''' Paths queued by addDeleteFile and addArchiveFile; they accumulate over all XML files of the
    ''' run, and DeleteAllFilesInList processes one of the two queues after the file loop.
    ''' </summary>
    Dim deleteOldFileList As New Dictionary(Of String, String)
    Dim archiveFileList As New Dictionary(Of String, String)

    ''' <summary>
    ''' Notification objects and report fields; the import methods append to mailParam as they go,
    ''' and OnStart trims and sends it at the end.
    ''' </summary>
    Dim mail_success_obj As Obj
    Dim mail_unsuccess_obj As Obj
    Dim mailParam As New XMLMailParams
    ''' <summary>
    ''' Starts True and is cleared by setup failures and by exceptions caught in OnStart; OnStart
    ''' uses it to choose between the success and unsuccess notification objects.
    ''' </summary>
    Dim processrunsuccess As Boolean = True


    ''' <summary>
    ''' Running call counters used only to number DevLog entries; recursiveRowCount also opens a new
    ''' DevLog record every 100 row calls.
    ''' </summary>
    Dim recursiveCount As Integer = 0
    Dim recursiveRowCount As Integer = 0

    ''' <summary>
    ''' Current DevLog record that Append calls write to, and the XML file path being processed,
    ''' which OnStart prints after an error.
    ''' </summary>
    Dim _devlogID As Integer
    Dim _mFilename As String = ""

#Region "main"

    ''' <summary>
    ''' Task.Value1 must parse as an integer, otherwise nothing is imported and no notification is
    ''' sent; an unparsable Value2 leaves the settings id at 0.
    ''' </summary>
    Public Overrides Sub OnStart()

        Dim import_obj_id As Integer = 0
        Dim setting_obj_id As Integer = 0
        Dim success As Boolean = False

        success = System.Int32.TryParse(Task.Value1, import_obj_id)
        System.Int32.TryParse(Task.Value2, setting_obj_id)

        If success Then
            Try
                ImportXML(import_obj_id, setting_obj_id)

            Catch ex As Exception
                ' Exceptions that escape ImportXML are reported in the log and in the mail error
                ' text, and they switch the report to the unsuccess notification.
                WriteMessage("An error occured please contact the Administrator")
                WriteMessage("Error happen: " & ex.Message)
                WriteMessage(_mFilename)
                mailParam.XMLImport_Error &= ex.Message & "<br>"
                processrunsuccess = False
            Finally
                ' Runs on success and on failure alike, so a notification is always sent once
                ' Value1 was valid.
                mailParam.XMLImport_DateImport = Now.ToString("yyyy-MM-dd")
                ' Each list entry is appended with a two-character separator ("; " or ", "), so
                ' dropping the last two characters removes the trailing one; e.g. "a.xml; b.xml; "
                ' becomes "a.xml; b.xml".
                If Not String.IsNullOrEmpty(mailParam.XMLImport_FileName) Then
                    mailParam.XMLImport_FileName = mailParam.XMLImport_FileName.Substring(0, mailParam.XMLImport_FileName.Length - 2)
                End If
                If Not String.IsNullOrEmpty(mailParam.XMLImport_ReferencesInserted) Then
                    mailParam.XMLImport_ReferencesInserted = mailParam.XMLImport_ReferencesInserted.Substring(0, mailParam.XMLImport_ReferencesInserted.Length - 2)
                End If
                If Not String.IsNullOrEmpty(mailParam.XMLImport_ReferencesUpdates) Then
                    mailParam.XMLImport_ReferencesUpdates = mailParam.XMLImport_ReferencesUpdates.Substring(0, mailParam.XMLImport_ReferencesUpdates.Length - 2)
                End If
                If processrunsuccess Then
                    XMLImportExportUtility.SendNotification(mail_success_obj, mailParam)
                Else
                    XMLImportExportUtility.SendNotification(mail_unsuccess_obj, mailParam)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads the import settings, then processes each matching XML file in the source location. For
    ''' each file it fills the target object tree, copies the attached files, archives the XML and
    ''' queues it for deletion. Queued files are deleted only once, after all files are done.
    ''' </summary>
    Private Sub ImportXML(ByVal import_obj_id As Integer, ByVal setting_obj_id As Integer)
        Dim doc As New XmlDocument
        Dim importObj As New Obj(import_obj_id)
        Dim settingObj As New Obj(setting_obj_id)

        Dim defaultLanguage As String = ""
        Try
            If importObj Is Nothing Then
                WriteMessage("object (id = " & import_obj_id & ") does not exist!")
                mailParam.XMLImport_Error &= "object (id = " & import_obj_id & ") does not exist!<br>"
                processrunsuccess = False
            ElseIf settingObj Is Nothing Then
                WriteMessage("Setting object (id = " & setting_obj_id & ") does not exist!")
                mailParam.XMLImport_Error &= "Setting object (id = " & setting_obj_id & ") does not exist!<br>"
                processrunsuccess = False
            Else
                Dim transfertype As String = ""
                Dim srcfullpath As String = ""
                Dim prefix As String = ""

                Dim filter As String = ""

                ' The settings are read once here and stored in the shared fields that the later
                ' helper methods read.
                mail_success_obj = XMLImportExportUtility.getSettingObject(settingObj, "success")
                mail_unsuccess_obj = XMLImportExportUtility.getSettingObject(settingObj, "unsuccess")
                includingpicturecopy = XMLImportExportUtility.getSettingCheckbox(settingObj, "includingpicturecopy")
                includingfilecopy = XMLImportExportUtility.getSettingCheckbox(settingObj, "includingfilecopy")
                deletecheckbox = XMLImportExportUtility.getSettingCheckbox(settingObj, "delete")
                archive = XMLImportExportUtility.getSettingCheckbox(settingObj, "archive")
                sameFolder = XMLImportExportUtility.getSettingCheckbox(settingObj, "samefolder")
                deleteOldFiles = XMLImportExportUtility.getSettingCheckbox(settingObj, "deleteOldFiles")
                filenameSet = XMLImportExportUtility.getSettingCheckbox(settingObj, "filenameSet")

                transfertype = XMLImportExportUtility.getValueInChildObject(settingObj, "transfertype")
                srcfullpath = XMLImportExportUtility.getValueInChildObject(settingObj, "folder")
                srcfullpath = Renmenex.Utility.CUUtility.GetAbsolutePath(srcfullpath)

                prefix = XMLImportExportUtility.getValueInChildObject(settingObj, "prefix")
                archivepath = XMLImportExportUtility.getValueInChildObject(settingObj, "archivepath")
                archivepath = Renmenex.Utility.CUUtility.GetAbsolutePath(archivepath)

                filenameDefault = XMLImportExportUtility.getValueInChildObject(settingObj, "filenameDefault")
                filenameNode = XMLImportExportUtility.getValueInChildObject(settingObj, "filenameNode")

                ' Compared case-sensitively, so "True" or "1" leave the flag False.
                XMLNotRefEntryNotDelete = (Task.Value3 = "true")

                ' Dumps the effective settings to the debug log before any file is touched.
                Dim sb As New Text.StringBuilder
                sb.AppendLine(String.Format("Get setting from object [{0}]", setting_obj_id))
                sb.AppendLine(String.Format("includingpicturecopy = {0}", includingpicturecopy.ToString))
                sb.AppendLine(String.Format("includingfilecopy = {0}", includingfilecopy.ToString))
                sb.AppendLine(String.Format("deletecheckbox = {0}", deletecheckbox.ToString))
                sb.AppendLine(String.Format("archive = {0}", archive.ToString))
                sb.AppendLine(String.Format("sameFolder = {0}", sameFolder.ToString))
                sb.AppendLine(String.Format("deleteOldFiles = {0}", deleteOldFiles.ToString))
                sb.AppendLine(String.Format("filenameSet = {0}", filenameSet.ToString))
                sb.AppendLine(String.Format("transfertype = {0}", transfertype))
                sb.AppendLine(String.Format("srcfullpath = {0}", srcfullpath))
                sb.AppendLine(String.Format("prefix = {0}", prefix))
                sb.AppendLine(String.Format("archivepath = {0}", archivepath))
                sb.AppendLine(String.Format("filenameDefault = {0}", filenameDefault))
                sb.AppendLine(String.Format("filenameNode = {0}", filenameNode))
                sb.AppendLine(String.Format("XMLNotRefEntryNotDelete = {0}", XMLNotRefEntryNotDelete.ToString))
                WriteMessageDebug(sb.ToString)

                'get default language of current node
                defaultLanguageCode = importObj.LanguageCode
                LanguageList = importObj.Languages

                ' Strips one trailing separator and appends "/", so both "C:\in\" and "C:\in"
                ' become "C:\in/"; every later path is built by plain concatenation onto this
                ' form.
                If srcfullpath.EndsWith("/") Or srcfullpath.EndsWith("\") Then
                    srcfullpath = srcfullpath.Substring(0, srcfullpath.Length - 1)
                End If
                srcfullpath = srcfullpath & "/"

                If archivepath.EndsWith("/") Or archivepath.EndsWith("\") Then
                    archivepath = archivepath.Substring(0, archivepath.Length - 1)
                End If
                archivepath = archivepath & "/"

                ' transfertype "2" reads from FTP; any other value takes the local-folder branch
                ' below.
                If transfertype = "2" Then
                    Dim server As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpserver")
                    Dim userAccount As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpaccount")
                    Dim password As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftppassword")
                    Dim ftpport As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpport")
                    ' Int32.TryParse writes 0 when parsing fails, so an empty or invalid port
                    ' setting becomes 0 and is then reset to 21.
                    Dim port As Integer = 21
                    System.Int32.TryParse(ftpport, port)
                    If port = 0 Then
                        port = 21
                    End If
                    Dim gencryptionmode As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpencryptionmode")
                    ' An unparsable encryption mode setting becomes 0.
                    Dim encryptionMode As Integer = 0
                    System.Int32.TryParse(gencryptionmode, encryptionMode)
                    If OpenFtpConnection(server, userAccount, password, port, encryptionMode) Then
                        If Not FTPCon.IsConnected Then
                            FTPCon.Connect()
                        End If
                        ' Even on the FTP path, srcfullpath is checked as a local directory before
                        ' the remote listing is read.
                        If Not Directory.Exists(srcfullpath) Then
                            WriteMessage("Folder " & srcfullpath & " does not exist!")
                            mailParam.XMLImport_Error &= "Folder " & srcfullpath & " does not exist!<br>"
                            processrunsuccess = False
                        Else
                            ' Lists the current directory of the FTP connection; the filter below
                            ' needs the extension ".xml" in lowercase but accepts the configured
                            ' prefix in any case.
                            Dim finfos As EnterpriseDT.Net.Ftp.FTPFile() = FTPCon.GetFileInfos()
                            If finfos.Length > 0 Then
                                For Each finfo As EnterpriseDT.Net.Ftp.FTPFile In finfos
                                    If Not (finfo.Dir) And finfo.Name.EndsWith(".xml") And finfo.Name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                                        _mFilename = srcfullpath & finfo.Name
                                        WriteMessageDebug(String.Format("Read file ({0})", _mFilename))
                                        ' The whole remote file is read into memory, addressed by
                                        ' the same srcfullpath-based name; the stream is reused
                                        ' later to write the archive copy.
                                        Dim stream As New MemoryStream(FTPCon.DownloadByteArray(_mFilename))
                                        doc = New XmlDocument
                                        ' Setting XmlResolver to Nothing stops XmlDocument from
                                        ' fetching external DTDs or entities while loading.
                                        doc.XmlResolver = Nothing
                                        doc.Load(stream)
                                        Dim rootNode As XmlNode = doc.DocumentElement
                                        'check if root node exists
                                        If rootNode Is Nothing Then
                                            WriteMessage("XML input File  " & srcfullpath & finfo.Name & " is incorrect !")
                                        Else
                                            ' Upload queues are per XML file, so files named in
                                            ' one XML file are copied only by that file's
                                            ' CopyFileList call.
                                            uploadFileList = New Dictionary(Of String, String)
                                            uploadImageList = New Dictionary(Of String, Obj_LanguageCode)

                                            ' Receives the number of rows that updateContainerSet
                                            ' accepted (those passing the mandatory-field check),
                                            ' compared below with the root's child count.
                                            Dim childNodeCount As Integer = 0
                                            set_value_to_CU_Obj(rootNode, importObj, childNodeCount)
                                            ' Must follow set_value_to_CU_Obj, because updateValue
                                            ' fills the upload queues that CopyFileList reads.
                                            CopyFileList(srcfullpath, finfo.Name, transfertype)

                                            If archive Then
                                                If Directory.Exists(archivepath) Then
                                                    WriteMessageDebug(String.Format("Archive file ({0}) to ({1})", finfo.Name, archivepath))
                                                    Dim srcpath As String = archivepath & finfo.Name
                                                    CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: start copy file " & srcpath)
                                                    ' An older archive file of the same name is deleted
                                                    ' before the downloaded bytes are written.
                                                    If System.IO.File.Exists(srcpath) Then
                                                        System.IO.File.Delete(srcpath)
                                                    End If
                                                    ' doc.Load left the stream at its end, so it is
                                                    ' rewound before the downloaded bytes are copied
                                                    ' into the archive file.
                                                    stream.Position = 0
                                                    Dim binaryReader As New BinaryReader(stream)
                                                    System.IO.File.WriteAllBytes(srcpath, binaryReader.ReadBytes(CInt(binaryReader.BaseStream.Length)))
                                                    ' The source is queued so that it is removed after
                                                    ' the loop when the delete queue is not used.
                                                    addArchiveFile(srcfullpath & finfo.Name)
                                                    CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: end copy file " & srcpath)
                                                Else
                                                    CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: folder does not exist " & archivepath)
                                                End If
                                            End If

                                            If deleteOldFiles Then
                                                WriteMessageDebug(String.Format("Delete source file ({0})", srcfullpath & finfo.Name))
                                                ' Source files are only queued here; they are
                                                ' deleted after every file has been imported.
                                                addDeleteFile(srcfullpath & finfo.Name)
                                            End If

                                            ' Example: a root with 10 child nodes, 8 of which pass
                                            ' the mandatory check, reports "not all entries
                                            ' (8/10)"; non-element children such as comments also
                                            ' count in ChildNodes.
                                            If rootNode.ChildNodes.Count = childNodeCount Then
                                                WriteMessage("XML file " & srcfullpath & finfo.Name & " imported to object (id = " & import_obj_id & " ) successfully!!!")
                                            Else
                                                WriteMessage("XML file " & srcfullpath & finfo.Name & " imported to object (id = " & import_obj_id & " ) not all entries (" & childNodeCount & "/" & rootNode.ChildNodes.Count & ") were imported!!!")
                                            End If
                                            mailParam.XMLImport_FileName &= finfo.Name & "; "
                                        End If
                                    End If
                                Next
                            End If
                            ' Only one queue is processed. With deleteOldFiles on and files
                            ' queued, the archive queue is ignored. Otherwise archived source
                            ' files are deleted, which turns archiving into a move.
                            If deleteOldFiles And deleteOldFileList.Count > 0 Then
                                DeleteAllFilesInList(deleteOldFileList, transfertype, srcfullpath)
                            ElseIf archive And archiveFileList.Count > 0 Then
                                DeleteAllFilesInList(archiveFileList, transfertype, srcfullpath)
                            End If
                        End If
                    Else
                        WriteMessage("Can not connect to FTP server " & server & "!")
                        mailParam.XMLImport_Error &= "Can not connect to FTP server " & server & "!<br>"
                        processrunsuccess = False
                    End If
                Else
                    If Not Directory.Exists(srcfullpath) Then
                        WriteMessage("Folder " & srcfullpath & " does not exist!")
                        mailParam.XMLImport_Error &= "Folder " & srcfullpath & " does not exist!<br>"
                        processrunsuccess = False
                    Else
                        Dim dir As New DirectoryInfo(srcfullpath)
                        ' Only the top level of the folder is searched, for names that start with
                        ' the prefix and end in .xml.
                        Dim filter_fileinfo_list() As FileInfo = dir.GetFiles(prefix & "*.xml", SearchOption.TopDirectoryOnly)
                        recursiveCount = 0
                        recursiveRowCount = 0
                        If filter_fileinfo_list.Length > 0 Then
                            For Each finfo As FileInfo In filter_fileinfo_list
                                _mFilename = srcfullpath & finfo.Name
                                doc = New XmlDocument
                                doc.XmlResolver = Nothing
                                doc.Load(_mFilename)

                                Dim rootNode As XmlNode = doc.DocumentElement

                                'check if root node exists
                                If rootNode Is Nothing Then
                                    WriteMessage("XML input File  " & srcfullpath & finfo.Name & " is incorrect !")
                                Else
                                    WriteMessageDebug(String.Format("Read file ({0})", srcfullpath & finfo.Name))
                                    uploadFileList = New Dictionary(Of String, String)
                                    uploadImageList = New Dictionary(Of String, Obj_LanguageCode)
                                    ' Starts a new DevLog record per file; the recursive update
                                    ' methods append to _devlogID.
                                    _devlogID = DevLog.Write("XMLImportTask", "", "", "Start set_value_to_CU_Obj()")
                                    Dim childNodeCount As Integer = 0
                                    set_value_to_CU_Obj(rootNode, importObj, childNodeCount)

                                    CopyFileList(srcfullpath, finfo.Name, transfertype)

                                    If archive Then
                                        If Directory.Exists(archivepath) Then
                                            Dim archfilename As String = archivepath & finfo.Name
                                            WriteMessageDebug(String.Format("Archive file ({0}) to ({1})", finfo.Name, archivepath))
                                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: start copy file " & archfilename)
                                            ' Local archiving copies the source file with
                                            ' overwrite, then queues the source for the deletion
                                            ' step after the loop.
                                            System.IO.File.Copy(srcfullpath & finfo.Name, archfilename, True)
                                            addArchiveFile(srcfullpath & finfo.Name)
                                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: end copy file " & archfilename)
                                        Else
                                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: folder does not exist " & archivepath)
                                        End If
                                    End If

                                    If deleteOldFiles Then
                                        WriteMessageDebug(String.Format("Delete source file ({0})", srcfullpath & finfo.Name))
                                        addDeleteFile(srcfullpath & finfo.Name)
                                    End If

                                    If rootNode.ChildNodes.Count = childNodeCount Then
                                        WriteMessage("XML file " & srcfullpath & finfo.Name & " imported to object (id = " & import_obj_id & " ) successfully!!!")
                                    Else
                                        WriteMessage("XML file " & srcfullpath & finfo.Name & " imported to object (id = " & import_obj_id & " ) not all entries (" & childNodeCount & "/" & rootNode.ChildNodes.Count & ") were imported!!!")
                                    End If
                                    mailParam.XMLImport_FileName &= finfo.Name & "; "
                                End If
                            Next
                        End If
                        If deleteOldFiles And deleteOldFileList.Count > 0 Then
                            DeleteAllFilesInList(deleteOldFileList, transfertype, srcfullpath)
                        ElseIf archive And archiveFileList.Count > 0 Then
                            DeleteAllFilesInList(archiveFileList, transfertype, srcfullpath)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception in setup or in the file loop ends the loop: the remaining files and
            ' the final delete step are skipped. The exception is only written to the debug log
            ' and does not clear processrunsuccess.
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].ImportXML function:" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Overload for recursive calls. The row count it collects is discarded, so only a container
    ''' set mapped directly on the object passed by ImportXML adds to that caller's count.
    ''' </summary>
    Private Sub set_value_to_CU_Obj(ByVal curNode As XmlNode, ByVal curObj As Obj)
        Dim childNodeCount As Integer = 0
        set_value_to_CU_Obj(curNode, curObj, childNodeCount)
    End Sub

    ''' <summary>
    ''' Matches curNode against curObj's XMLInNode mapping: either the node's own name or a dotted
    ''' path ending in it. On a match, a container set is imported as rows. Any other object gets
    ''' its value set and, unless it is a leaf type, its element children are paired with child
    ''' objects by Find_Object and processed recursively. Without a match, the node is handed down
    ''' to a descendant object mapped to it.
    ''' </summary>
    Private Sub set_value_to_CU_Obj(ByVal curNode As XmlNode, ByVal curObj As Obj, ByRef nodeCount As Integer)
        Try
            ' r numbers this call in the DevLog entries.
            Dim r As Integer = recursiveCount
            recursiveCount += 1
            Dim node_value As String = XMLImportExportUtility.getvalue(curObj, "XMLInNode")
            Dim update As Boolean = False
            DevLog.Append(_devlogID, String.Format("--BEGIN-- update(), R={0}, XMLNode=<{1}>", r, curNode.Name))
            If node_value = curNode.Name Or node_value.EndsWith("." & curNode.Name) Then
                ' With a one-segment mapping equal to curNode's name and no child of that name,
                ' Find_Node returns curNode itself; e.g. mapping "products" on <products> yields
                ' <products>.
                Dim _uXNode As XmlNode = Find_Node(curNode, node_value)
                If _uXNode IsNot Nothing Then
                    If curObj.ClassId = CUClass.ObjectSet Then
                        updateContainerSet(_uXNode, curObj, nodeCount)
                        ' Exit Sub skips the closing DevLog entry for this call.
                        Exit Sub
                    Else
                        ' The node is passed as is, because updateValue resolves the mapping path
                        ' again by itself.
                        updateValue(curNode, curObj, False)
                        update = True
                        ' Field, Image, File, Link and DateField objects take their value from the
                        ' node and have no children to recurse into.
                        If curObj.ClassId <> CUClass.Field And curObj.ClassId <> CUClass.Image And curObj.ClassId <> CUClass.File And curObj.ClassId <> CUClass.Link And curObj.ClassId <> CUClass.DateField Then
                            For Each XCNode As XmlNode In _uXNode.ChildNodes
                                If XCNode.NodeType = XmlNodeType.Element Then
                                    Dim Obj_C As Obj = Find_Object(curObj, XCNode)
                                    If Obj_C IsNot Nothing Then
                                        set_value_to_CU_Obj(XCNode, Obj_C)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' Also reached when the mapping matched by name but Find_Node found no node.
            If Not update Then
                Dim Obj_C As Obj = Find_Object(curObj, curNode)
                If Obj_C IsNot Nothing Then
                    set_value_to_CU_Obj(curNode, Obj_C)
                End If
            End If
            DevLog.Append(_devlogID, String.Format("--END-- update(), R={0}, XMLNode=<{1}>", r, curNode.Name))
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].set_value_to_CU_Obj function:" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills one row container from its XML node: each child object with a mapping gets its value
    ''' from the node, and nested container sets are imported as their own rows. Returns True once
    ''' any updateValue call has reported a change.
    ''' </summary>
    Private Function set_value_to_CU_Row_Obj(ByVal curNode As XmlNode, ByVal curObj As Obj) As Boolean
        Dim node_value As String = ""
        Dim update As Boolean = False
        Dim hasCheckedContainerStatus As Boolean = False
        Dim r As Integer = recursiveRowCount
        recursiveRowCount += 1
        Try

            ' Example: the 100th, 200th and every further hundredth row call opens a fresh DevLog
            ' record, and later Append calls write to it.
            If recursiveRowCount Mod 100 = 0 Then
                _devlogID = DevLog.Write("XmlImportTask", "", "continue..", "")
            End If

            DevLog.Append(_devlogID, "--BEGIN-- setVal() R=" & r)
            ' Child objects without an XMLInNode mapping are skipped here, unlike in Find_Object,
            ' which descends into them.
            For Each Obj_C As Obj In curObj.Objects
                node_value = XMLImportExportUtility.getvalue(Obj_C, "XMLInNode")
                update = False
                If Not String.IsNullOrEmpty(node_value) Then
                    ' curNNode only shows that the mapped node exists and is handed to nested
                    ' container sets; updateValue gets the row node and resolves the path itself.
                    Dim curNNode As XmlNode = Find_Node(curNode, node_value)
                    If curNNode IsNot Nothing Then
                        If Obj_C.ClassId = CUClass.ObjectSet Then
                            updateContainerSet(curNNode, Obj_C)
                        Else
                            ' The first updateValue that reports a change marks the row's parent
                            ' relations as Changed. Passing True afterwards stops later fields
                            ' from marking them again, and the flag becomes the return value.
                            If Not hasCheckedContainerStatus Then
                                hasCheckedContainerStatus = updateValue(curNode, Obj_C, False)
                            Else
                                updateValue(curNode, Obj_C, hasCheckedContainerStatus)
                            End If
                        End If
                    End If
                End If

            Next
            DevLog.Append(_devlogID, "--END-- setVal() R=" & r)
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].set_value_to_CU_Row_Obj function:" & vbNewLine & ex.Message)
        End Try
        Return hasCheckedContainerStatus
    End Function


    ''' <summary>
    ''' Liefert ein Node falls es existiert !
    ''' </summary> 
    ''' <param name="curNode"></param>
    ''' <param name="path"></param>
    ''' <returns>Return Object</returns>
    Private Function Find_Node(ByVal curNode As XmlNode, ByVal path As String) As XmlNode
        ' Walks the dotted path one segment at a time through curNode's children. A missing
        ' segment leaves the position unchanged, and the result counts only if the final
        ' position's name equals the last segment. Example: on <row>, "price.net" returns <net>
        ' under <price>; with no <net>, the walk stops at <price> and Nothing is returned.
        Dim node As XmlNode = Nothing
        'splits path in nodes
        Dim Nodes As String() = path.Split("."c)
        Try
            Dim i As Integer = 0

            Do
                ' Only the first child with a matching name is followed; later siblings with the
                ' same name are never reached.
                For Each XNode As XmlNode In curNode.ChildNodes
                    ' check if this node has the correct name
                    If XNode.Name = Nodes(i) Then
                        curNode = XNode
                        Exit For
                    End If
                Next
                i += 1

                ' An empty path splits into one empty segment that matches no name, so Nothing is
                ' returned.
                If i >= Nodes.Length Then
                    If curNode.Name = Nodes(Nodes.Length - 1) Then
                        node = curNode
                    End If
                    Exit Do
                End If

            Loop Until False

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].Find_Node function:" & vbNewLine & ex.Message)
        End Try
        Return node
    End Function

    ''' <summary>
    ''' Depth-first search of curObj's descendants for the object mapped to curNode: an exact
    ''' mapping match, or a dotted mapping that starts with the node's name and whose path Find_Node
    ''' resolves. Objects without a mapping are searched through, so unmapped grouping objects don't
    ''' hide mapped ones. Returns the first hit in child order, or Nothing.
    ''' </summary>
    Private Function Find_Object(ByVal curObj As Obj, ByVal curNode As XmlNode) As Obj
        Dim obj As Obj = Nothing
        Dim node_value As String
        Try
            For Each Obj_C As Obj In curObj.Objects
                node_value = XMLImportExportUtility.getvalue(Obj_C, "XMLInNode")
                If Not String.IsNullOrEmpty(node_value) Then
                    If node_value = curNode.Name Then
                        Return Obj_C
                    ElseIf node_value.StartsWith(curNode.Name & ".") Then
                        Dim curNNode As XmlNode = Find_Node(curNode, node_value)
                        If curNNode IsNot Nothing Then
                            Return Obj_C

                        End If
                    End If
                Else
                    obj = Find_Object(Obj_C, curNode)
                    If obj IsNot Nothing Then
                        Return obj
                    End If
                End If
            Next

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].Find_Object function:" & vbNewLine & ex.Message)
        End Try
        Return obj
    End Function

    Private Sub updateContainerSet(ByVal curNode As XmlNode, ByVal curObj As Obj)
        Dim childNodeCount As Integer = 0
        updateContainerSet(curNode, curObj, childNodeCount)
    End Sub

    ''' <summary>
    ''' Imports the element children of curNode as rows of the container set curObj. It pairs XML
    ''' rows with existing entries by reference key and can delete entries missing from the XML. It
    ''' then updates matched non-manual entries, adds new ones and marks the set as changed if
    ''' anything was written. nodeCount grows by one for each XML row that passes the
    ''' mandatory-field check.
    ''' </summary>
    Private Sub updateContainerSet(ByVal curNode As XmlNode, ByVal curObj As Obj, ByRef nodeCount As Integer)
        ' Mandatory paths come from the set's first entry, so every XML row is checked against the
        ' same list.
        Dim mandatoryFieldList As List(Of String) = getMandatoryFieldList(curObj)
        Dim ImportingNodeList As New List(Of ImportingNode)
        Dim ImportingObjectList As New List(Of ImportingObject)
        Dim containsRefObj As Boolean = False
        Try

            WriteMessageDebug(String.Format("Build the import node <{0}>, object {1}", curNode.Name, curObj.Id))
            For Each xnode As XmlNode In curNode.ChildNodes
                If xnode.NodeType = XmlNodeType.Element Then

                    Dim importingObj As New ImportingNode
                    importingObj.nodeItem = xnode
                    ' Rows whose key cannot be determined get the empty string as key.
                    importingObj.key = getReferenceKey(xnode, curObj)
                    importingObj.isMandatoryValid = IsMandatoryFieldValid(mandatoryFieldList, xnode)

                    ImportingNodeList.Add(importingObj)
                End If
            Next


            WriteMessageDebug(String.Format("Build the import object list for Container set {0}", curObj.Id))
            Dim Relation_T As Relation = Nothing
            Dim entryfound As Boolean = False
            ' Children are checked until the first one with a Master relation to the set. That
            ' master entry is left out of the row list and is used only to detect a reference
            ' field. Later children are taken as rows without loading their relation.
            For Each Childs As Obj In curObj.Objects
                If Not entryfound Then
                    Relation_T = New Relation
                    Relation_T.ParentId = curObj.Id
                    Relation_T.ChildId = Childs.Id
                    Relation_T.Load()
                End If
                If entryfound OrElse Relation_T.RelationType <> RelationType.Master Then
                    Dim importingcuNode As New ImportingObject
                    importingcuNode.objItem = Childs
                    For Each xn As Obj In Childs.Objects
                        ' An entry's key is the Value of its field flagged XMLInReference; if
                        ' several fields are flagged, the last one wins.
                        If XMLImportExportUtility.getvalue(xn, "XMLInReference") = "1" Then
                            importingcuNode.key = XMLImportExportUtility.getvalue(xn, "Value")
                        ElseIf XMLImportExportUtility.getvalue(xn, "XMLManual") = "1" Then
                            Dim entryCheck As String = XMLImportExportUtility.getvalue(xn, "Value")
                            If Not String.IsNullOrEmpty(entryCheck) Then
                                If entryCheck = XMLImportExportUtility.getvalue(xn, "Options") Then
                                    importingcuNode.isManual = True
                                End If
                            End If
                        End If
                    Next
                    ImportingObjectList.Add(importingcuNode)
                Else
                    entryfound = True
                    For Each xn As Obj In Childs.Objects
                        If XMLImportExportUtility.getvalue(xn, "XMLInReference") = "1" Then
                            ' containsRefObj decides the whole strategy: with a reference field,
                            ' rows are matched by key; without one, every valid XML row is added
                            ' as a new entry.
                            containsRefObj = True
                            Exit For
                        End If
                    Next
                End If
            Next

            'If cudata option is set, delete all rows, that dont exist in xml
            If deletecheckbox Then
                ' Walks backwards so that RemoveAt does not shift entries not yet visited. Without
                ' a reference field, all non-manual entries are deleted before the XML rows are
                ' re-added. With one, only entries whose key appears in no XML row, valid or not,
                ' are deleted.
                Dim deletedCounter As Integer = 0
                For i As Integer = (ImportingObjectList.Count - 1) To 0 Step -1
                    If ImportingObjectList(i).isManual = False Then
                        If containsRefObj Then
                            Dim rowExists As Boolean = False
                            For Each ximportnode As ImportingNode In ImportingNodeList
                                If ximportnode.key = ImportingObjectList(i).key Then
                                    rowExists = True
                                    Exit For
                                End If
                            Next
                            If rowExists = False Then
                                ImportingObjectList(i).objItem.Delete()
                                ImportingObjectList.RemoveAt(i)
                                deletedCounter += 1
                            End If
                        Else
                            ImportingObjectList(i).objItem.Delete()
                            ImportingObjectList.RemoveAt(i)
                            deletedCounter += 1
                        End If
                    End If
                Next
                WriteMessageDebug(String.Format("--Delete unused rows: {0}", deletedCounter))
            End If

            'UpdateByReference, entry updated or added
            Dim updated As Boolean = False
            If containsRefObj Then
                'remove dublicate entries in xml
                Dim ImportingNodeDic As New Dictionary(Of String, ImportingNode)
                ' Duplicate keys in the XML collapse to one row and the last occurrence wins; e.g.
                ' keys A, B, A leave the third node for A, plus B. All rows with an empty key
                ' collapse into one as well.
                For Each content As ImportingNode In ImportingNodeList
                    If ImportingNodeDic.ContainsKey(content.key) Then
                        ImportingNodeDic(content.key) = content ''Set to the last appear xml node
                    Else
                        ImportingNodeDic.Add(content.key, content)
                    End If
                Next
                ImportingNodeList = New List(Of ImportingNode)
                For Each kvp As KeyValuePair(Of String, ImportingNode) In ImportingNodeDic
                    ImportingNodeList.Add(kvp.Value)
                Next
            End If

            'add or update
            For Each curNodeItem As ImportingNode In ImportingNodeList
                'check if node has mandatory fields
                If curNodeItem.isMandatoryValid Then
                    ' Counted before the update, so the count covers added, updated and manual
                    ' rows alike.
                    nodeCount += 1
                    WriteMessageDebug(String.Format("XMLNode <{0}>, key ({1})", curNodeItem.nodeItem.Name, curNodeItem.key))
                    If containsRefObj Then
                        Dim isExist As Boolean = False
                        For Each curObjItem As ImportingObject In ImportingObjectList
                            If curObjItem.key = curNodeItem.key Then
                                ' A manual entry with the same key absorbs the XML row without any
                                ' change.
                                If curObjItem.isManual = True Then
                                    isExist = True
                                    Exit For
                                Else
                                    Dim _uObj As Obj = curObjItem.objItem
                                    Dim _uUpdated As Boolean = set_value_to_CU_Row_Obj(curNodeItem.nodeItem, _uObj)
                                    ' The key is listed as an update even when no field actually
                                    ' changed.
                                    mailParam.XMLImport_ReferencesUpdates &= curNodeItem.key & ", "
                                    updateDetailPageName(_uObj)
                                    If _uUpdated Then
                                        updated = True
                                        WriteMessageDebug(String.Format("--Update row, key ({0}), object ({1})", curObjItem.key, _uObj.Id))
                                        ' Only entries whose fields changed get their import
                                        ' status set.
                                        XMLImportExportUtility.ChangeStatusForXMLImport(_uObj)
                                    End If
                                    isExist = True
                                    Exit For
                                End If
                            End If
                        Next
                        If Not isExist Then
                            WriteMessageDebug("--Add new row")
                            ' A new entry is created on the set, filled from the row and then
                            ' listed as inserted.
                            Dim tempcont As Container = curObj.AddEntry
                            Call set_value_to_CU_Row_Obj(curNodeItem.nodeItem, tempcont)
                            mailParam.XMLImport_ReferencesInserted &= curNodeItem.key & ", "
                            updateDetailPageName(tempcont)
                            updated = True
                            XMLImportExportUtility.ChangeStatusForXMLImport(tempcont)
                        End If
                    Else
                        WriteMessageDebug("--Add new row")
                        Dim _uCont As Container = curObj.AddEntry
                        set_value_to_CU_Row_Obj(curNodeItem.nodeItem, _uCont)
                        mailParam.XMLImport_ReferencesInserted &= curNodeItem.key & ", "
                        updateDetailPageName(_uCont)
                        updated = True
                        XMLImportExportUtility.ChangeStatusForXMLImport(_uCont)
                    End If
                End If
                ' updated is never reset inside the loop, so this message is logged only for rows
                ' handled before the first change in the set, including rows that failed the
                ' mandatory check.
                If Not updated Then
                    WriteMessageDebug(String.Format("--No update/new, item exists with same value, XMLNode <{0}>, key ({1})", curNodeItem.nodeItem.Name, curNodeItem.key))
                End If
            Next


            Dim deleted As Boolean = False
            ' Runs after add and update, so the deduplicated node list decides which entries
            ' remain.
            deleted = DeleteEntriesInCuListWithoutInXmlFile(containsRefObj, ImportingObjectList, ImportingNodeList)

            ' The set itself is marked only when at least one entry was added, changed or deleted.
            If updated Or deleted Then
                XMLImportExportUtility.ChangeStatusForXMLImport(curObj)
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].updateContainerSet function:" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when deletecheckbox is off (updateContainerSet already handled that case), a
    ''' reference field exists and Task.Value3 did not ask to keep such entries. Entries added in
    ''' this run are not in importingObjectList and always stay. XML rows that failed the mandatory
    ''' check still count as present, so their entries are kept. Returns True if any entry was
    ''' deleted.
    ''' </summary>
    Private Function DeleteEntriesInCuListWithoutInXmlFile(ByVal useReferenceKey As Boolean, ByVal importingObjectList As List(Of ImportingObject), ByVal importingNodeList As List(Of ImportingNode)) As Boolean
        'Deletes all entries/rows in the CU list which are not in the XML file
        'All entries in the CU list which are not defined in the XML file will be deleted automatically,
        'except all entries defined as "manual" in the IH reference field

        Dim hasDeletedEntryInCuList As Boolean = False

        Try
            If Not deletecheckbox Then
                If useReferenceKey Then
                    If Not XMLNotRefEntryNotDelete Then
                        Dim deletedEntriesCount As Integer = 0
                        Dim hasDeletedRelation As Boolean = False
                        For Each curObjItem As ImportingObject In importingObjectList
                            Dim rowExists As Boolean = False
                            If Not curObjItem.isManual Then
                                For Each curNodeItem As ImportingNode In importingNodeList
                                    If curObjItem.key = curNodeItem.key Then
                                        rowExists = True
                                        Exit For
                                    End If
                                Next
                                If rowExists = False Then
                                    ' Before the first deletion only, the relations of the deleted
                                    ' entry's parent containers that are CU entries are marked
                                    ' Changed; later deletions in the same call don't repeat this.
                                    If Not hasDeletedRelation Then
                                        Dim parentcont As Objects = curObjItem.objItem.GetParentObjects(CUClass.Container)

                                        For Each parContainer As Obj In parentcont
                                            If parContainer IsNot Nothing Then
                                                If UtilCommon.IsCUEntry(parContainer) Then
                                                    For Each rel As Relation In parContainer.Relations
                                                        If rel.Status <> RelationStatus.Changed Then
                                                            rel.Status = RelationStatus.Changed
                                                        End If
                                                    Next

                                                End If
                                            End If

                                        Next
                                        hasDeletedRelation = True
                                    End If

                                    curObjItem.objItem.Delete()
                                    deletedEntriesCount += 1
                                    hasDeletedEntryInCuList = True
                                End If
                            End If
                        Next
                        WriteMessageDebug(String.Format("--Delete entries in the CuList which are not in XML import file: {0}", deletedEntriesCount))
                    End If
                End If
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].DeleteEntriesInCuListWithoutInXmlFile function:" & vbNewLine & ex.Message)
        End Try

        Return hasDeletedEntryInCuList
    End Function

    ''' <summary>
    ''' Returns the key of one XML row: the trimmed text of its direct child named by the reference
    ''' field's XMLInNode. When the XMLObjRef switch is "1", it returns instead the id of the object
    ''' in the referenced container set whose first field Value equals that text. Returns "" when no
    ''' reference field or several exist, when the row has no children, or when nothing matches.
    ''' Example: a reference field mapped to "sku" and &lt;item&gt;&lt;sku&gt; 42
    ''' &lt;/sku&gt;&lt;/item&gt; give "42".
    ''' </summary>
    Private Function getReferenceKey(ByVal node As XmlNode, ByVal _aCurrentObject As Obj) As String
        'Liefert die Node welches als Referenzwert hinterlegt ist
        Dim count As Integer = 0
        Dim resultNode As String = ""
        Try
            ' Objects(1) is the set's first entry, and the reference setup is read from it alone;
            ' these collections are walked from 1 to Count elsewhere in this class.
            Dim entry_obj As Obj = _aCurrentObject.Objects(1)
            For Each cuobj As Obj In entry_obj.Objects
                If (XMLImportExportUtility.getvalue(cuobj, "XMLInReference").Equals("1")) Then
                    resultNode = XMLImportExportUtility.getvalue(cuobj, "XMLInNode")
                    count += 1
                End If
            Next
            If (count > 1) Then
                WriteMessage("An Error occured please contact the Administrator")
                WriteMessage("getReferenceKey: More than 1(" & count & ") XMLInReference is set!")
                Return ""
            End If
            If (Not node.HasChildNodes) Then
                WriteMessage("An Error occured please contact the Administrator")
                WriteMessage("getReferenceKey: No ChildNodes!")
                Return ""
            End If

            For i As Integer = 0 To node.ChildNodes.Count - 1
                ' Only direct children are compared by name, so a dotted XMLInNode path never
                ' matches here.
                If (node.ChildNodes(i).Name.Equals(resultNode)) Then
                    ' The XMLObjRef switch and the Options id are read from the first field of
                    ' that entry, entry_obj.Objects(1).
                    Dim referencecuobj As Obj = entry_obj.Objects(1)
                    If referencecuobj.Properties("XMLObjRef").Value <> "1" Then
                        Return node.ChildNodes(i).InnerText.Trim
                    Else
                        Dim ReferencedObjectId As Integer = 0
                        Dim ReferenceText As String = referencecuobj.Properties("Value").Value
                        System.Int32.TryParse(XMLImportExportUtility.getvalue(referencecuobj, "Options"), ReferencedObjectId)
                        If ReferencedObjectId > 0 Then
                            Dim refobj As Obj = New Obj
                            refobj.Load(ReferencedObjectId)
                            If refobj.ClassId = CUClass.ObjectSet Then
                                For Each container As Obj In refobj.Objects
                                    If container.Objects.Count > 0 Then
                                        If container.Objects(1) IsNot Nothing Then
                                            ' Compared with the untrimmed inner text, unlike the
                                            ' plain branch, which trims.
                                            If node.ChildNodes(i).InnerText = container.Objects(1).Properties("Value").Value Then
                                                Return container.Objects(1).Id.ToString
                                            End If
                                        End If
                                    End If

                                Next
                                ' Stops at the first matching child node once a container set was
                                ' scanned without a hit.
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].getReferenceKey function:" & vbNewLine & ex.Message)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Collects the XMLInNode paths of fields flagged XMLInMandatory in the set's first entry. An
    ''' empty set or no flagged fields gives an empty list, which lets every row pass
    ''' IsMandatoryFieldValid.
    ''' </summary>
    Private Function getMandatoryFieldList(ByVal containerSet As Obj) As List(Of String)
        Dim mymandatorylist As New List(Of String)
        Try
            If containerSet.Objects.Count > 0 Then
                For Each obj As Obj In containerSet.Objects(1).Objects
                    If XMLImportExportUtility.getvalue(obj, "XMLInMandatory") = "1" Then
                        Dim t As String = ""
                        t = XMLImportExportUtility.getvalue(obj, "XMLInNode")
                        If t <> "" Then
                            mymandatorylist.Add(t)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].getMandatoryFieldList function:" & vbNewLine & ex.Message)
        End Try

        Return mymandatorylist
    End Function

    ''' <summary>
    ''' A row is valid when every mandatory path resolves and the target's first child has a
    ''' non-empty value. Example: &lt;name&gt;x&lt;/name&gt; passes, and &lt;name/&gt; fails for
    ''' lack of a child. &lt;name&gt;&lt;a&gt;x&lt;/a&gt;&lt;/name&gt; also fails, because an
    ''' element's Value is Nothing, which VB's = treats as equal to "". An exception is logged and
    ''' the row then counts as valid.
    ''' </summary>
    Private Function IsMandatoryFieldValid(ByVal mandatoryFields As List(Of String), ByVal rowNode As XmlNode) As Boolean

        Dim _node As XmlNode
        Try
            For Each xmlNodePath As String In mandatoryFields
                _node = Find_Node(rowNode, xmlNodePath)
                If (_node Is Nothing) Then
                    Return False
                End If
                If (_node.FirstChild Is Nothing) Then
                    Return False
                End If

                If (_node.FirstChild.Value = "") Then
                    Return False
                End If

            Next

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].IsMandatoryFieldValid function:" & vbNewLine & ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the connection into FTPCon in passive mode. The returned message is appended with
    ''' "&lt;br&gt;" to the mail error text whether or not the connection succeeded.
    ''' </summary>
    Public Function OpenFtpConnection(ByVal server As String, ByVal user As String, ByVal password As String, ByVal port As Integer, ByVal encryptionMode As Integer) As Boolean
        Dim errorMessage As String = String.Empty
        Dim connected As Boolean = OpenSecureFtpConnection(server, port, user, password, "passive", encryptionMode, FTPCon, errorMessage)
        mailParam.XMLImport_Error &= errorMessage & "<br>"
        Return connected
    End Function
#End Region

#Region "set Value"

    ''' <summary>
    ''' For each language, reads the object's XMLInNode mapping in that language, resolves it under
    ''' curNode and writes the node text into the object. The text becomes a file or image name
    ''' (queued for copying), a link, a referenced id or a plain value. Returns True if any stored
    ''' value differs, ignoring case, from the imported one. When that happens and
    ''' isUpdatedContainerStatus is False, the relations of the object's parent containers are
    ''' marked Changed.
    ''' </summary>
    Private Function updateValue(ByVal curNode As XmlNode, ByVal curObj As Obj, ByVal isUpdatedContainerStatus As Boolean) As Boolean
        'Befüllt gemapte felder
        'liefert true zurück das etwas geändert wurde
        Dim node_value_current As String = ""
        Dim node_value_current_old As String = ""
        Dim result As Integer = 0
        Dim updated As Boolean = False

        If curNode Is Nothing Or curObj Is Nothing Then
            Return False
        End If

        Try
            ' Non-leaf objects with an empty Value return False right here, which also skips the
            ' parent-relation step at the end.
            If (curObj.ClassId <> CUClass.Field And curObj.ClassId <> CUClass.Image And curObj.ClassId <> CUClass.File And curObj.ClassId <> CUClass.Link And curObj.ClassId <> CUClass.DateField And String.IsNullOrEmpty(curObj.Properties("Value").Value)) Then
                Exit Function
            End If

            ' Check languages and create an intArray

            If LanguageList.Count = 0 Then
                Return False
            End If
            ' The loop order comes from MakeLanguageListStartWithDefault, which replaces this
            ' array.
            Dim langArray(LanguageList.Count - 1) As Integer
            langArray = XMLImportExportUtility.MakeLanguageListStartWithDefault(LanguageList)

            Dim isFile As Boolean = (curObj.ClassId = CUClass.File Or curObj.ClassId = CUClass.Image)

            For langCount As Integer = 0 To langArray.Length - 1
                node_value_current = ""
                curObj.LanguageCode = langArray(langCount)
                DevLog.Append(_devlogID, String.Format("--BEGIN-- updateValue(), XMLNode=<{0}>, Language=({1})", curNode.Name, curObj.LanguageCode))
                ' Example: with two languages both mapped to "title", only the first language in
                ' the loop writes the value; if the second is mapped to "title_en", it is imported
                ' separately. File and image objects are read again in every language, even with
                ' the same mapping.
                If curObj.Properties("XMLInNode") IsNot Nothing Then
                    If (curObj.Properties("XMLInNode").Value <> "") Then
                        node_value_current = curObj.Properties("XMLInNode").Value

                        'if the field is not a file or image field, it is only updated with the first xmlnode, once
                        If node_value_current_old = "" Then
                            'first time, nothing set
                            node_value_current_old = node_value_current
                        Else
                            If (node_value_current = node_value_current_old) And Not isFile Then

                                'value was already written in the first language. no further imports necessarry
                                node_value_current = ""
                            End If

                        End If
                    End If
                End If
                If node_value_current <> "" Then
                    Dim _uXNode As XmlNode = Find_Node(curNode, node_value_current)
                    If _uXNode IsNot Nothing Then

                        If Not _uXNode.FirstChild Is Nothing Then
                            Dim xmlValue As String = ""

                            If (curObj.ClassId = CUClass.File Or curObj.ClassId = CUClass.Image) Then
                                Dim yXNode As XmlNode
                                ' Non-default languages look for a child named "Filename" plus the
                                ' first two letters of the language name, e.g. "FilenameEn" for a
                                ' language named "English"; the name comes from LanguageList at
                                ' position langCount + 1.
                                If curObj.LanguageCode = defaultLanguageCode Then
                                    yXNode = Find_Node(_uXNode, "Filename")
                                Else
                                    yXNode = Find_Node(_uXNode, "Filename" & LanguageList(langCount + 1).Name.Substring(0, 2))
                                End If

                                If yXNode IsNot Nothing AndAlso yXNode.FirstChild.Value IsNot Nothing Then

                                    xmlValue = yXNode.FirstChild.Value.Trim
                                Else
                                    ' Without such a child, the text of the mapped node itself is
                                    ' the file name.
                                    If _uXNode.FirstChild.Value IsNot Nothing Then
                                        xmlValue = _uXNode.FirstChild.Value.Trim
                                    Else
                                        xmlValue = ""
                                        'file uploaded later on
                                    End If
                                End If
                            Else
                                If _uXNode.FirstChild.Value IsNot Nothing Then
                                    xmlValue = _uXNode.FirstChild.Value.Trim
                                Else
                                    xmlValue = ""
                                End If

                            End If

                            If (xmlValue <> "") Then
                                If (curObj.ClassId = CUClass.File Or curObj.ClassId = CUClass.Image) Then
                                    ' File and image names are compared ignoring case, and the
                                    ' Filename property is set even when they are equal.
                                    If (Not curObj.Properties("Filename").Value.Equals(xmlValue, StringComparison.OrdinalIgnoreCase)) Then
                                        updated = True
                                    End If
                                    curObj.Properties("Filename").Value = xmlValue

                                    If curObj.ClassId = CUClass.File And includingfilecopy Then
                                        'File 
                                        Dim filename As String = curObj.Properties("Filename").Value
                                        ' Each file name is queued once per XML file, with the
                                        ' local storage path of this object's file in the current
                                        ' language; CopyFileList later copies the file from the
                                        ' import folder to that path.
                                        If (Not String.IsNullOrEmpty(filename)) And (Not uploadFileList.ContainsKey(filename)) Then
                                            Dim cufileobj As New File()
                                            cufileobj.Load(curObj.Id)
                                            cufileobj.LanguageCode = curObj.LanguageCode
                                            Dim pathinfo As String = cufileobj.PathInfo.LocalPath
                                            uploadFileList.Add(filename, pathinfo)
                                        End If

                                    ElseIf curObj.ClassId = CUClass.Image And includingpicturecopy Then
                                        'Image
                                        Dim filename As String = curObj.Properties("Filename").Value
                                        ' Images are queued with object and language, because
                                        ' CopyFileList reloads the image to get its path and
                                        ' reprocess it.
                                        If (Not String.IsNullOrEmpty(filename)) And (Not uploadImageList.ContainsKey(filename)) Then
                                            Dim imgobj_lan As New Obj_LanguageCode
                                            imgobj_lan.obj = curObj
                                            imgobj_lan.languageCode = curObj.LanguageCode
                                            uploadImageList.Add(filename, imgobj_lan)

                                        End If
                                    End If
                                Else
                                    'Liest den Objekt Inhalt aus
                                    If (curObj.ClassId = CUClass.Link) Then

                                        ' A link value that parses as an integer is treated as an
                                        ' object id. An id naming a Page sets Intern to "True",
                                        ' any other id clears the value, and non-numeric text
                                        ' stays as an external link. Example: "123" naming a page
                                        ' gives Value "123" and Intern "True".
                                        If (Not curObj.Properties("Value").Value.Equals(xmlValue, StringComparison.OrdinalIgnoreCase)) Then
                                            updated = True
                                        End If
                                        curObj.Properties("Value").Value = xmlValue
                                        curObj.Properties("Intern").Value = "False"
                                        Dim objId As Integer = 0
                                        If Integer.TryParse(xmlValue, objId) Then
                                            Dim ref_obj As New Obj
                                            ref_obj.Load(objId)
                                            If ref_obj.ClassId = CUClass.Page Then
                                                curObj.Properties("Intern").Value = "True"
                                            Else
                                                curObj.Properties("Value").Value = ""
                                            End If
                                        End If
                                    Else
                                        ' When wysiwyg is "2" and the XML value is "1", the stored
                                        ' value is taken from the field's Options.
                                        If (curObj.Properties("wysiwyg").Value.Equals("2") And xmlValue.Equals("1")) Then
                                            If (Not xmlValue.Equals(curObj.Properties("Options").Value, StringComparison.OrdinalIgnoreCase)) Then
                                                updated = True
                                            End If
                                            curObj.Properties("Value").Value = curObj.Properties("Options").Value

                                        End If
                                        ' Referenced fields store the id of the entry in the
                                        ' referenced container set whose first field equals the
                                        ' XML text, looked up through ReferenceTextList.
                                        If curObj.Properties("XMLObjRef").Value = "1" Then
                                            Dim ReferencedObjectId As Integer = 0
                                            Dim ReferenceText As String = xmlValue
                                            System.Int32.TryParse(XMLImportExportUtility.getvalue(curObj, "Options"), ReferencedObjectId)
                                            If ReferencedObjectId > 0 Then
                                                ' Once a set is cached, text not found in it clears
                                                ' the value; on the first lookup, which builds the
                                                ' cache below, unknown text leaves the value
                                                ' unchanged.
                                                If ReferenceTextList.ContainsKey(ReferencedObjectId) Then
                                                    If ReferenceTextList(ReferencedObjectId).ContainsKey(ReferenceText) Then
                                                        If (Not curObj.Properties("Value").Value.Equals(ReferenceTextList(ReferencedObjectId)(ReferenceText), StringComparison.OrdinalIgnoreCase)) Then
                                                            updated = True
                                                        End If
                                                        curObj.Properties("Value").Value = ReferenceTextList(ReferencedObjectId)(ReferenceText)
                                                    Else
                                                        curObj.Properties("Value").Value = ""
                                                    End If
                                                Else
                                                    Dim refobj As Obj = New Obj
                                                    refobj.Load(ReferencedObjectId)
                                                    If refobj.ClassId = CUClass.ObjectSet Then
                                                        Dim ReferenceTextAndIDList As New Dictionary(Of String, String)
                                                        If (Not ReferenceTextList.ContainsKey(ReferencedObjectId)) Then
                                                            ReferenceTextList.Add(ReferencedObjectId, ReferenceTextAndIDList)
                                                        End If
                                                        For Each container As Obj In refobj.Objects
                                                            If (container.Objects.Count > 0) Then
                                                                ' If several containers share the same first-field
                                                                ' value, only the first one is kept; containers
                                                                ' without fields are skipped.
                                                                If Not ReferenceTextAndIDList.ContainsKey(container.Objects(1).Properties("Value").Value) Then
                                                                    ReferenceTextAndIDList.Add(container.Objects(1).Properties("Value").Value, container.Objects(1).Id.ToString)
                                                                End If
                                                            End If
                                                        Next
                                                        If ReferenceTextList(ReferencedObjectId).ContainsKey(ReferenceText) Then
                                                            If (Not curObj.Properties("Value").Value.Equals(ReferenceTextList(ReferencedObjectId)(ReferenceText), StringComparison.OrdinalIgnoreCase)) Then
                                                                updated = True
                                                            End If
                                                            curObj.Properties("Value").Value = ReferenceTextList(ReferencedObjectId)(ReferenceText)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            'reference import
                                        Else
                                            ' Values longer than 500 characters are compared with
                                            ' LongValue and shorter ones with Value; e.g. a
                                            ' 600-character text is checked against LongValue.
                                            If xmlValue.Length <= 500 Then
                                                If (Not curObj.Properties("Value").Value.Equals(xmlValue, StringComparison.OrdinalIgnoreCase)) Then
                                                    updated = True
                                                End If
                                            Else
                                                If (Not curObj.Properties("Value").LongValue.Equals(xmlValue, StringComparison.OrdinalIgnoreCase)) Then
                                                    updated = True
                                                End If
                                            End If

                                            curObj.Properties("Value").Value = xmlValue
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                DevLog.Append(_devlogID, String.Format("--END-- updateValue(), XMLNode=<{0}>, Language=({1}), isUpdate=({2})", curNode.Name, curObj.LanguageCode, updated.ToString))
            Next
            'restore language
            curObj.LanguageCode = defaultLanguageCode
        Catch ex As Exception
            Dim _strObName As String = "0"
            If curObj IsNot Nothing Then
                _strObName = curObj.Id.ToString
            End If
            Dim _strXMLNodeName As String = ""
            If curNode IsNot Nothing Then
                _strXMLNodeName = curNode.Name
            End If
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].updateValue function, object [" & _strObName & "], XMLNode [" & _strXMLNodeName & "] error message: " & vbNewLine & ex.Message)
        End Try


        ' Marks every relation of each parent container as Changed; within a row filled by
        ' set_value_to_CU_Row_Obj, the isUpdatedContainerStatus flag limits this to the first
        ' changed field.
        If updated AndAlso (Not isUpdatedContainerStatus) Then
            For Each parcont As Obj In curObj.GetParentObjects(CUClass.Container)
                For Each rel As Relation In parcont.Relations
                    If rel.Status <> RelationStatus.Changed Then
                        rel.Status = RelationStatus.Changed
                    End If
                Next
            Next
        End If
        Return updated
    End Function


    ''' <summary>
    ''' Copies the files and images queued during import from the import location into the storage
    ''' paths of their objects. It can also queue the imported copies for deletion and copy the
    ''' stored files into the archive. Attachments are expected in fullpath &amp; "data_&lt;xml
    ''' name&gt;/files/" or "/img/", or directly in fullpath when sameFolder is set. Copies happen
    ''' for transfertype "1" only when the folder exists locally, and always for "2".
    ''' </summary>
    Private Sub CopyFileList(ByVal fullpath As String, ByVal filename As String, ByVal transfertype As String)
        Dim srcpath As String = ""
        Dim targetpath As String = ""
        Dim targetfoldernameend As String = ""
        Try
            If includingfilecopy Then
                Dim targetfoldername As String

                If Not sameFolder Then
                    ' Example: fullpath "C:/in/" and file "feed.xml" give
                    ' "C:/in/data_feed.xml/files/".
                    targetfoldername = fullpath & "data_" & filename & "/files/"
                Else
                    targetfoldername = fullpath
                End If

                Dim checkFoldexist As Boolean = False

                If transfertype = "1" And Directory.Exists(targetfoldername) Then
                    checkFoldexist = True
                ElseIf transfertype = "2" Then
                    checkFoldexist = True
                End If

                If checkFoldexist Then
                    For Each kvp As KeyValuePair(Of String, String) In uploadFileList
                        ' Queued names that are rooted or contain a ".." segment are not copied.
                        If Not IsRelativeToImportFolder(kvp.Key) Then
                            WriteMessageDebug(String.Format("Skip file ({0}), name is not inside the import folder", kvp.Key))
                            Continue For
                        End If
                        If Not sameFolder Then
                            targetpath = fullpath & "data_" & filename & "/files/" & kvp.Key
                            targetfoldernameend = archivepath & "data_" & filename & "/files/"
                        Else
                            targetpath = fullpath & kvp.Key
                            targetfoldernameend = archivepath
                        End If

                        srcpath = kvp.Value
                        ' CopyOneFile's first parameter is its source, so targetpath, the file in
                        ' the import location, is copied onto srcpath, the object's storage path.
                        CopyOneFile(targetpath, srcpath, transfertype)

                        If deleteOldFiles And sameFolder Then
                            addDeleteFile(targetpath)
                        End If

                        ' Archiving copies the stored file, under its own file name, into the
                        ' matching data_ subfolder of archivepath, or into archivepath itself when
                        ' sameFolder is set; only sameFolder imports queue the import copy for the
                        ' final deletion.
                        If archive And Directory.Exists(archivepath) And System.IO.File.Exists(srcpath) Then
                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: start copy file " & srcpath)
                            If Not Directory.Exists(targetfoldernameend) Then
                                Directory.CreateDirectory(targetfoldernameend)
                            End If
                            If System.IO.File.Exists(srcpath) Then
                                System.IO.File.Copy(srcpath, targetfoldernameend & XMLImportExportUtility.GetFileName(srcpath), True)
                            End If
                            If sameFolder Then
                                addArchiveFile(targetpath)
                            End If
                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: end copy file " & srcpath & " to " & archivepath & "data_" & filename & "/files/" & XMLImportExportUtility.GetFileName(srcpath))
                        End If
                    Next
                End If
            End If

            If includingpicturecopy Then

                Dim targetfoldername As String

                If Not sameFolder Then
                    ' Existence is checked on the "img/cuimgpath" subfolder, while images are read
                    ' from "img/<name>" below.
                    targetfoldername = fullpath & "data_" & filename & "/img/cuimgpath"
                Else
                    targetfoldername = fullpath
                End If

                Dim checkFoldexist As Boolean = False

                If transfertype = "1" And Directory.Exists(targetfoldername) Then
                    checkFoldexist = True
                ElseIf transfertype = "2" Then
                    checkFoldexist = True
                End If

                If checkFoldexist Then
                    For Each kvp As KeyValuePair(Of String, Obj_LanguageCode) In uploadImageList

                        If Not IsRelativeToImportFolder(kvp.Key) Then
                            WriteMessageDebug(String.Format("Skip image ({0}), name is not inside the import folder", kvp.Key))
                            Continue For
                        End If
                        If Not sameFolder Then
                            targetpath = fullpath & "data_" & filename & "/img/" & kvp.Key
                            targetfoldernameend = archivepath & "data_" & filename & "/img/"
                        Else
                            targetpath = fullpath & kvp.Key
                            targetfoldernameend = archivepath
                        End If

                        Dim tempimg As New Image
                        tempimg.Load(kvp.Value.obj.Id)
                        tempimg.LanguageCode = kvp.Value.languageCode
                        ' The stored path depends on the language set just before.
                        srcpath = tempimg.PathInfo.LocalPath
                        CopyOneFile(targetpath, srcpath, transfertype)
                        ' The processed image is removed before ProcessImage runs on the newly
                        ' copied source.
                        If System.IO.File.Exists(tempimg.ProcessedPath) Then
                            System.IO.File.Delete(tempimg.ProcessedPath)
                        End If
                        tempimg.ProcessImage()
                        If deleteOldFiles And sameFolder Then
                            addDeleteFile(targetpath)
                        End If
                        If archive And Directory.Exists(archivepath) And System.IO.File.Exists(srcpath) Then
                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: start copy file " & srcpath)
                            If Not Directory.Exists(targetfoldernameend) Then
                                Directory.CreateDirectory(targetfoldernameend)
                            End If
                            If System.IO.File.Exists(srcpath) Then
                                System.IO.File.Copy(srcpath, targetfoldernameend & XMLImportExportUtility.GetFileName(srcpath), True)
                            End If
                            If sameFolder Then
                                addArchiveFile(targetpath)
                            End If
                            CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: end copy file " & srcpath & " to " & archivepath & "data_" & filename & "/img/" & XMLImportExportUtility.GetFileName(srcpath))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].CopyFileList function:" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only non-empty relative names without a ".." segment. Examples: "img/a.jpg" passes,
    ''' while "../a.jpg", "a/ ../b" (segments are trimmed), "C:\a.jpg" and "/a.jpg" fail. An
    ''' ArgumentException from IsPathRooted also means rejection.
    ''' </summary>
    Private Function IsRelativeToImportFolder(ByVal name As String) As Boolean
        Try
            If String.IsNullOrEmpty(name) OrElse Path.IsPathRooted(name) Then
                Return False
            End If
        Catch ex As ArgumentException
            Return False
        End Try
        For Each part As String In name.Split("/"c, "\"c)
            If part.Trim() = ".." Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Copies srcpath to targetpath: locally with overwrite, or, for transfertype "2", by
    ''' downloading the remote file srcpath to the local path targetpath. A missing source is
    ''' skipped silently. Errors are logged and appended to the mail error text without stopping the
    ''' import. The return value is always "".
    ''' </summary>
    Private Function CopyOneFile(ByVal srcpath As String, ByVal targetpath As String, ByVal transfertype As String) As String
        Try
            If transfertype = "1" Then
                If Not System.IO.File.Exists(srcpath) Then
                    Return ""
                End If
            ElseIf transfertype = "2" Then
                If Not FTPCon.Exists(srcpath) Then
                    Return ""
                End If
            End If

            If transfertype = "1" Then
                System.IO.File.Copy(srcpath, targetpath, True)
            Else
                FTPCon.DownloadFile(targetpath, srcpath)
            End If
            Return ""
        Catch ex As Exception
            WriteMessage("File copy error happen: " & ex.Message)
            mailParam.XMLImport_Error &= ex.Message & "<br>"
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Deletes the queued paths (the dictionary keys) after all XML files are imported. Without
    ''' sameFolder, it also recursively removes the data_&lt;xml name&gt; attachment folder
    ''' belonging to each queued file. The first error stops the rest of the list, is logged and is
    ''' appended to the mail report.
    ''' </summary>
    Private Sub DeleteAllFilesInList(ByVal lst As Dictionary(Of String, String), ByVal type As String, ByVal fullpath As String)
        If type = "2" Then
            'remote
            Try
                If sameFolder Then
                    For Each filename As String In lst.Keys
                        ' Remote paths are built as fullpath & "\" & key.
                        FTPCon.DeleteFile(fullpath & "\" & filename)
                    Next
                Else
                    For Each filename As String In lst.Keys
                        FTPCon.DeleteFile(fullpath & filename)
                        ' Slashes and backslashes are removed from the key to form the data_
                        ' folder name; deleleFTPFolder clears that folder's contents before the
                        ' folder itself is deleted.
                        Dim fxname = filename.Replace("/", "").Replace("\", "")
                        Dim finfos As EnterpriseDT.Net.Ftp.FTPFile() = FTPCon.GetFileInfos(fullpath & "\" & "data_" & fxname)

                        deleleFTPFolder(finfos, fullpath & "\" & "data_" & fxname)
                        FTPCon.DeleteDirectory(fullpath & "\" & "data_" & fxname)
                    Next
                End If
            Catch ex As Exception
                WriteMessage("Deleting file - error happen: " & ex.Message)
                WriteMessageDebug("Deleting file - error happen: " & ex.Message)
                mailParam.XMLExport_Error &= ex.Message & "<br>"
            End Try

        Else
            'local
            Try
                If sameFolder Then
                    For Each filename As String In lst.Keys
                        If System.IO.File.Exists(filename) Then
                            System.IO.File.Delete(filename)
                        End If
                    Next
                Else
                    For Each filename As String In lst.Keys
                        If System.IO.File.Exists(filename) Then
                            System.IO.File.Delete(filename)
                        End If
                        ' Example: key "C:/in/feed.xml" and fullpath "C:/in/" give the folder
                        ' "C:/in/\data_feed.xml", with the name part taken by
                        ' XMLImportExportUtility.GetFileName.
                        Dim delfolder As String = fullpath & "\" & "data_" & XMLImportExportUtility.GetFileName(filename)
                        If Directory.Exists(delfolder) Then
                            Directory.Delete(delfolder, True)
                        End If
                    Next
                End If
            Catch ex As Exception
                WriteMessage("Deleting file - error happen: " & ex.Message)
                WriteMessageDebug("Deleting file - error happen: " & ex.Message)
                mailParam.XMLExport_Error &= ex.Message & "<br>"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes a remote listing depth-first: each subdirectory is emptied and then removed, and
    ''' each file is deleted, with paths joined by "\". An error stops the remaining entries of that
    ''' level and is only written to the debug log.
    ''' </summary>
    Private Sub deleleFTPFolder(ByVal ff As EnterpriseDT.Net.Ftp.FTPFile(), ByVal rootPath As String)
        Try
            For Each finfo As EnterpriseDT.Net.Ftp.FTPFile In ff
                If finfo.Dir Then
                    Dim subfinfo As EnterpriseDT.Net.Ftp.FTPFile() = FTPCon.GetFileInfos(rootPath & "\" & finfo.Name)
                    If subfinfo.Length > 0 Then
                        deleleFTPFolder(subfinfo, rootPath & "\" & finfo.Name)
                    End If
                    FTPCon.DeleteDirectory(rootPath & "\" & finfo.Name)
                Else
                    FTPCon.DeleteFile(rootPath & "\" & finfo.Name)
                End If
            Next

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].deleleFTPFolder function:" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Queues a path once; empty paths and repeats are ignored, and key and value are the same
    ''' path.
    ''' </summary>
    Private Sub addDeleteFile(ByVal filefullpath As String)
        Try
            If (Not String.IsNullOrEmpty(filefullpath)) And (Not deleteOldFileList.ContainsKey(filefullpath)) Then
                deleteOldFileList.Add(filefullpath, filefullpath)
            End If

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].addDeleteFile function:" & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same rules as addDeleteFile, for the archive queue; ImportXML processes that queue only when
    ''' deleteOldFiles is off or its queue is empty.
    ''' </summary>
    Private Sub addArchiveFile(ByVal filefullpath As String)
        Try
            If (Not String.IsNullOrEmpty(filefullpath)) And (Not archiveFileList.ContainsKey(filefullpath)) Then
                archiveFileList.Add(filefullpath, filefullpath)
            End If

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].addArchiveFile function:" & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' When filenameSet is on, gives the pages of an imported entry file names derived from the
    ''' master entry's pages. Pages are paired by position, from 1 to the master's page count. For
    ''' each pair whose relation is not Published and whose pages differ, UtilCommon.BuildPagename
    ''' builds the entry page's filename from the master page's filename, the entry's fields and the
    ''' page id.
    ''' </summary>
    Private Sub updateDetailPageName(ByVal tempcontainer As Obj)
        Dim cunode As Obj ' getting the parent structure node
        Dim containerpages As Pages
        Dim currentpages As Pages
        Try
            If (Not filenameSet) Then
                Return
            End If
            ' The master entry comes from the entry's parent set through GetMaster.
            cunode = tempcontainer.Parent.GetMaster
            containerpages = cunode.ParentPages
            currentpages = tempcontainer.ParentPages
            Dim cuobjpages As Integer = containerpages.Count
            For i As Integer = 1 To cuobjpages
                Dim cunodepage As Page = containerpages(i)
                ' The entry must have at least as many parent pages as the master, since both
                ' collections are read with the same index.
                Dim containerpage As Page = currentpages(i)
                Dim rel_status = containerpage.GetRelationTo(cunodepage.Id).Status

                If rel_status <> RelationStatus.Published Then

                    Dim old_filename As String = cunodepage.Properties("filename").Value
                    Dim old_pagename As String = UtilCommon.GetTitleObjectName(old_filename)
                    If containerpage.Id = cunodepage.Id Then
                    Else
                        containerpage.Properties("filename").Value = _
                        UtilCommon.BuildPagename(old_filename, tempcontainer.Fields, containerpage.Id)
                    End If

                End If
            Next
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].updateDetailPageName function:" & vbNewLine & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the object name of the first field in the container whose XMLInNode equals the
    ''' filenameNode setting, or "" if none matches or an error occurs.
    ''' </summary>
    Private Function getObjName_Of_XMLFileNameNode(ByVal tempcontainer As Obj) As String
        getObjName_Of_XMLFileNameNode = ""
        Try
            For i As Integer = 1 To tempcontainer.Fields.Count
                If tempcontainer.Fields(i).Properties("XMLInNode").Value = filenameNode Then
                    Return tempcontainer.Fields(i).ObjName
                End If
            Next
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlImportTask.vb].getObjName_Of_XMLFileNameNode function:" & vbNewLine & ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Trims the text and passes it through Utility.ReplaceCharacter, then collapses dash runs into
    ''' one dash. Example: "a---b" becomes "a--b" after one Replace pass and "a-b" after the next.
    ''' </summary>
    Private Function validatePageName(ByVal s As String) As String
        s = Utility.ReplaceCharacter(s.Trim())
        'refine dashes
        Do Until (s.IndexOf("--") < 0)
            s = s.Replace("--", "-")
        Loop
        Return s
    End Function

#End Region

    ''' <summary>
    ''' One XML row of a container set: its reference key, whether all of its mandatory paths are
    ''' filled, and the node itself.
    ''' </summary>
    Public Class ImportingNode
        Public key As String
        Public isMandatoryValid As Boolean = False
        Public nodeItem As XmlNode
    End Class

    ''' <summary>
    ''' One existing entry of a container set: the Value of its reference field as key, whether it
    ''' is marked manual, and the entry object.
    ''' </summary>
    Public Class ImportingObject
        Public key As String
        Public isManual As Boolean = False
        Public objItem As Obj
    End Class


End Class
