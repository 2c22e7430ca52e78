' Exports a tree of content objects, starting at a container set, into one XML document, and
' delivers it either to a local or network folder or to an FTP server, optionally with the files
' and images the objects refer to. OnStart reads the container set and setting ids from the task.
' ExportXML then loads the export settings into the private fields and has createObjXML walk the
' object tree recursively. AddAttributesToNode enriches each emitted node and collects file and
' image paths into three dictionaries, which CopyFileViaLocal or CopyFileViaFTP copy after the XML
' is saved. Errors are appended to mailParam and clear processrunsuccess, which picks the success
' or failure notification at the end of OnStart.
Imports System.IO
Imports System.Xml
Imports EnterpriseDT.Net.Ftp
Imports EnterpriseDT.Win32.Internet
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Type
Imports Renmenex.MessageHandler
Imports Renmenex.Utility
Imports Renmenex.Utility.CUUtility
Imports Microsoft.ApplicationBlocks.Data

Public Class XmlExportTask
    Inherits ProcessBase

#Region "private vars"
    ''' <summary>
    ''' Open FTP connection used by ExportXML, deleteAllOldFiles, deleleFTPFolder and
    ''' CopyFileViaFTP; it is only set on the FTP transfer path and is closed in the Finally of
    ''' ExportXML.
    ''' </summary>
    Private FTPCon As SecureFTPConnection
    ''' <summary>
    ''' Language of the container set. Every object is switched back to this code after its
    ''' languages have been walked, and it decides which Filename/Legend elements are written
    ''' without a language suffix.
    ''' </summary>
    Private defaultLanguageCode As Integer
    Private currentLanguageCode As Integer
    ''' <summary>
    ''' Languages of the container set; when this list is empty, createObjXML returns at once for
    ''' every object, so nothing is exported.
    ''' </summary>
    Private LanguageList As Languages

    Private uploadFileList As New Dictionary(Of String, String) 'file name (FilesAttributes.LongValue), current path(FilesAttributes.LocalPath)
    Private uploadImageList As New Dictionary(Of String, String) 'file name (ImagesAttributes.X), current path(ImagesAttributes.LocalPath)
    Private uploadProcessedImageList As New Dictionary(Of String, String) 'file name (ImagesAttributes.ProcessedFileName), current path(ImagesAttributes.ProcessedFileName + 'cuimgpath')

    Private ReferenceTextList As New Dictionary(Of Integer, Dictionary(Of Integer, String)) 'obj_id, 'cellnr, 'ref_textvalue

    ''' <summary>
    ''' These switches are read from the setting object at the start of ExportXML. They decide which
    ''' files are collected, where copies go, and whether the export folder is archived or emptied
    ''' before writing.
    ''' </summary>
    Private includingpicturecopy As Boolean = False
    Private includingFileCopy As Boolean = False
    Private sameFolder As Boolean = False
    Private archive As Boolean = False
    Private archivePath As String = ""
    Private deleteOldFiles As Boolean = False
    Private overwrite As Boolean = False
    Private RemoveAllAttributes As Boolean = False

    ''' <summary>
    ''' Notification targets read from the setting object; OnStart sends mailParam to one of them
    ''' depending on processrunsuccess.
    ''' </summary>
    Private mail_success_obj As Obj
    Private mail_unsuccess_obj As Obj
    Private mailParam As New XMLMailParams
    ''' <summary>
    ''' Starts as True and is only ever set to False by a failing step. Once False, the run ends
    ''' with the unsuccess notification even if later steps succeed.
    ''' </summary>
    Private processrunsuccess As Boolean = True

    ''' <summary>
    ''' Document filled by createObjXML; ExportXML creates a fresh instance at the start of each
    ''' call.
    ''' </summary>
    Private xmlDoc As System.Xml.XmlDocument
    ''' <summary>
    ''' Counts createObjXML calls across the whole tree; used to tag log lines and to open a new log
    ''' entry every 300 calls.
    ''' </summary>
    Private recursiveCount As Integer
    ''' <summary>
    ''' Id of the DevLog entry that Append writes to; ExportXML and createObjXML replace it with new
    ''' entries as the run proceeds.
    ''' </summary>
    Private _devlogID As Integer
#End Region

#Region "override methods"

    Public Overrides Sub OnStart()
        Dim containerSetId As Integer = 0
        Dim settingId As Integer = 0
        Dim parseTrue As Boolean = False

        ' Value1 of the task must hold the container set id and Value2 the setting id. When Value1
        ' is not an integer nothing runs, and no notification is sent either.
        parseTrue = Integer.TryParse(Me.Task.Value1, containerSetId)
        Integer.TryParse(Me.Task.Value2, settingId)

        If parseTrue Then
            Try
                Me.ExportXML(containerSetId, settingId)
            Catch ex As Exception
                DevLog.Append(_devlogID, ex.Message)
                Me.WriteMessage("Error happen: " & ex.Message)
                ' Only exceptions that escape ExportXML reach here, since ExportXML catches its
                ' own; the message is still added to the mail text.
                mailParam.XMLExport_Error = mailParam.XMLExport_Error & ex.Message & "<br>"
                processrunsuccess = False
            Finally
                DevLog.Append(_devlogID, "Finallizing...")
                If processrunsuccess Then
                    DevLog.Append(_devlogID, "success")
                    XMLImportExportUtility.SendNotification(mail_success_obj, mailParam)
                Else
                    DevLog.Append(_devlogID, "not success")
                    XMLImportExportUtility.SendNotification(mail_unsuccess_obj, mailParam)
                End If
            End Try
        End If
    End Sub

#End Region

#Region "private methods"
    '<summary>
    'Main entrance of export function
    'implement XML  export function
    '</summary> 
    '<remarks></remarks>
    Private Function ExportXML(ByVal containerSet_obj_id As Integer, ByVal setting_obj_id As Integer) As String
        'get setting
        _devlogID = DevLog.Write("XmlExportTask", "", "", "Begin ExportXML()")
        ' A new document and a zeroed counter make each call start from empty. The function
        ' returns an empty string on every path; results are reported only through mailParam and
        ' processrunsuccess.
        xmlDoc = New System.Xml.XmlDocument()
        recursiveCount = 0
        Dim containerSetObj As Obj = New Obj(containerSet_obj_id)
        Dim settingObj As Obj = New Obj(setting_obj_id)
        Try
            If containerSetObj IsNot Nothing Or settingObj Is Nothing Then
                DevLog.Append(_devlogID, "Before load setting")
                Me.mail_success_obj = XMLImportExportUtility.getSettingObject(settingObj, "success")
                Me.mail_unsuccess_obj = XMLImportExportUtility.getSettingObject(settingObj, "unsuccess")
                Me.includingpicturecopy = XMLImportExportUtility.getSettingCheckbox(settingObj, "includingpicturecopy")
                Me.includingFileCopy = XMLImportExportUtility.getSettingCheckbox(settingObj, "includingfilecopy")
                Me.sameFolder = XMLImportExportUtility.getSettingCheckbox(settingObj, "samefolder")
                Me.archive = XMLImportExportUtility.getSettingCheckbox(settingObj, "archive")
                Me.deleteOldFiles = XMLImportExportUtility.getSettingCheckbox(settingObj, "deleteOldFiles")
                Me.overwrite = XMLImportExportUtility.getSettingCheckbox(settingObj, "overwrite")
                Me.archivePath = XMLImportExportUtility.getValueInChildObject(settingObj, "archivePath")
                ' The archive path is made absolute before being normalised, so a relative setting
                ' is resolved the same way as the export folder.
                Me.archivePath = Renmenex.Utility.CUUtility.GetAbsolutePath(Me.archivePath)
                Me.RemoveAllAttributes = XMLImportExportUtility.getSettingCheckbox(settingObj, "RemoveAllAttributes")

                ' Makes the path end in exactly one forward slash, so a file name can be appended
                ' directly; for example "C:\arch\" and "C:\arch" both become "C:\arch/".
                If Me.archivePath.EndsWith("/") Or Me.archivePath.EndsWith("\") Then
                    Me.archivePath = Me.archivePath.Substring(0, Me.archivePath.Length - 1)
                End If
                Me.archivePath = Me.archivePath & "/"

                ' Default language and language list come from the container set and are used by
                ' createObjXML and AddAttributesToNode for every object in the tree.
                defaultLanguageCode = containerSetObj.LanguageCode
                LanguageList = containerSetObj.Languages
                Dim exportFolder As String = ""
                Dim exportFilename As String = ""
                Dim exportFilePrefix As String = ""
                Dim exportTransferType As String = ""

                ' The export folder gets the same absolute-path and trailing-slash treatment as
                ' the archive path.
                exportFolder = XMLImportExportUtility.getValueInChildObject(settingObj, "folder")
                exportFolder = Renmenex.Utility.CUUtility.GetAbsolutePath(exportFolder)
                exportFilePrefix = XMLImportExportUtility.getValueInChildObject(settingObj, "prefix")
                exportTransferType = XMLImportExportUtility.getValueInChildObject(settingObj, "transfertype")
                Dim xmlCustomerReference As String = XMLImportExportUtility.getValueInChildObject(settingObj, "xmlCustomerReference")

                If exportFolder.EndsWith("/") Or exportFolder.EndsWith("\") Then
                    exportFolder = exportFolder.Substring(0, exportFolder.Length - 1)
                End If
                exportFolder = exportFolder & "/"

                ' Example: prefix "exp_" and container set 42 give "exp_42_", then the
                ' yyyy-MM-dd_HH-mm-ss timestamp, then ".xml". The same name is used for the FTP
                ' upload, the local file, the zip archive and the data_ subfolders.
                exportFilename = exportFilePrefix & containerSet_obj_id & "_" & Now.ToString("yyyy-MM-dd_HH-mm-ss") & ".xml"
                mailParam.XMLExport_FileName = exportFilename
                mailParam.XMLExport_CreatedDate = Now.ToString("yyyy-MM-dd")
                DevLog.Append(_devlogID, "After load setting")

                DevLog.Append(_devlogID, "Before top createObjXML()")
                'create recursive
                Me.createObjXML(containerSetObj, Nothing, False)
                DevLog.Append(_devlogID, "Before top createObjXML()")

                _devlogID = DevLog.Write("XmlExportTask", "", "", "XmlDocument created")
                ' The two attributes go on the document element only when the tree produced one
                ' and attribute output is not switched off.
                If xmlDoc.DocumentElement IsNot Nothing And Not RemoveAllAttributes Then
                    xmlDoc.DocumentElement.SetAttribute("xmlCustomerReference", xmlCustomerReference)
                    xmlDoc.DocumentElement.SetAttribute("xmlCreated", Now.ToString("yyyy-MM-dd_HH-mm-ss"))
                End If

                ' save to target folder with two compares option: ZIP, overwrite
                'save for FTP transfer
                If exportTransferType = "2" Then
                    Dim ftpServer As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpserver")
                    Dim ftpUser As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpaccount")
                    Dim ftpPwd As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftppassword")
                    Dim ftpPort As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpport")
                    Dim ftpPort_int As Integer = 21
                    Integer.TryParse(ftpPort, ftpPort_int)

                    Dim ftpEncryptionMode As String = XMLImportExportUtility.getValueInChildObject(settingObj, "ftpencryptionmode")
                    Dim ftpEncryptionMode_int As Integer = 0
                    Integer.TryParse(ftpEncryptionMode, ftpEncryptionMode_int)
                    DevLog.Append(_devlogID, "Transfer file by FTP")
                    ' FTPCon is used right after this call, so a failed open shows up as an
                    ' exception from the lines below, which the Catch of this function records.
                    Dim opResult As Boolean = OpenFtpConnection(ftpServer, ftpUser, ftpPwd, ftpPort_int, ftpEncryptionMode_int)
                    DevLog.Append(_devlogID, "Create FTP connection")

                    If Not FTPCon.IsConnected Then
                        DevLog.Append(_devlogID, "No connection, call Connect()")
                        FTPCon.Connect()
                    End If

                    If exportFolder <> "" Then
                        ' When the folder cannot be entered, the run is marked failed and the
                        ' function returns; the Finally still closes the connection.
                        If Not FTPCon.ChangeWorkingDirectory(exportFolder) Then
                            WriteMessage("Folder " & exportFolder & " does not exist in ftpserver " & ftpServer & " !")
                            mailParam.XMLExport_Error = mailParam.XMLExport_Error & "Folder " & exportFolder & " does not exist in ftpserver " & ftpServer & " !<br>"
                            processrunsuccess = False
                            Return ""
                        End If
                    End If
                    ' Old content is removed only when copies go into the export folder itself,
                    ' clearing earlier XML files and copies before the new upload.
                    If (sameFolder = True And deleteOldFiles = True) Then
                        DevLog.Append(_devlogID, "Delete old file")
                        deleteAllOldFiles(exportTransferType, exportFolder)
                    Else
                        DevLog.Append(_devlogID, "Delete old file")

                    End If

                    DevLog.Append(_devlogID, "Save XMLDocument to Stream")
                    ' The document is serialised to memory and uploaded as a byte array under
                    ' exportFilename, relative to the working directory set above.
                    Dim stream As New MemoryStream()
                    xmlDoc.Save(stream)
                    DevLog.Append(_devlogID, "Stream size: " & stream.Length & " in bytes")

                    Dim content() As Byte = stream.ToArray()
                    DevLog.Append(_devlogID, "--Before-- UploadByteArray()")
                    FTPCon.UploadByteArray(content, exportFilename)
                    DevLog.Append(_devlogID, "--After-- UploadByteArray()")

                    WriteMessage("XML file " & exportFolder & exportFilename & " exported successfully!!!")
                    ' copy files and images
                    DevLog.Append(_devlogID, "--Before-- CopyFileViaFTP()")
                    ' Runs after the XML upload and relies on the upload dictionaries filled
                    ' during createObjXML.
                    Me.CopyFileViaFTP(exportFolder, exportFilename)
                    DevLog.Append(_devlogID, "--After-- CopyFileViaFTP()")
                Else
                    'local or lan folder
                    If Directory.Exists(exportFolder) Then
                        ' The zip is made before the folder is emptied, so the archive holds the
                        ' previous export. It is skipped without a message when the archive folder
                        ' does not exist.
                        If archive = True And Directory.Exists(archivePath) Then
                            ZipALLFiles(exportFolder, archivePath & exportFilename & ".zip")
                        End If

                        ' Deleting happens before the new file is written, so the fresh XML and
                        ' its copies are not removed.
                        If sameFolder = True And deleteOldFiles = True Then
                            deleteAllOldFiles(exportTransferType, exportFolder)
                        End If
                        DevLog.Append(_devlogID, "Save XMLDocument to XmlTextWriter")
                        ' Written with UTF-8 encoding. The stream length is read before Close,
                        ' since the writer's stream cannot be used after closing.
                        Dim writer As New XmlTextWriter(exportFolder & exportFilename, System.Text.Encoding.UTF8)
                        xmlDoc.Save(writer)
                        DevLog.Append(_devlogID, "XmlTextWriter size: " & writer.BaseStream.Length & " in bytes")
                        writer.Close()

                        WriteMessage("XML file " & exportFolder & exportFilename & " exported successfully!!!")
                        'Copy files and images
                        DevLog.Append(_devlogID, "--Before-- CopyFileViaLocal()")
                        Me.CopyFileViaLocal(exportFolder, exportFilename)
                        DevLog.Append(_devlogID, "--After-- CopyFileViaLocal()")
                    Else
                        ' A missing local folder is reported and fails the run, and no file is
                        ' written.
                        WriteMessage("Folder " & exportFolder & " does not exist!")
                        mailParam.XMLExport_Error = mailParam.XMLExport_Error & "Folder " & exportFolder & " does not exist!<br>"
                        processrunsuccess = False
                    End If

                End If
            End If
        Catch ex As Exception
            ' An exception from any step ends the export at that point; the Finally below still
            ' closes an open FTP connection.
            WriteMessageDebug("Error happen at the [XmlExportTask.vb].ExportXML function:" + vbCrLf + ex.Message)
            mailParam.XMLExport_Error = mailParam.XMLExport_Error & ex.Message & "<br>"
            processrunsuccess = False
        Finally
            If FTPCon IsNot Nothing AndAlso FTPCon.IsConnected Then
                FTPCon.Close()
            End If
        End Try
        Return ""
    End Function

    '<summary>
    'createObjXML create XML from objects
    'implement recursive check and call function
    'root node first (its parent is 32 and other 4) -> container set, menu item..
    'then loading its languages values -> title, headline
    'then move to dynamic fields -> textbox, dropdown, date, picture, file, link..
    'then move to blocks (CMS block, container block)..
    '</summary> 
    '<remarks></remarks>
    Private Sub createObjXML(ByVal [Obj] As Obj, ByVal ParentElem As Xml.XmlElement, ByVal checkActive As Boolean)
        ' Each call takes the next number from the shared counter, so the R values in the log show
        ' call order, not depth.
        Dim thisRecu As Integer = recursiveCount + 1
        recursiveCount = recursiveCount + 1
        DevLog.Append(_devlogID, "--BEGIN-- create(), R=" & thisRecu)

        ' Children of an ObjectSet are called with checkActive True, so only those rows are
        ' filtered. An inactive row is skipped together with its whole subtree.
        If checkActive Then
            If Not IsActiveRow([Obj]) Then Return
        End If

        Dim xmlElem As Xml.XmlElement = Nothing

        Dim tmpObj As Obj

        Dim tmpRelation As Relation

        Dim tmp_XMLOutNode As String = ""
        Dim tmp_XMLOutReference As Integer = 0
        Dim tmp_objValue As String = ""
        Dim tmp_objValueOld As String = ""
        Dim posFirstNode As String = ""
        Try

            'for each object (Folder, file, text..) get node + value
            'load language
            'properties+values (OutNodes, values)
            If LanguageList.Count = 0 Then
                Return
            End If

            ' The helper orders the languages with the default first, so the default language
            ' decides the node name written for each object.
            Dim languageCodeList As Integer() = New Integer(LanguageList.Count - 1) {}
            languageCodeList = XMLImportExportUtility.MakeLanguageListStartWithDefault(LanguageList)

            ' Example: if the default language and a second language both have XMLOutNode "title",
            ' only one title element is written. A third language with "titel" adds an extra
            ' element, because posFirstNode holds the first non-empty name only.
            For i As Integer = 0 To languageCodeList.Length - 1
                [Obj].LanguageCode = languageCodeList(i)

                tmp_XMLOutNode = ""
                If [Obj].Properties("XMLOutNode") IsNot Nothing Then
                    If [Obj].Properties("XMLOutNode").Value <> "" Then
                        tmp_XMLOutNode = [Obj].Properties("XMLOutNode").Value
                    End If
                End If

                'only create node for first language in list which has a node name (be default if the first one - not if the second one!)
                If posFirstNode <> "" And posFirstNode = tmp_XMLOutNode Then
                    Continue For
                End If
                If posFirstNode = "" Then
                    posFirstNode = tmp_XMLOutNode
                End If

                'language value
                If [Obj].Properties("Value") IsNot Nothing Then
                    If [Obj].Properties("Value").Value <> "" Then
                        tmp_objValue = [Obj].Properties("Value").Value
                    End If
                    ''write longvalue for longtext field to table (there are max 500 chars in Value, longer content go in LongValue)
                    If [Obj].ClassId = CUClass.Field Then
                        ' The length test is on the short Value; from 500 characters on, the full
                        ' text is read from LongValue.
                        If tmp_objValue.Length > 499 Then
                            tmp_objValue = [Obj].Properties("Value").LongValue
                        End If
                    End If

                End If

                'get additional reference info for relation field - or file.. -> use id or other field as reference
                If [Obj].Properties("XMLOutReference") IsNot Nothing Then
                    ' TryParse leaves 0 for a missing or non-numeric reference; only the value 1
                    ' triggers the xmlns attribute below.
                    Integer.TryParse([Obj].Properties("XMLOutReference").Value, tmp_XMLOutReference)
                End If

                'Manage 2 cases of multiple children with same attributes
                'Case 1: <header> <child></child> <child></child> </header>
                'Case 2: <level1.header> <child></child> <child></child> </level1.header>
                If Not tmp_XMLOutNode = "" Then

                    If tmp_XMLOutNode.Contains(".") Then

                        'if XMLOutNode contains "." then use for splitting in XML nodes
                        Dim outNodeSplit As String() = tmp_XMLOutNode.Split(New [Char]() {"."c})
                        Dim firstNode As XmlElement

                        'Find or create highest level node => firstNode
                        If ParentElem Is Nothing Then
                            'we are creating the entry-point-node without parent
                            xmlElem = xmlDoc.CreateElement(outNodeSplit(0))
                            ' Without a parent, this element becomes the document root. An
                            ' XmlDocument holds a single root element, so this branch fits only
                            ' the top object.
                            firstNode = xmlElem
                            xmlDoc.AppendChild(xmlElem)
                        Else
                            'we are creating node with a parentnode => check if node exists already and get it
                            Dim tmpnode As XmlElement = ParentElem.Item(outNodeSplit(0))
                            If tmpnode IsNot Nothing Then
                                'node with same name on same level exists already => use this one 
                                xmlElem = tmpnode
                                firstNode = tmpnode
                            Else
                                'create new node
                                xmlElem = xmlDoc.CreateElement(outNodeSplit(0))
                                firstNode = xmlElem
                                ParentElem.AppendChild(xmlElem)
                            End If
                            ' With XMLOutReference 1, the parent gets an xmlns attribute holding
                            ' the current text of the first-level node; for a reused node, that
                            ' text includes what its descendants already contain.
                            If tmp_XMLOutReference = 1 And Not RemoveAllAttributes Then
                                ParentElem.SetAttribute("xmlns", xmlElem.InnerText)
                            End If
                        End If

                        'iterate through lower level nodes after position 0 - creating or assigning them
                        Dim currentNode As XmlElement = firstNode
                        For s As Integer = 1 To outNodeSplit.Length - 1
                            Dim tmpnode As XmlElement = currentNode.Item(outNodeSplit(s))
                            'node with same name on same level exists already => use this one 
                            If tmpnode IsNot Nothing Then
                                currentNode = tmpnode
                            Else
                                'create new node
                                Dim param As XmlElement = xmlDoc.CreateElement(outNodeSplit(s))
                                currentNode.AppendChild(param)
                                currentNode = param
                            End If
                        Next
                        ' Only the deepest node receives the value and the attributes. xmlElem
                        ' stays on the first-level node, so child objects are nested under it.
                        If tmp_objValue <> "" Then
                            currentNode.InnerText = tmp_objValue
                        End If
                        'add attributes to leaf node
                        AddAttributesToNode(currentNode, [Obj])

                    Else 'Case 1: <header> <child></child> <child></child> </header>
                        ' Undotted names always create a new element, so several objects with the
                        ' same XMLOutNode produce repeated sibling elements.
                        xmlElem = xmlDoc.CreateElement(tmp_XMLOutNode)

                        If tmp_objValue <> "" Then
                            xmlElem.InnerText = tmp_objValue
                        End If

                        If ParentElem Is Nothing Then
                            xmlDoc.AppendChild(xmlElem)
                        Else
                            ParentElem.AppendChild(xmlElem)
                            ' Here the xmlns value is this element's own text, set just above.
                            If tmp_XMLOutReference = 1 And Not RemoveAllAttributes Then
                                ParentElem.SetAttribute("xmlns", xmlElem.InnerText)
                            End If
                        End If
                        'add attributes to leaf node
                        AddAttributesToNode(xmlElem, [Obj])

                    End If
                End If
            Next

            ' Restores the default language, since the loop left the object on the last language
            ' walked and later property reads depend on it.
            [Obj].LanguageCode = defaultLanguageCode

            ' An object that produced no element adds no XML level; its children attach to the
            ' parent element directly.
            If xmlElem Is Nothing Then
                xmlElem = ParentElem
            End If

            Dim isContainer As Boolean = False
            If ([Obj].ClassId = CUClass.ObjectSet) Then
                isContainer = True
            End If

            ' Each parent-child relation is loaded so that Master relations can be excluded. All
            ' other children are exported in collection order, checked by IsActiveRow only when
            ' this object is an ObjectSet.
            For Each child As Obj In [Obj].Objects
                tmpRelation = New Relation()
                tmpRelation.ParentId = [Obj].Id
                tmpRelation.ChildId = child.Id
                tmpRelation.Load()
                If Not tmpRelation.RelationType = RelationType.Master Then 'not master
                    createObjXML(child, xmlElem, isContainer)
                End If
            Next

            DevLog.Append(_devlogID, "--END--   create(), R=" & thisRecu)
            ' Every 300th call opens a fresh DevLog entry, so later BEGIN/END lines are appended
            ' to the new entry.
            If thisRecu Mod 300 = 0 Then
                _devlogID = DevLog.Write("XmlExportTask", "", "", "..continue")
            End If

        Catch ex As Exception
            ' The error is recorded and this object is abandoned, but the caller's loop continues
            ' with the next sibling. One broken object therefore does not stop the export, though
            ' the run ends as unsuccessful.
            WriteMessageDebug("Error happen at the [XmlExportTask.vb].createObjXML function:" + vbCrLf + ex.Message)
            mailParam.XMLExport_Error = mailParam.XMLExport_Error & ex.Message & "<br>"
            processrunsuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Starts from True; two checks can turn a row off. An exception is only logged and the result
    ''' computed so far is returned.
    ''' </summary>
    Private Function IsActiveRow(ByVal [Obj] As Obj) As Boolean
        Dim res As Boolean = True

        Try
            Dim l_Task As Task
            ' The first Save-workflow task with WorkflowTaskId 24 and a parsable PlannedDate
            ' decides. A planned date of today or earlier keeps the row; a later date drops it.
            For Each l_Task In [Obj].Events("Save").Workflow.Tasks
                If l_Task.WorkflowTaskId = 24 Then
                    Dim tmpDate As Date
                    If Date.TryParse(l_Task.PlannedDate, tmpDate) Then
                        If tmpDate <= Now.Date Then
                            res = True
                        Else
                            res = False
                        End If
                        Exit For
                    End If
                End If
            Next

            If res Then
                ' Only a row still active is checked further. The first child with XMLOutActive
                ' "1" and wysiwyg "2" decides by its Value: "1" keeps the row, anything else drops
                ' it, and no such child leaves it active.
                For Each tmpObj As Obj In [Obj].Objects
                    If XMLImportExportUtility.getvalue(tmpObj, "XMLOutActive") = "1" And XMLImportExportUtility.getvalue(tmpObj, "wysiwyg") = "2" Then
                        If XMLImportExportUtility.getvalue(tmpObj, "Value") = "1" Then
                            res = True
                        Else
                            res = False
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlExportTask.vb].IsActiveRow function:" + vbCrLf + ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Adds child elements and reference values to a node just created by createObjXML. Image, File
    ''' and Field objects are handled; other classes leave the node unchanged.
    ''' </summary>
    Private Sub AddAttributesToNode(ByRef xmlElem As XmlElement, ByVal [Obj] As Obj)

        Try
            'saving attributes
            If [Obj].ClassId = Classes.Image Or [Obj].ClassId = Classes.File Then

                Dim tmp_ObjFilename As String = ""
                Dim tmp_docPath As String = ""

                ' Properties are read by 1-based index, so the same property can be read again
                ' after the language is switched.
                Dim numProperties As Integer = [Obj].Properties.Count
                For i As Integer = 1 To numProperties
                    Dim prop As CUProperty = [Obj].Properties(i)
                    If prop.Name = "Filename" Or prop.Name = "Legend" Then
                        ' Example: Legend in the default language becomes a Legend element, and in
                        ' a language whose Name is "French" it becomes LegendFr. Empty values
                        ' produce no element.
                        Dim numLanguage As Integer = LanguageList.Count

                        ' LanguageList is indexed from 1 and not reordered here, so the language
                        ' elements follow list order.
                        For j As Integer = 1 To numLanguage
                            [Obj].LanguageCode = LanguageList(j).Id
                            prop = [Obj].Properties(i)

                            If Not String.IsNullOrEmpty(prop.Value) Then
                                Dim xmlElemlang As XmlElement
                                If [Obj].LanguageCode = Me.defaultLanguageCode Then
                                    xmlElemlang = xmlElem.OwnerDocument.CreateElement(prop.Name)
                                    xmlElemlang.InnerText = prop.Value
                                    xmlElem.AppendChild(xmlElemlang)
                                Else
                                    xmlElemlang = xmlElem.OwnerDocument.CreateElement(prop.Name & LanguageList(j).Name.Substring(0, 2))
                                    xmlElemlang.InnerText = prop.Value
                                    xmlElem.AppendChild(xmlElemlang)
                                End If
                            End If
                        Next
                    End If
                Next

                'reset languageCode
                [Obj].LanguageCode = Me.defaultLanguageCode

                ' Files are collected only when copying is on. The file name is the dictionary
                ' key, so the first object seen with a given name wins and later ones with that
                ' name are not copied.
                If [Obj].ClassId = Classes.File And includingFileCopy Then
                    ' save file info
                    Dim tmpFile As New File()
                    tmpFile.Load([Obj].Id)
                    ' Each language of the object can point to a different stored file, so every
                    ' language is registered.
                    For Each lang As Language In [Obj].Languages
                        tmpFile.LanguageCode = lang.Id
                        tmp_ObjFilename = tmpFile.FileName
                        tmp_docPath = tmpFile.PathInfo.LocalPath
                        If Not String.IsNullOrEmpty(tmp_ObjFilename) AndAlso Not Me.uploadFileList.ContainsKey(tmp_ObjFilename) Then
                            uploadFileList.Add(tmp_ObjFilename, tmp_docPath)
                        End If
                    Next
                ElseIf [Obj].ClassId = Classes.Image And includingpicturecopy Then
                    Dim tmpImg As New Image()
                    tmpImg.Load([Obj].Id)

                    For Each lang As Language In [Obj].Languages
                        tmpImg.LanguageCode = lang.Id
                        tmp_ObjFilename = tmpImg.FileName
                        tmp_docPath = tmpImg.PathInfo.LocalPath
                        If Not String.IsNullOrEmpty(tmp_ObjFilename) AndAlso Not Me.uploadImageList.ContainsKey(tmp_ObjFilename) Then
                            ' The processed variant is registered only together with a newly added
                            ' original. An error while reading it goes into the mail text but does
                            ' not fail the run.
                            uploadImageList.Add(tmp_ObjFilename, tmp_docPath)
                            'processed image
                            Try
                                tmp_ObjFilename = tmpImg.ProcessedFileName
                                tmp_docPath = tmpImg.ProcessedPath
                                If Not String.IsNullOrEmpty(tmp_ObjFilename) AndAlso Not Me.uploadProcessedImageList.ContainsKey(tmp_ObjFilename) Then
                                    uploadProcessedImageList.Add(tmp_ObjFilename, tmp_docPath)
                                End If
                            Catch imgE As Exception
                                WriteMessage("Image error happen: " & imgE.Message)
                                Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & imgE.Message & "<br>"
                            End Try
                        End If
                    Next
                End If

            ElseIf [Obj].ClassId = Classes.Field Then
                Dim wysiwyg As String = XMLImportExportUtility.getvalue([Obj], "wysiwyg")
                Dim objref As String = XMLImportExportUtility.getvalue([Obj], "XMLObjRef")
                Dim fieldref As String = String.Empty
                ' IndexOf > 0 requires at least one character before the separator. For example,
                ' "1|Name" gives objref "1" and fieldref "Name", while "|Name" stays unsplit.
                If objref.IndexOf("|"c) > 0 Then 'in case of textref, please use layout "textreference|fieldReference"
                    Dim ref() As String = objref.Split("|"c)
                    objref = ref(0).Trim()
                    fieldref = ref(1).Trim()
                End If
                Dim containerId As Integer = 0
                Dim referenceTypeId As Integer = 0
                ' Options carries the id of the container set to search, optionally followed by
                ' "|" and a second part.
                Dim referenceType As String = XMLImportExportUtility.getvalue([Obj], "Options")
                Dim subreferenceType As String = String.Empty
                If referenceType.IndexOf("|"c) > 0 Then 'in case of reference type, please use layout "referenceTypeId|referenceSubTypeId"
                    Dim ref() As String = referenceType.Split("|"c)
                    referenceType = ref(0).Trim()
                    subreferenceType = ref(1).Trim()
                End If
                Integer.TryParse(referenceType, containerId)
                ' The object's own Value is read as the id of the referenced field. Both ids must
                ' be positive, otherwise the node keeps the text createObjXML gave it.
                Integer.TryParse(XMLImportExportUtility.getvalue([Obj], "Value"), referenceTypeId)
                If containerId > 0 AndAlso referenceTypeId > 0 Then
                    Dim contFieldId As Integer = 0
                    Integer.TryParse([Obj].Properties("Value").Value, contFieldId)

                    ' The container set is loaded in the object's current language, so referenced
                    ' values come out in that language.
                    Dim containerSet As New ObjectSet()
                    containerSet.LanguageCode = [Obj].LanguageCode
                    containerSet.Load(containerId)
                    If containerSet.ClassId = Classes.Container Then
                        For Each containers As Container In containerSet.Containers
                            If containers.Fields.Count > 0 Then
                                For Each contField As Field In containers.Fields
                                    ' Example: Options "15", Value "230" and XMLObjRef "1|Title"
                                    ' find the container holding field 230 and set the node text
                                    ' to its Title field's Value. Any objref other than "1" writes
                                    ' that field's id instead, replacing earlier text.
                                    If contField.Id = contFieldId Then
                                        If fieldref <> String.Empty Then
                                            If objref = "1" Then 'reference value
                                                xmlElem.InnerText = containers.Fields(fieldref).Properties("Value").Value
                                            Else 'reference id
                                                xmlElem.InnerText = containers.Fields(fieldref).Id.ToString()
                                            End If
                                        Else
                                            'alternative for containers without fields using a normal textbox
                                            If objref = "1" Then 'reference value
                                                xmlElem.InnerText = containers.Fields(1).Properties("Value").Value
                                            Else 'reference id
                                                xmlElem.InnerText = containers.Fields(1).Id.ToString()
                                            End If
                                        End If
                                        ' The search stops at the first container that holds the
                                        ' field.
                                        Return
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors here go only to the debug log; they add nothing to the mail text and do not
            ' fail the run.
            WriteMessageDebug("Error happen at the [XmlExportTask.vb].AddAttributesToNode function:" + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a passive-mode secure connection into FTPCon with the given port and encryption mode.
    ''' The helper's message is appended to the mail error text, and its Boolean result is handed
    ''' back to ExportXML.
    ''' </summary>
    Public Function OpenFtpConnection(ByVal server As String, ByVal user As String _
                            , ByVal password As String, ByVal port As Integer _
                            , ByVal encryptionMode As Integer) As Boolean
        Dim error_message As String = String.Empty
        Dim result As Boolean = OpenSecureFtpConnection(server, port, user, password _
                                                    , "passive", encryptionMode, FTPCon, error_message)
        Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & error_message & "<br>"
        Return result
    End Function

    ''' <summary>
    ''' With sameFolder off, copies go to data_&lt;xml file name&gt;/files, /img and /img/cuimgpath
    ''' under the export folder. With it on, they all go straight into the export folder, where
    ''' equal names overwrite each other because Copy is called with overwrite True.
    ''' </summary>
    Private Sub CopyFileViaLocal(ByVal fullpath As String, ByVal filename As String)
        Dim src As String = ""
        Dim desc As String = ""

        If includingFileCopy = True Then
            If sameFolder = False Then
                Directory.CreateDirectory(fullpath & "data_" & filename & "/files")
            End If

            For Each fileEntry As KeyValuePair(Of String, String) In uploadFileList
                src = fileEntry.Value
                If sameFolder = False Then
                    ' Example: fullpath "D:/out/", XML file "exp_42_….xml" and key "report.pdf"
                    ' give "D:/out/data_exp_42_….xml/files/report.pdf".
                    desc = fullpath & "data_" & filename & "/files/" & fileEntry.Key
                Else
                    desc = fullpath & fileEntry.Key
                End If
                ' Missing sources are skipped without a message. A failed copy is reported in the
                ' mail text but does not fail the run.
                If Not System.IO.File.Exists(src) Then
                    Continue For
                End If
                Try
                    System.IO.File.Copy(src, desc, True)
                Catch ex As Exception
                    WriteMessage("File copy error happen: " & ex.Message)
                    Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
                End Try
            Next
        End If

        If includingpicturecopy = True Then
            If sameFolder = False Then
                Directory.CreateDirectory(fullpath & "data_" & filename & "/img")
            End If
            For Each img As KeyValuePair(Of String, String) In Me.uploadImageList
                src = img.Value
                If sameFolder = False Then
                    desc = fullpath & "data_" & filename & "/img/" & img.Key
                Else
                    desc = fullpath & img.Key
                End If
                If Not System.IO.File.Exists(src) Then
                    Continue For
                End If
                Try
                    System.IO.File.Copy(src, desc, True)
                Catch ex As Exception
                    WriteMessage("Image copy error happen: " & ex.Message)
                    Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
                End Try
            Next

            ' Processed images get their own cuimgpath subfolder, so they cannot clash with
            ' originals of the same name unless sameFolder is on.
            If sameFolder = False Then
                Directory.CreateDirectory(fullpath & "data_" & filename & "/img/cuimgpath")
            End If
            For Each img As KeyValuePair(Of String, String) In Me.uploadProcessedImageList
                src = img.Value
                If sameFolder = False Then
                    desc = fullpath & "data_" & filename & "/img/cuimgpath/" & img.Key
                Else
                    desc = fullpath & img.Key
                End If
                If Not System.IO.File.Exists(src) Then
                    Continue For
                End If
                Try
                    System.IO.File.Copy(src, desc, True)
                Catch ex As Exception
                    WriteMessage("Image copy error happen: " & ex.Message)
                    Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same layout and skipping rules as CopyFileViaLocal, but the local files are uploaded to
    ''' server paths built from the export folder. The data_ folders are created on the server first
    ''' when sameFolder is off.
    ''' </summary>
    Private Sub CopyFileViaFTP(ByVal fullpath As String, ByVal filename As String)
        Dim src As String = ""
        Dim desc As String = ""

        If includingFileCopy = True Then
            If sameFolder = False Then
                FTPCon.CreateDirectory(fullpath & "data_" & filename & "/files")
            End If

            For Each info As KeyValuePair(Of String, String) In uploadFileList
                src = info.Value
                If sameFolder = False Then
                    desc = fullpath & "data_" & filename & "/files/" & info.Key
                Else
                    desc = fullpath & info.Key
                End If
                ' The existence check is against the local disk, where the collected source paths
                ' point.
                If Not System.IO.File.Exists(src) Then
                    Continue For
                End If
                Try
                    FTPCon.UploadFile(src, desc)
                Catch ex As Exception
                    WriteMessage("File copy error happen: " & ex.Message)
                    Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
                End Try
            Next
        End If

        If includingpicturecopy = True Then
            If sameFolder = False Then
                FTPCon.CreateDirectory(fullpath & "data_" & filename & "/img")
            End If
            For Each img As KeyValuePair(Of String, String) In uploadImageList
                src = img.Value
                If sameFolder = False Then
                    desc = fullpath & "data_" & filename & "/img/" & img.Key
                Else
                    desc = fullpath & img.Key
                End If
                If Not System.IO.File.Exists(src) Then
                    Continue For
                End If
                Try
                    FTPCon.UploadFile(src, desc)
                Catch ex As Exception
                    WriteMessage("Image copy error happen: " & ex.Message)
                    Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
                End Try
            Next

            If sameFolder = False Then
                FTPCon.CreateDirectory(fullpath & "data_" & filename & "/img/cuimgpath")
            End If

            For Each img As KeyValuePair(Of String, String) In uploadProcessedImageList
                src = img.Value
                If sameFolder = False Then
                    desc = fullpath & "data_" & filename & "/img/cuimgpath/" & img.Key
                Else
                    desc = fullpath & img.Key
                End If
                If Not System.IO.File.Exists(src) Then
                    Continue For
                End If
                Try
                    FTPCon.UploadFile(src, desc)
                Catch ex As Exception
                    WriteMessage("Image copy error happen: " & ex.Message)
                    Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Type "2" empties the current FTP working directory. Any other type deletes every file and
    ''' every subdirectory with its contents inside fullpath, keeping fullpath itself. Errors are
    ''' reported in the mail text without failing the run.
    ''' </summary>
    Private Sub deleteAllOldFiles(ByVal type As String, ByVal fullpath As String)
        If type = "2" Then
            Try
                ' The listing is of the working directory ExportXML changed into, and
                ' deleleFTPFolder prefixes each entry name with fullpath.
                Dim ftpFiles As FTPFile() = FTPCon.GetFileInfos()
                deleleFTPFolder(ftpFiles, fullpath)

            Catch ex As Exception
                WriteMessage("Deleting file - error happen: " & ex.Message)
                WriteMessageDebug("Deleting file - error happen: " & ex.Message)
                Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
            End Try
        Else
            Try
                Dim d As New DirectoryInfo(fullpath)

                Dim Files As FileInfo() = d.GetFiles() 'Getting Files

                For Each fi As FileInfo In Files
                    fi.Delete()
                Next

                Dim Dirs As DirectoryInfo() = d.GetDirectories() 'Getting SubDirectories

                For Each di As DirectoryInfo In Dirs
                    di.Delete(True)
                Next
            Catch ex As Exception
                WriteMessage("Deleting file - error happen: " & ex.Message)
                WriteMessageDebug("Deleting file - error happen: " & ex.Message)
                Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Works depth first: a directory's contents are deleted before the directory, recursing with
    ''' the path extended by its name and "/". The handler wraps the whole loop, so an error ends
    ''' the walk at that level and goes only to the debug log.
    ''' </summary>
    Private Sub deleleFTPFolder(ByVal ff As FTPFile(), ByVal rootPath As String)
        Try
            For Each ftpEntry As FTPFile In ff
                If ftpEntry.Dir Then
                    Dim fi As FTPFile() = FTPCon.GetFileInfos(rootPath & ftpEntry.Name)
                    If fi.Length > 0 Then
                        deleleFTPFolder(fi, rootPath & ftpEntry.Name & "/")
                    End If
                    FTPCon.DeleteDirectory(rootPath & ftpEntry.Name)
                Else
                    FTPCon.DeleteFile(rootPath & ftpEntry.Name)
                End If
            Next
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [XmlExportTask.vb].deleleFTPFolder function:" + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' copy all files include subdirectories to target path
    ''' </summary>
    Private Sub ZipALLFiles(ByVal srcPath As String, ByVal targetPath As String)
        Try
            ' Top-level files are stored at the zip root and each subdirectory under its own name,
            ' so the archive mirrors the folder. A failure is reported in the mail text and the
            ' export continues.
            Dim zip As New Ionic.Zip.ZipFile

            Dim d As New DirectoryInfo(srcPath)

            Dim Files As FileInfo() = d.GetFiles() 'Getting Files

            For Each fi As FileInfo In Files
                zip.AddFile(fi.FullName, "")
            Next

            Dim Dirs As DirectoryInfo() = d.GetDirectories() 'Getting SubDirectories

            For Each di As DirectoryInfo In Dirs
                zip.AddDirectory(di.FullName, di.Name)
            Next

            zip.Save(targetPath)
        Catch ex As Exception
            WriteMessage("Zip file - error happen: " & ex.Message)
            WriteMessageDebug("Zip file - error happen: " & ex.Message)
            Me.mailParam.XMLExport_Error = Me.mailParam.XMLExport_Error & ex.Message & "<br>"
        End Try
    End Sub

    ''' <summary>
    ''' Get the value in dropdown from container (by dropdown name or first defined dropdown)
    ''' </summary>
    Private Shared Function GetDropDownTextValue(ByVal cont As Container, ByVal fieldName As String) As String
        ' Uses the first field when no name is given or when looking up the named field throws, so
        ' a bad name falls back instead of failing.
        Dim fieldValue As String
        If String.IsNullOrEmpty(fieldName) Then
            fieldValue = cont.Fields(1).Value
        Else
            Try
                fieldValue = cont.Fields(fieldName).Value
            Catch ex As Exception
                fieldValue = cont.Fields(1).Value
            End Try
        End If

        Return fieldValue
    End Function
#End Region

End Class
