' Runs one publish task: it gathers the pages, images and files that belong to the workflow object
' and renders each page from its template URL. It then sends everything to every target web over
' FTP or a file share (SMB), or in web-service mode queues the files into one zip and announces it
' through notification calls. OnStart fills PagesToPublish, ImagesToPublish and FilesToPublish
' through the load* methods. PublishPage and FileUpload then walk TargetWebs and push each item
' through TransferFile, which shares one FTP connection and the ftp* credential fields that
' InitFTPSetting sets for the current web. The FTP_PublishToTempFolder setting decides whether
' uploads land in a temporary folder first and when MoveTempToTargetFolder renames them into
' place. After the transfers the code sets relation statuses to Published, syncs product
' resources, list data, the search index, tracking and data-exchange JSON, and cleans up the
' physical files of transferred or invalid pages.
#Region "Imports"

Imports Renmenex.Utility.RenmenexTypes
Imports Renmenex.Utility
Imports Renmenex.Utility.Log
Imports Renmenex.Utility.Params
Imports System.Collections.Generic
Imports Renmenex.Utility.UtilCacheControl
Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.UI
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Hosting
Imports System.Collections.Specialized
Imports System.Net
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Security.Cryptography.MD5CryptoServiceProvider
Imports EnterpriseDT.Net.Ftp
Imports System.Transactions
Imports System.Exception
Imports Ionic.Zip
Imports Microsoft.ApplicationBlocks.Data
Imports Newtonsoft.Json

#End Region

''' <summary>
''' Publishing process for one workflow task. The fields below hold the state of a single run:
''' OnStart fills them, and PublishPage, FileUpload and TransferFile read and change them.
''' </summary>
Public Class Publish
    Inherits ProcessBase

#Region "properties"
    ''' <summary>
    ''' Pages collected by loadPagesToPublish, AddPagesToPublish, AddHtAccessPageToPublish and the
    ''' overview helpers. AddPagesToPublish skips ids that are already present, while
    ''' loadOverviewPageToPublish and findOverviewPageToPublish add pages directly.
    ''' </summary>
    Protected PagesToPublish As Objects
    ''' <summary>
    ''' Images gathered by loadImagesToPublish. FileUpload sends them to every usable target web,
    ''' once for each language of the image.
    ''' </summary>
    Protected ImagesToPublish As Objects
    ''' <summary>
    ''' Files gathered by loadFilesToPublish, leaving out files whose parent is a master entry.
    ''' FileUpload uploads them, and in web-service mode OnStart passes their ids to
    ''' SyncPublishDocument.
    ''' </summary>
    Protected FilesToPublish As Objects
    ''' <summary>
    ''' Rendered pages waiting for transfer, keyed by target folder plus file name. The value array
    ''' holds, by index: 0 local source path, 1 target folder, 2 file name, 3 protocol, 4 to 7 FTP
    ''' server, user, password and mode, 8 object id, 9 class id, 10 language code and 11 object
    ''' path. PublishPage reads indexes 0 to 3 and 8 to 11 when it transfers deferred pages in mode
    ''' "2".
    ''' </summary>
    Protected PagesToUpload As New Dictionary(Of String, String())
    ''' <summary>
    ''' Files waiting for transfer, keyed like PagesToUpload. TransferFile removes the key after an
    ''' FTP attempt, and that removal is what ends the three-attempt loops in FileUpload early.
    ''' </summary>
    Protected FilesToUpload As New Dictionary(Of String, String())
    ''' <summary>
    ''' Webs to publish to, taken from Task.Value2 or from the workflow object's webs in OnStart.
    ''' AddPagesToPublish may append further webs listed in a page's PublishWebObject property while
    ''' pages are collected.
    ''' </summary>
    Protected TargetWebs As Webs
    ''' <summary>
    ''' Decides which credential set InitFTPSetting reads. When the option is "both", OnStart runs
    ''' two passes, first with Main and then with Alternative.
    ''' </summary>
    Protected SelectedFTPServer As FTPServerOption = FTPServerOption.Main
    ''' <summary>
    ''' Set on the second pass of a "both" run. ParseNSave then returns True without fetching, so
    ''' the files rendered in the first pass are uploaded again to the alternative server.
    ''' </summary>
    Protected PageGenerated As Boolean = False
    ''' <summary>
    ''' Files queued by TransferFile when the protocol is "WS". OnStart zips them into one archive,
    ''' writes a publish log row for each and records their object ids as transferred.
    ''' </summary>
    Protected filesToZip As New List(Of WsPublishFileDTO)
    ''' <summary>
    ''' True when the workflow object's web has TransferProtocol "WS" in any letter case.
    ''' PublishPage and FileUpload then force protocol "WS", so their files are queued for the zip
    ''' instead of being copied or uploaded.
    ''' </summary>
    Protected isPublishViaWebService As Boolean = False
    ''' <summary>
    ''' Product images, documents, certificate and configuration images to upload. The key is path
    ''' plus file name, so a resource found twice is kept once.
    ''' </summary>
    Protected ProductResourcesToUpload As New Dictionary(Of String, ProductResourceDTO)
    ''' <summary>
    ''' Product files to remove from the live folders. The key is resource type plus file name.
    ''' </summary>
    Protected ProductFilesToDelete As New Dictionary(Of String, ProductResourceDTO)

    ''' <summary>
    ''' The one FTP connection shared by every transfer. TransferFile and DeleteFile open it lazily,
    ''' and CloseFtpConnection closes it after each web and at the end of the run.
    ''' </summary>
    Private FTPCon As EnterpriseDT.Net.Ftp.SecureFTPConnection

    ''' <summary>
    ''' Counter fields kept with the class state; the transfer retries use the separate count field
    ''' declared near the FTP settings.
    ''' </summary>
    Protected ErrorCounter As Integer = 0
    Protected uploadCounter As Integer = 0
    ''' <summary>
    ''' Read once when the instance is created. Values "1", "2" and "3" enable the temp-folder moves
    ''' in MoveTempToTargetFolder. "2" also defers page transfers and status changes until all pages
    ''' of a web are rendered. "3" uploads images and files before pages and moves each page into
    ''' place right after its transfer.
    ''' </summary>
    Private FTP_PublishToTempFolder As String = Utility.GetSettingValue("FTP_PublishToTempFolder")
    ''' <summary>
    ''' Contains IDs of objects that were transfer sucessfully
    ''' </summary>
    Private _transferedObjIds As New List(Of Integer)
    ''' <summary>
    ''' Published-page log ids of pages that failed the publish check. CleanUpPhysicalFiles deletes
    ''' their files together with those found for _transferedObjIds.
    ''' </summary>
    Private _invalidPublishedPagesIds As New List(Of Integer)
    ''' <summary>
    ''' Lower-cased FTP paths written during the current web pass. MoveTempToTargetFolder renames
    ''' them into the live folder and then clears the list.
    ''' </summary>
    Private TempTargetFilePathList As New List(Of String)()
    ''' <summary>
    ''' Detail page ids that must not be published. MakeInactiveDetailPageList replaces the whole
    ''' list each time it handles a Page or RSSFeed root.
    ''' </summary>
    Private InvalidDetailPages As New List(Of Integer)()
    ''' <summary>
    ''' Last id of a comma-separated Task.Value2, used by IsDelayStatusChange; it stays 0 when only
    ''' one web or none is given.
    ''' </summary>
    Private lastWebObjId As Integer = 0
    ''' <summary>
    ''' True when the workflow object is a Blog. Pages are then published only on webs named in
    ''' their PublishWebObject, and AddPagesToPublish adds those webs to TargetWebs.
    ''' </summary>
    Private isBlogPublish As Boolean = False
    ''' <summary>
    ''' Id list with a leading comma, for example ",12,15" after objects 12 and 15 were added.
    ''' UpdateSearchIndexData passes it unchanged for each published language.
    ''' </summary>
    Private searchIndexIds As String = String.Empty
    ''' <summary>
    ''' Maps a target web id to its url-rewrite flag. OnStart fills it once per target web, and
    ''' IsActiveUrlRewrite treats a web that is not in the map as inactive.
    ''' </summary>
    Protected IsActiveUrlRewriteInWebs As Dictionary(Of Integer, Boolean)
    ''' <summary>
    ''' Ids of the workflow object's own webs. PublishPage publishes a page with an empty
    ''' PublishWebObject only on these webs, and IsPageInRootWebs filters sibling detail pages
    ''' against them.
    ''' </summary>
    Protected rootPublishWebIds As List(Of Integer)
    ''' <summary>
    ''' Whether the workflow object itself is a detail page. When it is, AddPagesToPublish widens
    ''' TargetWebs, and AddOtherDetailPagesToPublish adds sibling detail pages without checking
    ''' their webs.
    ''' </summary>
    Protected isRootDetailPage As Boolean
#End Region

#Region "constructor"
#End Region

#Region "start method"
    ''' <summary>
    ''' Drives the whole run: collect the items, transfer them for each FTP server option, then sync
    ''' list data, search index, tracking and user access, and clean up files. Any exception ends
    ''' the run with a debug message, and the Finally block closes the FTP connection in every case.
    ''' </summary>
    Public Overrides Sub OnStart()

        ' New collections for this run; the upload dictionaries, filesToZip and the id lists are
        ' not reset here and keep what they already hold.
        PagesToPublish = New Objects
        ImagesToPublish = New Objects
        FilesToPublish = New Objects

        TargetWebs = New Webs

        IsActiveUrlRewriteInWebs = New Dictionary(Of Integer, Boolean)

        Dim _obj As Obj = Nothing
        Dim logStart As Integer = 0

        Try
            'Delete published pages when content property expired
            ContentPropertiesUtility.DeletePublishedPagesWhenContentPropertyExpired()

            Dim i As Integer
            Dim webIds() As String
            Dim isValidLanguageCode As Boolean

            ' _obj starts as the workflow object, but the Value1 branches below may reload it in
            ' place with other ids.
            _obj = Task.Workflow.Obj

            isBlogPublish = _obj.ClassId = ClassName.Blog
            Dim contentListObj As Obj = _obj
            ' 24/04/2013
            Me.rootPublishWebIds = _obj.Webs.Cast(Of Web).Select(Function(w) w.Id).ToList()
            isRootDetailPage = UtilCommon.IsDetailPage(_obj)
            ' Set Contentlist
            Try
                ' A content list id above zero becomes the root that is published when Task.Value1
                ' is empty, and it takes the workflow object's language. A value of 0, an empty
                ' value or a value that does not parse keeps the workflow object itself, and load
                ' errors are only logged.
                Dim contentListId As Integer = 0
                If Integer.TryParse(Task("PublishContentList").Value, contentListId) Then
                    If contentListId > 0 Then
                        contentListObj = New Obj
                        contentListObj.Load(contentListId)
                        contentListObj.LanguageCode = _obj.LanguageCode
                    End If
                End If
            Catch ex As Exception
                WriteMessageDebug(String.Format("[PublishTask.vb] Parse or set contentList error: {0} ", ex.Message))
            End Try
            'end parse contentListId

            If _obj.Web.Properties("TransferProtocol").Value.Equals("WS", StringComparison.InvariantCultureIgnoreCase) Then
                isPublishViaWebService = True
            End If

            ' if the publish language is no longer available
            ' reset the language to the first available
            If _obj.Languages.Count > 0 Then
                ' If the object's current language is not among its languages, the first language
                ' is used; the collection is 1-based, so Item(1) is that first entry. With no
                ' languages at all the code is left unchanged.
                For Each lang As Language In _obj.Languages
                    If _obj.LanguageCode = lang.Id Then
                        isValidLanguageCode = True
                        Exit For
                    End If
                Next
                If Not isValidLanguageCode Then
                    _obj.LanguageCode = _obj.Languages.Item(1).Id
                End If
            End If
            logStart = DevLog.Write("PublishTask", "", "objId = " & _obj.Id, "PublishTask start")

            WriteMessage(" Preparing Pages.....")

            ' Value2 holds target web ids, e.g. "12,15"; then lastWebObjId is 15, and status
            ' changes wait for that web (IsDelayStatusChange). A single id or an empty value
            ' leaves lastWebObjId at 0, so statuses change on every web. A non-numeric id makes
            ' CInt throw and ends the run.
            If Task.Value2 <> "" Then
                If InStr(Task.Value2, ",") > 0 Then
                    webIds = Split(Task.Value2, ",")
                    For i = 0 To UBound(webIds)
                        TargetWebs.Add(CInt(webIds(i)))
                        lastWebObjId = CInt(webIds(i))
                    Next
                Else
                    TargetWebs.Add(CInt(Task.Value2))
                End If
            Else
                TargetWebs = _obj.Webs
            End If

            ' The flag is stored under the target web id but computed for the id that
            ' GetWebIdOrPublishWebObjectId returns, so IsActiveUrlRewrite must make the same
            ' mapping when it looks the flag up.
            For Each w As Web In TargetWebs
                Dim webId As Integer = UtilCommon.GetWebIdOrPublishWebObjectId(_obj, w.Id)
                Me.IsActiveUrlRewriteInWebs.Add(w.Id, UrlRewriteUtils.CheckAllowUrlRewrite(webId))
            Next

            ' Value1 picks the source. "0" publishes from the web's root object with the editor
            ' options. A comma list or a single id reloads _obj and always uses "modified" for
            ' subpages. An empty value publishes from contentListObj with the editor options.
            If Task.Value1 <> "" Then
                If Task.Value1 = "0" Then
                    ' Publish all pages
                    WriteMessage("Publishing all Pages.....")
                    DevLog.Append(logStart, "Begin loadPagesToPublish()")
                    ' Starts from _obj.Web, the object that represents the whole web, so every
                    ' subpage under it is a candidate.
                    loadPagesToPublish(_obj.Web, Task("PublishSubPages").Value)
                    DevLog.Append(logStart, "End loadPagesToPublish()")

                    If Task("PublishImages").Value <> "None" Then
                        DevLog.Append(logStart, "Begin loadImagesToPublish()")
                        loadImagesToPublish(_obj.Web, Task("PublishImages").Value)
                        DevLog.Append(logStart, "End loadImagesToPublish()")
                    End If

                    If Task("PublishFiles").Value <> "None" Then
                        DevLog.Append(logStart, "Begin loadFilesToPublish()")
                        loadFilesToPublish(_obj.Web, Task("PublishFiles").Value)
                        DevLog.Append(logStart, "End loadFilesToPublish()")
                    End If
                ElseIf InStr(Task.Value1, ",") > 0 Then
                    'Schon bei Workflow gestartet
                    Dim id As String() = Split(Task.Value1, ",")
                    DevLog.Append(logStart, "Start load Many page: " + id.Length.ToString())
                    For i = 0 To id.Length - 1
                        ' _obj is reloaded in place, so after this loop it holds the last listed
                        ' object. The later steps (the .aspx check, zip name, list data, search
                        ' index and cleanup) all work on that last object.
                        _obj.Load(CInt(id(i)))
                        loadPagesToPublish(_obj, "modified")
                        loadImagesToPublish(_obj, Task("PublishImages").Value)
                        loadFilesToPublish(_obj, Task("PublishFiles").Value)
                    Next
                    DevLog.Append(logStart, "End load Many page")
                Else
                    DevLog.Append(logStart, "Start load one page" + _obj.Id.ToString())
                    ' A single id is handled like one entry of the comma list: subpages always use
                    ' "modified", whatever PublishSubPages says.
                    _obj.Load(CInt(Task.Value1))
                    loadPagesToPublish(_obj, "modified")
                    loadImagesToPublish(_obj, Task("PublishImages").Value)
                    loadFilesToPublish(_obj, Task("PublishFiles").Value)
                    DevLog.Append(logStart, "End load one page")
                End If
            Else
                DevLog.Append(logStart, "Begin Case when Task.Value1 is empty")
                loadPagesToPublish(contentListObj, Task("PublishSubPages").Value)
                loadImagesToPublish(contentListObj, Task("PublishImages").Value)
                loadFilesToPublish(contentListObj, Task("PublishFiles").Value)
                DevLog.Append(logStart, "End Case when Task.Value1 is empty")
            End If

            ' Any other value leaves SelectedFTPServer at its field default, Main.
            Select Case Task("PublishFTPServer").Value.ToLower()
                Case "main", ""
                    SelectedFTPServer = FTPServerOption.Main
                Case "alternative"
                    SelectedFTPServer = FTPServerOption.Alternative
                Case "both"
                    SelectedFTPServer = FTPServerOption.Both
            End Select

            WriteMessage(PagesToPublish.Count & " Page(s) " & Task("PublishSubPages").Value)
            WriteMessage(ImagesToPublish.Count & " Image(s) " & Task("PublishImages").Value)
            WriteMessage(FilesToPublish.Count & " File(s) " & Task("PublishFiles").Value)

            WriteMessage("FTP Server option: " & SelectedFTPServer.ToString())

            ' For "both" the same collected lists are sent twice, so page, image and file
            ' collection runs only once per task.
            Dim maxLoop As Integer = 1
            If SelectedFTPServer = FTPServerOption.Both Then
                maxLoop = 2
                SelectedFTPServer = FTPServerOption.Main
            End If

            For loop1 As Integer = 1 To maxLoop

                ' The second pass switches credentials to the alternative server and stops
                ' ParseNSave from rendering the pages again.
                If loop1 = 2 Then
                    SelectedFTPServer = FTPServerOption.Alternative
                    PageGenerated = True
                End If

                WriteMessage("Upload to FTP Server: " & SelectedFTPServer.ToString())

                ' Mode "3" transfers images and files before pages, while every other mode
                ' transfers pages first and then images and files.
                If "3".Equals(FTP_PublishToTempFolder) Then
                    'Publish to temp folder
                    WriteMessage("*********** Start publish Images process *************")
                    logStart = DevLog.Write("PublishTask", "", "Total: " & ImagesToPublish.Count, "FileUpload(ImageToPublish)")
                    FileUpload(ImagesToPublish)
                    DevLog.Append(logStart, "End FileUpload(ImageToPublish)")
                    WriteMessage("******************************************************")

                    WriteMessage("*********** Start publish Files process *************")
                    logStart = DevLog.Write("PublishTask", "", "Total: " & FilesToPublish.Count, "FileUpload(FilesToPublish)")
                    FileUpload(FilesToPublish)
                    DevLog.Append(logStart, "End FileUpload(FilesToPublish)")
                    WriteMessage("******************************************************")

                    WriteMessage("*********** Start publish Pages process *************")
                    logStart = DevLog.Write("PublishTask", "", "Total: " & PagesToPublish.Count, "PublishPage()")
                    PublishPage(contentListObj)
                    DevLog.Append(logStart, "End PublishPage")
                    WriteMessage("******************************************************")
                Else
                    logStart = DevLog.Write("publishtask", "", "total: " & PagesToPublish.Count, "publishpage()")
                    PublishPage(contentListObj)
                    DevLog.Append(logStart, "end publishpage")

                    logStart = DevLog.Write("publishtask", "", "total: " & ImagesToPublish.Count, "fileupload(imagetopublish)")
                    FileUpload(ImagesToPublish)
                    DevLog.Append(logStart, "end fileupload(imagetopublish)")

                    logStart = DevLog.Write("publishtask", "", "total: " & FilesToPublish.Count, "fileupload(filestopublish)")
                    FileUpload(FilesToPublish)
                    DevLog.Append(logStart, "End FileUpload(FilesToPublish)")
                End If
                logStart = DevLog.Write("PublishTask", "", "for each page", "Begin WriteMessage")
                For Each p As Obj In PagesToPublish
                    WriteMessage("Id:" & p.Id & "#parentId:" & p.ParentId & "#objName:" & p.ObjName & "#classId" & p.ClassId)
                Next
                ' Product resources are loaded and transferred again on each server pass because
                ' TransferFile uses the credentials InitFTPSetting set for that pass.
                LoadProductResourcesToPublish()
                Dim isContainAspx As Boolean = False
                ' The .aspx check uses the filename of _obj in any letter case. It gates
                ' list-object data, document sync and user-access sync below.
                If _obj.Properties("filename").Value.ToLower().Contains(".aspx") Then
                    isContainAspx = True
                End If

                If isPublishViaWebService Then
#Region "Code for DC0003591 change publish from copy file direct to calling webservice"
                    WriteMessage(String.Format("Start update Date_FirstPublish. Pages: {0} - Images: {1} - Files: {2}", PagesToPublish.Count, ImagesToPublish.Count, FilesToPublish.Count))
                    ' Web-service mode sends no files directly. It stamps first-publish dates,
                    ' zips everything TransferFile queued, announces the zip, then logs each
                    ' queued file.
                    Dim result As Boolean = UtilCommon.UpdateFirstPublishDateProperties(PagesToPublish, ImagesToPublish, FilesToPublish)
                    If result Then
                        WriteMessage("Update Date_FirstPublish success")
                    Else
                        WriteMessage("Update Date_FirstPublish fail")
                    End If

                    ' For object 42 named "home" this gives "page_home_42_" followed by a
                    ' ten-digit yyMMddHHmm timestamp and ".zip".
                    Dim zipFileName As String = String.Format("page_{1}_{0}_{2:yyMMddHHmm}.zip", _obj.Id, _obj.ObjName, DateTime.Now)
                    ' The zip goes under the webpath setting plus the web's template path, with
                    ' forward slashes turned into backslashes for the local file system.
                    Dim zipFolder As String = Utility.GetSettingValue("webpath") & _obj.Web.TemplatePath.Replace("/", "\")
                    WriteMessage(String.Format("Zip publish file to: {0}/{1}", zipFolder, zipFileName))
                    UtilCommon.ZipFiles(filesToZip, zipFolder, zipFileName, _obj.Web.Properties("Path").Value)

                    WriteMessage("Send notification to intranet WS")
                    WriteMessage("--PublishObjData")
                    UtilCommon.PublishObjData(_obj, Identity.ContactId, _obj.Web.TemplatePath, zipFileName)
                    For Each item As WsPublishFileDTO In filesToZip
                        ' Each queued file is logged and its object id recorded for cleanup.
                        ' Entries queued without an object carry id 0, which SaveLog and
                        ' AddTransferedObjId both skip.
                        SaveLog(item.Source, item.Destination, item.FileName, item.FilePath, item.TemplatePath, item.ObjId.ToString(), _obj.Web.Id, item.ClassId.ToString(), item.LanguageId.ToString())
                        AddTransferedObjId(item.ObjId)
                    Next
                    WriteMessage("--PublishListObjData0")
                    ' A root that is not itself a list object publishes its list data keyed by its
                    ' own id.
                    If isContainAspx AndAlso contentListObj.ClassId <> ClassName.ListObj Then
                        UtilCommon.PublishListObjData(_obj, Identity.ContactId, 0, _obj.Id)
                    End If

                    WriteMessage("--SyncPublishDocument")
                    If isContainAspx Then
                        ' Document sync runs only when files were collected; with an empty list no
                        ' call is made.
                        If FilesToPublish.Count > 0 Then
                            Dim filesId As New List(Of Integer)
                            For Each fileObj As Obj In FilesToPublish
                                filesId.Add(fileObj.Id)
                            Next
                            UtilCommon.SyncPublishDocument(filesId)
                        End If
                    End If
#End Region
                End If

                WriteMessage("--PublishListObjData1")
                ' A list-object root publishes its own list data. Any other .aspx root publishes
                ' data once for each direct child list object.
                If isContainAspx AndAlso contentListObj.ClassId = ClassName.ListObj Then
                    UtilCommon.PublishListObjData(contentListObj, Identity.ContactId, contentListObj.Id, 0)
                ElseIf isContainAspx Then
                    Dim childListObjs As Objects = _obj.GetDirectChildObjects(ClassName.ListObj)
                    For Each listObj As Obj In childListObjs
                        UtilCommon.PublishListObjData(_obj, Identity.ContactId, listObj.Id, 0)
                    Next
                End If
                WriteMessage("--PublishListObjData2")
                If isContainAspx AndAlso contentListObj.ClassId <> ClassName.ListObj Then
                    ' A further list-data publish keyed by the object's id runs when other content
                    ' lists are related to it.
                    Dim relatedList As List(Of Integer) = UtilCommon.RelatedContentList(_obj.Id)
                    If relatedList.Count > 0 Then
                        UtilCommon.PublishListObjData(_obj, Identity.ContactId, 0, _obj.Id)
                    End If
                End If

                ' The search index is updated from searchIndexIds for each published language
                ' before the sync call that builds it.
                If UtilCommon.IsEnableSearching() Then
                    WriteMessage("--SyncAndBuildSearchIndex")
                    DevLog.Append(logStart, "UpdateSearchIndexData - Start")
                    UpdateSearchIndexData(_obj)
                    DevLog.Append(logStart, "UpdateSearchIndexData - End")
                    UtilCommon.SyncAndBuildSearchIndex()
                End If

                If UtilCommon.IsEnableSyncTracking() Then
                    WriteMessage("--SyncTrackingData")
                    DevLog.Append(logStart, "SyncTrackingData - Start")
                    UtilCommon.SyncTrackingData()
                    DevLog.Append(logStart, "SyncTrackingData - End")
                End If

                ' Handle Sync User Access
                If isPublishViaWebService AndAlso isContainAspx Then
                    ' User-access sync needs both web-service mode and an .aspx root. Only success
                    ' is reported; a null or failed result writes nothing.
                    WriteMessage(String.Format("Start sync Data UserAccess. Pages: {0} - Images: {1} - Files: {2}", PagesToPublish.Count, ImagesToPublish.Count, FilesToPublish.Count))
                    Dim result As PublishedResultDto = UtilCommon.SyncUserAccess(PagesToPublish, ImagesToPublish, FilesToPublish)
                    If result IsNot Nothing AndAlso result.Result Then
                        WriteMessage("Sync Data UserAccess Success")
                    End If
                End If
                'CleanUp physical files
                WriteMessage("--CleanUpPhysicalFiles")
                ' Cleanup runs at the end of every server pass, using the ids recorded so far in
                ' the run.
                CleanUpPhysicalFiles(_obj)
                DevLog.Append(logStart, "End WriteMessage for each page")
            Next

        Catch ex As Exception
            ' Any exception from collection or transfer ends the run here, so later passes and
            ' steps are skipped.
            DevLog.Append(logStart, ex.Message)
            WriteMessageDebug("Error happen at the [PublishTask.vb].OnStart function:" & vbCrLf & ex.Message)
        Finally
            ' Runs whether the run succeeded or failed, so the shared connection does not stay
            ' open after OnStart.
            CloseFtpConnection()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Closes the FTP connection at process end. CloseFtpConnection can be called repeatedly, so
    ''' the extra call after OnStart's Finally is harmless.
    ''' </summary>
    Public Overrides Sub OnEnd()
        WriteMessage("Process OnEnd")
        CloseFtpConnection()
    End Sub

    ''' <summary>
    ''' Closes the FTP connection when the process reports an error.
    ''' </summary>
    Public Overrides Sub OnError()
        WriteMessage("Process OnError")
        CloseFtpConnection()
    End Sub

    ''' <summary>
    ''' Closes and disposes only a connection that is still connected, then clears the field so the
    ''' next transfer opens a new one. A disconnected instance stays assigned, and TransferFile
    ''' later reconnects it with Connect instead of opening it again. Errors are only logged.
    ''' </summary>
    Protected Sub CloseFtpConnection()
        Try
            If FTPCon IsNot Nothing AndAlso FTPCon.IsConnected Then
                FTPCon.Close(True)
                FTPCon.Dispose()
                FTPCon = Nothing
                WriteMessage("Close and set FTP connection to nothing.")
            Else
                WriteMessage("FTP connection was closed already.")
            End If
        Catch ex As Exception
            WriteMessageDebug("CloseFtpConnection error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds images under obj according to the mode, defaulting to "modified" when empty. "none" is
    ''' compared ignoring case, but "all" and "modified" must match exactly, and any other value
    ''' adds nothing. "all" takes every image GetChildObjects returns; "modified" takes only those
    ''' with relation status Changed. Errors are logged and leave whatever was already added.
    ''' </summary>
    Protected Sub loadImagesToPublish(ByVal obj As Obj, ByVal publishMode As String)

        If String.IsNullOrEmpty(publishMode) Then
            publishMode = "modified"
        End If

        Try
            Dim img As Obj

            WriteMessageDebug("[loadImagesToPublish -- Start]")

            If String.Compare(publishMode, "none", True) <> 0 Then
                If publishMode = "all" Then
                    'Alle Images verarbeiten = Ueberschreiben
                    For Each img In obj.GetChildObjects(ClassName.Image, True)
                        ImagesToPublish.Add(img)
                    Next
                ElseIf publishMode = "modified" Then
                    'Nur die hinzugef?gten Images verarbeiten
                    For Each img In obj.GetChildObjects(ClassName.Image, True, RelationStatus.Changed)
                        ImagesToPublish.Add(img)
                    Next
                End If
            End If

            WriteMessageDebug("[loadImagesToPublish -- End]")

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].loadImagesToPublish function:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same selection as loadImagesToPublish, but here "none" must match exactly, and each added
    ''' file is also registered for the search index.
    ''' </summary>
    Protected Sub loadFilesToPublish(ByVal obj As Obj, ByVal publishMode As String)

        If String.IsNullOrEmpty(publishMode) Then
            publishMode = "modified"
        End If

        Try
            Dim file As Obj

            WriteMessageDebug("[loadFilesToPublish -- Start]")

            If publishMode <> "none" Then
                If publishMode = "all" Then
                    'Alle Files verarbeiten = Ueberschreiben
                    For Each file In obj.GetChildObjects(ClassName.File, True)

                        ' Files whose parent is a master entry are skipped in both modes.
                        If Not UtilCommon.IsMasterEntry(file.Parent) Then
                            FilesToPublish.Add(file)
                            AddToSearchIndexList(file)
                        End If

                    Next
                ElseIf publishMode = "modified" Then
                    'Nur die hinzugef?gten Files verarbeiten
                    For Each file In obj.GetChildObjects(ClassName.File, True, RelationStatus.Changed)

                        If Not UtilCommon.IsMasterEntry(file.Parent) Then
                            FilesToPublish.Add(file)
                            AddToSearchIndexList(file)
                        End If

                    Next
                End If
            End If

            WriteMessageDebug("[loadFilesToPublish -- End]")
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].loadFilesToPublish function:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds PagesToPublish from a root object. It adds the root when it qualifies, then its page
    ''' and blog-page children according to the mode. After that it adds .htaccess pages, removes
    ''' deleted shadow containers, and, only when Task.Value1 is empty, adds overview pages. An
    ''' empty mode means "modified".
    ''' </summary>
    Protected Sub loadPagesToPublish(ByVal obj As Obj, ByVal publishMode As String)
        'if publishMode = "all" then 
        'loop thru all children of this page and send to publishing list
        'else 
        'loop thru changed children of this page
        'if one of these pages changed then also add overview page

        If String.IsNullOrEmpty(publishMode) Then
            publishMode = "modified"
        End If

        WriteMessage(obj.Id & "," & publishMode)

        Try
            Dim channelPage As Obj
            Dim isActiveCU As Boolean

            WriteMessageDebug("[loadPagesToPublish -- Start]")

            ' The root qualifies when it is a page or blog page with a template or master page and
            ' a non-zero object status.
            If obj.ClassId <> ClassName.ListObj _
                AndAlso (obj.ClassId = ClassName.Page _
                    Or obj.ClassId = ClassName.BlogPage) _
                And (obj.Properties("template").Value <> "" _
                    Or obj.Properties("MasterPageID").Value <> "") _
                    AndAlso Not obj.Status_Obj.Equals(0) Then

                ' An inactive root ends the method at once, so its children, .htaccess pages,
                ' shadow cleanup and overview pages are all skipped.
                If Utility.IsDetailPageActive(obj.Id) Then
                    AddPagesToPublish(obj)
                Else
                    WriteMessage("Page is not active")
                    Exit Sub
                End If
            End If
            'Make a collection including all inactive detail pages. These should not be published
            MakeInactiveDetailPageList(obj)
            'if an overview Page is in relation status published
            'then all detail pages should set to published also
            isActiveCU = TestPageStatus(obj)
            ' The inactive detail list and the root's status are fixed before the loops, because
            ' both filters use them for every child.
            Dim i As Integer = 0
            ' In "all" every qualifying child is taken, since publishMode = "all" settles the
            ' check before isActiveCU is read. In "modified" only page children with relation
            ' status Changed are read, and they are taken only when TestPageStatus found an
            ' unpublished relation on the root. Any other mode adds no children.
            If publishMode = "all" Then
                'loop thru all children of this page and send to publishing list

                For Each channelPage In obj.GetChildObjects(ClassName.Page, True)
                    i = i + 1
                    ' Each page child has its own Try in "all" mode, so one failing child is
                    ' traced and the loop goes on.
                    Try
                        ' A child needs a template or master page, a filename and a non-zero
                        ' status before it is considered.
                        If (channelPage.Properties("template").Value <> "" _
                            Or channelPage.Properties("MasterPageID").Value <> "") _
                            And channelPage.Properties("Filename").Value <> "" _
                            AndAlso Not channelPage.Status_Obj.Equals(0) Then
                            ' ContainerId
                            If (publishMode = "all") OrElse isActiveCU Then
                                ' A page whose publish workflow has a PDF generation task is not
                                ' added here. Its own publish workflow is started instead.
                                If channelPage.Events("publish").Workflow.HasGeneratePdfTask Then
                                    channelPage.Events("publish").Workflow.Start()
                                    ' exit when pdf task not completed.
                                Else
                                    ' normal publishing
                                    If Not InvalidDetailPages.Contains(channelPage.Id) AndAlso Not Utility.IsDetailPageOfMasterEntry(channelPage.Id) Then
                                        ' Pages on the inactive detail list and detail pages of a
                                        ' master entry are left out.
                                        AddPagesToPublish(channelPage)
                                    End If
                                End If
                            End If
                        End If
                    Catch ex1 As Exception
                        Diagnostics.Trace.WriteLine("load page error" & ex1.Message)
                    End Try

                Next

                ' Blog pages must have a template of their own; a master page alone does not
                ' qualify them.
                For Each channelPage In obj.GetChildObjects(ClassName.BlogPage, True)
                    i = i + 1
                    If channelPage.Properties("template").Value <> "" _
                        And channelPage.Properties("Filename").Value <> "" _
                        AndAlso Not channelPage.Status_Obj.Equals(0) Then
                        If (publishMode = "all") OrElse isActiveCU Then
                            If Not InvalidDetailPages.Contains(channelPage.Id) AndAlso Not Utility.IsDetailPageOfMasterEntry(channelPage.Id) Then
                                AddPagesToPublish(channelPage)
                            End If
                        End If
                    End If
                Next

            ElseIf publishMode = "modified" Then
                'loop thru changed children of this page
                'if one of these pages changed then also add overview page

                For Each channelPage In obj.GetChildObjects(ClassName.Page, True, RelationStatus.Changed)
                    i = i + 1
                    If (channelPage.Properties("template").Value <> "" _
                        Or channelPage.Properties("MasterPageID").Value <> "") _
                        And channelPage.Properties("Filename").Value <> "" _
                        AndAlso Not channelPage.Status_Obj.Equals(0) Then
                        If (publishMode = "all") OrElse isActiveCU Then
                            ' The "modified" branch applies the PDF-task rule too but checks only
                            ' the inactive list, not master-entry detail pages.
                            If channelPage.Events("publish").Workflow.HasGeneratePdfTask Then
                                channelPage.Events("publish").Workflow.Start()
                                ' exit when pdf task not completed.
                            ElseIf Not InvalidDetailPages.Contains(channelPage.Id) Then
                                AddPagesToPublish(channelPage)
                            End If
                        End If
                    End If
                Next

                For Each channelPage In obj.GetChildObjects(ClassName.BlogPage, True)
                    i = i + 1
                    If channelPage.Properties("template").Value <> "" _
                        And channelPage.Properties("Filename").Value <> "" _
                        AndAlso Not channelPage.Status_Obj.Equals(0) Then
                        If (publishMode = "all") OrElse isActiveCU Then
                            If Not InvalidDetailPages.Contains(channelPage.Id) Then
                                AddPagesToPublish(channelPage)
                            End If
                        End If
                    End If
                Next
            End If
            ' Runs after the children are collected, so the .htaccess lookup sees every page id
            ' gathered so far.
            AddHtAccessPageToPublish(obj)
            'Prozess das Shadow Objekt um zu pr?fen, ob neue Containers (detailpages) hinzugef?gt werden
            ProcessShadowObject(obj, publishMode)

            'load overview page if publishMode = all
            If Me.Task.Value1 = "" Then
                ' Overview pages are only added for runs started without Value1.
                loadOverviewPageToPublish(obj)
            End If

            WriteMessageDebug("[loadPagesToPublish -- End]")

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].loadPagesToPublish function:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks UrlRewriteUtils which .htaccess objects belong to the pages being published. For
    ''' example, pages 12 and 15 on web 3 send "12,15", and any returned id not yet in
    ''' PagesToPublish is added as a new Obj. With no pages collected nothing is asked.
    ''' </summary>
    Private Sub AddHtAccessPageToPublish(obj As Obj)
        If PagesToPublish.Count > 0 Then
            Dim webId As Integer = GetWebId(obj)
            Dim listObj = PagesToPublish.Cast(Of Obj).ToList()
            Dim pageIds As List(Of String) = listObj.Select(Function(o) o.Id.ToString()).ToList()
            Dim objIds As String = String.Join(",", pageIds.ToArray())
            Dim htaccessIds As List(Of Integer) = UrlRewriteUtils.CheckAndLoadHtaccessToPublish(webId, objIds, Utility.GetClientIdFromCuSetting())
            If htaccessIds.Count > 0 Then
                For Each htaccessId In htaccessIds
                    Dim isIdExist = listObj.Any(Function(o) o.Id = htaccessId)
                    If Not isIdExist Then
                        PagesToPublish.Add(New Obj(htaccessId))
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses PublishWebObject, split on commas or semicolons, and skips parts that are not
    ''' numbers. An empty or fully unparsable value counts as being in the root webs. For example,
    ''' "3;7" with root webs {7} gives True and "3" gives False.
    ''' </summary>
    Private Function IsPageInRootWebs(page As Obj) As Boolean
        Dim publishWebObject As String = page.Properties("PublishWebObject").Value
        Dim webIds As List(Of String) = publishWebObject.Split(",;".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList()
        Dim intWebIds As New List(Of Integer)()
        Dim webIdInt As Integer
        For Each webId In webIds
            If Integer.TryParse(webId, webIdInt) Then
                intWebIds.Add(webIdInt)
            End If
        Next
        If Not intWebIds.Any() Then Return True

        Dim isInRootWebs As Boolean = intWebIds.Intersect(rootPublishWebIds).Any()
        Return isInRootWebs
    End Function

    ''' <summary>
    ''' Adds the other detail pages that share obj's single content-unit entry. The check only runs
    ''' when obj has exactly one container and that container is a CU entry. "all" takes every other
    ''' detail page of the entry. "modified" takes only those whose first parent relation is
    ''' Changed. In both modes the page must be on a root web unless the workflow object is itself a
    ''' detail page.
    ''' </summary>
    Private Sub AddOtherDetailPagesToPublish(obj As Obj, ByVal publishMode As String)
        ' 24/04/2013
        ' account new logic "other detail page
        ' -add other detail page if DirectParentId/CUEntryObj is in ParentRelation
        If obj.Containers.Count = 1 Then
            ' Containers is 1-based, so Item 1 is the only container.
            Dim cu As Container = obj.Containers(1)
            If UtilCommon.IsCUEntry(cu) Then
                Dim cuEntryId As Integer = cu.Id
                Dim detailPages As List(Of Obj) = Utility.GetParentDetailPages(cuEntryId)
                If publishMode = "all" Then
                    For Each detailPage As Obj In detailPages
                        'Child detail page has already been added
                        ' global isRootDetailPage
                        If detailPage.Id <> obj.Id AndAlso _
                            (isRootDetailPage OrElse IsPageInRootWebs(detailPage)) Then
                            ' Passing isDetailPage = True stops AddPagesToPublish from calling
                            ' this method again for the sibling, so the search reaches one level
                            ' only.
                            AddPagesToPublish(detailPage, True)
                        End If
                    Next
                ElseIf publishMode = "modified" Then
                    For Each detailPage As Obj In detailPages
                        ' The first parent relation must exist and be Changed, so a sibling with
                        ' no parent relations is never added in "modified" mode.
                        If detailPage.Id <> obj.Id _
                            AndAlso detailPage.ParentRelations.Count > 0 _
                            AndAlso detailPage.ParentRelations.Item(1).Status = RelationStatus.Changed _
                            AndAlso (isRootDetailPage OrElse IsPageInRootWebs(detailPage)) Then
                            AddPagesToPublish(detailPage, True)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the object's own WebId, and only when that is 0 or below falls back to the first of its
    ''' webs (1-based). With no webs the non-positive id is returned as is.
    ''' </summary>
    Private Function GetWebId(ByVal obj As Obj) As Integer
        Dim webId As Integer = obj.WebId
        If webId <= 0 AndAlso obj.Webs IsNot Nothing AndAlso obj.Webs.Count > 0 Then
            webId = obj.Webs.Item(1).Id
        End If
        Return webId
    End Function

    ''' <summary>
    ''' Maps the object's web id through GetWebIdOrPublishWebObjectId, the same mapping OnStart
    ''' used, and looks the flag up. A web not found in the map gives False because TryGetValue
    ''' leaves the default.
    ''' </summary>
    Private Function IsActiveUrlRewrite(obj As Obj) As Boolean
        Dim webId As Integer = GetWebId(obj)
        webId = UtilCommon.GetWebIdOrPublishWebObjectId(obj, webId)
        Dim isActive As Boolean
        IsActiveUrlRewriteInWebs.TryGetValue(webId, isActive)
        Return isActive
    End Function

    ''' <summary>
    ''' Adds a page once, by id, and registers it for the search index. For blog runs, and for
    ''' detail-page roots published without Value1 = "0", it also extends TargetWebs with the webs
    ''' the page names. For pages not flagged as detail pages it then pulls in sibling detail pages.
    ''' </summary>
    Private Sub AddPagesToPublish(ByVal obj As Obj, Optional isDetailPage As Boolean = False)

        ' The duplicate check scans the whole list, so adding n pages costs about n squared
        ' comparisons.
        If PagesToPublish.Cast(Of Obj).FirstOrDefault(Function(p) p.Id = obj.Id) Is Nothing Then
            PagesToPublish.Add(obj)
            AddToSearchIndexList(obj)

            If (isBlogPublish OrElse (Task.Value1 <> "0" AndAlso isRootDetailPage)) Then
                If obj.Properties.Item("PublishWebObject").Value <> "" Then
                    ' For example, "3;0;x" adds web 3 when it is not already a target. The 0 is
                    ' skipped and "x" does not parse.
                    Dim WebObjects() As String = obj.Properties.Item("PublishWebObject").Value.Split(",;".ToCharArray(),
                                                                                                        StringSplitOptions.RemoveEmptyEntries)
                    For Each sWebId As String In WebObjects
                        Dim webId As Integer

                        If Integer.TryParse(sWebId, webId) Then
                            If webId <> 0 Then
                                Dim iExists As Boolean = False

                                For Each tmpWebID As Web In TargetWebs
                                    If tmpWebID.Id = webId Then
                                        iExists = True
                                        Exit For
                                    End If
                                Next

                                If Not iExists Then
                                    TargetWebs.Add(webId)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Detail pages added by AddOtherDetailPagesToPublish pass True here, which stops the
            ' sibling search from running again.
            If Not isDetailPage Then
                AddOtherDetailPagesToPublish(obj, Task("PublishSubPages").Value)
            End If
        End If
    End Sub
#Region "Code to avoid DB error 'myth has no children"
    ''' <summary>
    ''' Loads the inactive detail page ids only for Page or RSSFeed roots. For any other root the
    ''' list from an earlier call stays in effect. Errors are only logged.
    ''' </summary>
    Private Sub MakeInactiveDetailPageList(ByVal rootPage As Obj)
        Try
            If rootPage.ClassId = CUClass.Page Or rootPage.ClassId = CUClass.RSSFeed Then
                InvalidDetailPages = Utility.GetInactiveDetailPages(rootPage.Id)

            End If

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].MakeInactiveDetailPageList function:" & vbCrLf & ex.Message)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' For every page being published, removes shadow containers that the database reports as
    ''' deleted. For each such container it deletes the matching relation rows, the container itself
    ''' and every detail page that has the container as parent.
    ''' </summary>
    Private Sub ProcessShadowObject(ByVal rootObj As Obj, ByVal publishMode As String)
        WriteMessageDebug("[ProcessShadowObject -- Start]")

        'Hole die Liste der Pages die publiziert werden
        Dim publishPages As New List(Of Integer)

        ' Duplicate page ids are folded so each page is queried once.
        For Each page As Obj In PagesToPublish
            If Not publishPages.Contains(page.Id) Then
                publishPages.Add(page.Id)
            End If
        Next

        'F?r alle Pages, welche publiziert werden, pr?fe ob vorhandene Detailseiten in den Shadow Object gel?scht wurden   
        For Each pageId As Integer In publishPages
            Dim toDelete As New DataTable
            WriteMessageDebug("GetShadowObjectsToDelete for page: " + pageId.ToString())
            ' Each returned row carries a container_id; other columns are not read.
            toDelete = Utility.GetShadowObjectsToDelete(pageId, False)

            Dim i As Integer = 0
            Dim parentContainerId As Integer = 0

            For Each row As DataRow In toDelete.Rows
                ' Rows whose container_id does not parse as an integer are skipped.
                If Integer.TryParse(row("container_id").ToString(), parentContainerId) Then
                    ' The parent detail page ids are read before any relation rows or the
                    ' container are deleted.
                    Dim parentDetailPageIds As List(Of Integer) = Utility.GetParentDetailPagesIds(parentContainerId)
                    'Container Status auf deleted
                    Dim query As String = "DELETE OBJ_RELATIONS WHERE  [status] = 9 AND parent_obj_id=@parent_obj_id AND mode=8 "  'Logic_mode 8 = ShadowObject
                    Dim queryParams(0) As SqlParameter
                    queryParams(0) = New SqlParameter("@parent_obj_id", parentContainerId)
                    ' The parent id goes in as an SQL parameter rather than being concatenated
                    ' into the command text.
                    SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, query, queryParams)
                    Obj.DeleteContainer(parentContainerId, True)

                    For Each parentDpId As Integer In parentDetailPageIds
                        Dim parentDpObj As New Obj(parentDpId)
                        ' Each parent detail page object is deleted after the container.
                        parentDpObj.Delete()
                    Next
                End If
            Next

        Next

        WriteMessageDebug("[ProcessShadowObject -- End]")
    End Sub

    ''' <summary>
    ''' For a Post it adds its page parent and the pages above its calendar parent. This happens
    ''' only when the Post has both a Page parent and an EventList parent, and only when the
    ''' Publish4CUListDetailEntry setting is not "1". Pages are added directly, so they get no
    ''' search-index entry and add no target webs.
    ''' </summary>
    Private Sub loadOverviewPageToPublish(ByVal obj As Obj)
        'check if the current page has articles as direct children and if calendar (eventlist) is somewhere above

        Dim overviewTemp As Boolean
        Dim calendarTemp As Boolean

        Try
            Dim overviewTempPage As Obj
            Dim calendarTempPage As Obj

            WriteMessageDebug("[loadOverviewPageToPublish -- Start]")

            ' Setting "1" switches overview publishing off entirely.
            If Utility.GetSettingValue("Publish4CUListDetailEntry") = "1" Then
                WriteMessageDebug("[loadOverviewPageToPublish -- End] Not publish overview page.")
                Return
            End If

            If obj.ClassId = ClassName.Post Then
                overviewTemp = False
                calendarTemp = False
                overviewTempPage = Nothing
                calendarTempPage = Nothing

                ' When several parents of one class exist, the last one in ParentObjects is used.
                For Each p As Obj In obj.ParentObjects
                    If p.ClassId = ClassName.Page Then
                        overviewTemp = True
                        overviewTempPage = p
                    ElseIf p.ClassId = ClassName.EventList Then 'Cal Page
                        calendarTemp = True
                        calendarTempPage = p
                    End If
                Next

                If overviewTemp And calendarTemp Then
                    PagesToPublish.Add(overviewTempPage)
                    findOverviewPageToPublish(calendarTempPage)
                End If
            End If

            WriteMessageDebug("[loadOverviewPageToPublish -- End]")

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].loadOverviewPageToPublish function:" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Walks up from obj through non-page parents and adds the first Page found on each path. The
    ''' search stops climbing at a page, so pages above it are not added.
    ''' </summary>
    Private Sub findOverviewPageToPublish(ByVal obj As Obj)
        'load all parent pages
        'if overview page found then add to publishing list

        Try
            WriteMessageDebug("[findOverviewPageToPublish -- Start]")

            For Each p As Obj In obj.ParentObjects
                If p.ClassId = ClassName.Page Then
                    PagesToPublish.Add(p)
                Else
                    findOverviewPageToPublish(p)
                End If
            Next

            WriteMessageDebug("[findOverviewPageToPublish -- End]")

        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].findOverviewPageToPublish function:" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when any relation of obj has a status numerically below Published, and False
    ''' for Nothing or when every relation is Published or later.
    ''' </summary>
    Public Shared Function TestPageStatus(ByVal obj As Obj) As Boolean
        Dim bResult As Boolean = False
        If obj IsNot Nothing Then
            For Each r As Relation In obj.Relations
                If r.Status < RelationStatus.Published Then
                    bResult = True
                End If
            Next
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Renders and transfers PagesToPublish to each target web. For each web it filters pages by
    ''' PublishWebObject, then handles each publishable language. Pages that fail the publish check
    ''' are skipped, and the rest are rendered and sent through TransferFile or queued for deferred
    ''' transfer. It then sets statuses and sends resource JSON files. The temp files are then moved
    ''' into place and the connection is closed before the next web.
    ''' </summary>
    Public Sub PublishPage(ByVal rootPublishObj As Obj)

        Try
            Dim targetPath As String
            Dim targetFile As String
            Dim targetProtocol As String
            Dim addItem As Boolean

            WriteMessageDebug("[PublishPage -- Start]")

            ' Built as ",12,15", one entry for each page and language handled, across all webs,
            ' and passed to PublishDataResourceJsonFile.
            Dim transferObjIds As String = ""
            For Each _web As Web In TargetWebs
                targetProtocol = _web.TransferProtocol
                If isPublishViaWebService Then
                    targetProtocol = "WS"
                End If
                addItem = False

                ' FTP is usable only when InitFTPSetting finds a server for the selected option.
                ' SMB is usable only on the main pass and when FileSystemPath exists. WS is always
                ' usable. Any other protocol skips the pages but still runs the resource JSON,
                ' temp move, JSON delete and close steps.
                Select Case targetProtocol
                    Case "FTP"
                        addItem = InitFTPSetting(_web)
                    Case "SMB"
                        WriteMessage(_web.FileSystemPath)
                        addItem = Directory.Exists(_web.FileSystemPath) And SelectedFTPServer = FTPServerOption.Main
                        WriteMessage("Path found:" & addItem)
                    Case "WS"
                        ' bypass createDirectory config
                        addItem = True
                End Select

                If addItem Then

                    'Check and load Invalid Page
                    Dim invalidPages As List(Of PublishValidationDto) = UtilPublishCheck.GetInvalidPages(_web.Id)
                    ' The invalid pages are loaded once per web and matched by page id and
                    ' language code below.
                    For Each pagetoPublishObj As Obj In PagesToPublish
                        Dim webObjectsId As String = pagetoPublishObj.Properties.Item("PublishWebObject").Value

                        ' Fix bug Blog ChildEntry is blog
                        If isBlogPublish AndAlso Not PublishOnWeb(webObjectsId, _web) Then
                            ' In a blog run a page is published only on webs its PublishWebObject
                            ' names explicitly, even when that value is empty.
                            Continue For
                        End If
                        ' An empty PublishWebObject limits the page to the workflow object's webs;
                        ' otherwise the current web must appear in the list.
                        If String.IsNullOrEmpty(webObjectsId) Then
                            If Not rootPublishWebIds.Contains(_web.Id) Then
                                Continue For
                            End If
                        Else
                            If Not PublishOnWeb(webObjectsId, _web) Then
                                Continue For
                            End If
                        End If
                        ' The default-language filename is read before the language loops, and
                        ' that one URL is passed to SaveEntryUrl for every language.
                        Dim existingBlogUrl As String = ""
                        If String.IsNullOrEmpty(existingBlogUrl) Then
                            pagetoPublishObj.LanguageCode = UtilCommon.GetDefaultLanguage()
                            existingBlogUrl = pagetoPublishObj.Properties("filename").Value
                        End If

                        ' 03/08/2012
                        ' Publish ChildEntry is blog on multiwebs
                        For Each l As Language In pagetoPublishObj.Languages
                            ' The first pass stores entry URLs and url-rewrite data for every
                            ' published language. It skips languages not flagged Publish and
                            ' PublishAsChild, and versions whose object status is 0.
                            If Not l.Publish Or Not l.PublishAsChild Then
                                Continue For
                            End If
                            pagetoPublishObj.LanguageCode = l.Id
                            pagetoPublishObj.Load(pagetoPublishObj.Id)
                            If pagetoPublishObj.Status_Obj.Equals(0) Then Continue For
                            pagetoPublishObj.Web = _web
                            BlogUtil.SaveEntryUrl(pagetoPublishObj, existingBlogUrl)

                            UrlRewriteUtils.PublishUrlRewrite(_web, pagetoPublishObj, l.Id)
                        Next
                        ' focus published language
                        For Each l As Language In pagetoPublishObj.Languages
                            ' The second pass renders and transfers each language version, with
                            ' the same language and status filters as the first.
                            If Not l.Publish Or Not l.PublishAsChild Then
                                Continue For
                            End If
                            Try
                                pagetoPublishObj.LanguageCode = l.Id
                                pagetoPublishObj.Load(pagetoPublishObj.Id)
                                If pagetoPublishObj.Status_Obj.Equals(0) Then Continue For
                                pagetoPublishObj.Web = _web

                                ' The id is appended for each language handled, so one page can
                                ' appear several times in the list.
                                transferObjIds = String.Format("{0},{1}",
                                    transferObjIds, pagetoPublishObj.Id)

                                ' Check and stop publishing
                                If pagetoPublishObj.IsPublishCheck Then
                                    ' A page with publish checking on is matched against the
                                    ' invalid list by page id and language.
                                    Dim firstInvalidField = invalidPages.FirstOrDefault(Function(p) p.PageId = pagetoPublishObj.Id AndAlso p.LanguageId = pagetoPublishObj.LanguageCode)
                                    If firstInvalidField IsNot Nothing Then
                                        Dim deletedCount As Integer
                                        ' When rows were marked for deletion, the logged
                                        ' published-page ids for that language are recorded so
                                        ' CleanUpPhysicalFiles removes their files.
                                        deletedCount = UtilCommon.UpdatePublishedPagesToDelete(firstInvalidField.PageId, firstInvalidField.LanguageId)
                                        If deletedCount > 0 Then
                                            For Each logged As ResourceInfoDto In UtilCommon.GetLogPublishedPagesByObjId(firstInvalidField.PageId, Nothing, Nothing, Nothing)
                                                If logged.LanguageId = firstInvalidField.LanguageId Then AddInvalidPublishedPagesId(logged.PublishedPageId)
                                            Next
                                        End If
                                        WriteMessage(String.Format("Invalid PageId = {0} on LangId = {1} and Fields: {2}", pagetoPublishObj.Id, pagetoPublishObj.LanguageCode, firstInvalidField.InvalidFieldName))
                                        ' The invalid version is neither rendered nor transferred,
                                        ' and its status is not set to Changed.
                                        Continue For
                                    End If
                                End If

                                BlogUtil.UpdateBlogStatusAfterPublish(pagetoPublishObj)
                                PublishDataExchangeJsonFile(_web, pagetoPublishObj.Id.ToString())
                                ' GetFileName gives the page's filename; an empty name skips this
                                ' language.
                                targetFile = GetFileName(pagetoPublishObj)
                                If targetFile = "" Then Continue For

                                ' Relations become Changed before rendering; they move to
                                ' Published after all languages, unless the change is deferred.
                                ChangeStatus(pagetoPublishObj, RelationStatus.Changed)
                                ' SMB renders straight into TargetPathWithTemp on the share, so
                                ' nothing is queued. Names ending in ".pdf" (lower case only) are
                                ' skipped. After saving, the process of the first task in the
                                ' page's Publish workflow is executed.
                                If targetProtocol = "SMB" Then
                                    If Microsoft.VisualBasic.Right(targetFile, 4) = ".pdf" Then
                                        Continue For
                                    End If

                                    WriteMessage(pagetoPublishObj.PathInfo.TemplateUrl)
                                    WriteMessage(pagetoPublishObj.PathInfo.TargetPathWithTemp & targetFile)
                                    ParseNSave(pagetoPublishObj.PathInfo.TemplateUrl, pagetoPublishObj.PathInfo.TargetPathWithTemp & targetFile)
                                    pagetoPublishObj.Events("Publish").Workflow.Tasks(1).Process.Execute()
                                Else

                                    ' FTP and WS render into the local path first, and
                                    ' TransferFile then moves that file to TargetPathWithTemp.
                                    targetPath = GetLocalPath(pagetoPublishObj)
                                    Dim targetPathWithTemp As String = GetTargetPathWithTemp(pagetoPublishObj)
                                    Dim resultSave As Boolean = False

                                    If Microsoft.VisualBasic.Right(targetFile, 4) = ".pdf" Then
                                        Continue For
                                    End If

                                    WriteMessage(targetPath)
                                    WriteMessage(pagetoPublishObj.PathInfo.TemplateUrl)
                                    ' If rendering fails nothing is queued or transferred for this
                                    ' language.
                                    resultSave = ParseNSave(pagetoPublishObj.PathInfo.TemplateUrl, targetPath)


                                    If resultSave Then
                                        ' When two versions map to the same target path, the first
                                        ' registration is kept.
                                        If Not PagesToUpload.ContainsKey(targetPathWithTemp & targetFile) Then
                                            PagesToUpload.Add(targetPathWithTemp & targetFile, New String() {targetPath,
                                                                                                         targetPathWithTemp,
                                                                                                         targetFile,
                                                                                                         targetProtocol,
                                                                                                         ftpserver,
                                                                                                         ftpuser,
                                                                                                         ftppwd,
                                                                                                         ftpmode,
                                                                                                         pagetoPublishObj.Id.ToString(),
                                                                                                         pagetoPublishObj.ClassId.ToString(),
                                                                                                         pagetoPublishObj.LanguageCode.ToString(),
                                                                                                         GetObjPath(pagetoPublishObj)
                                                                                                         })

                                        End If

                                        ' Outside mode "2" the page is sent right away, and the
                                        ' queue is cleared after each page.
                                        If Not FTP_PublishToTempFolder.Equals("2") Then
                                            WriteMessage("Transfer File to " & targetPathWithTemp & targetFile)

                                            Dim count As Integer = 0
                                            ' The loop stops once TransferFile has removed the
                                            ' key, which its FTP branch does, or after three
                                            ' attempts.
                                            While PagesToUpload.Count > 0 AndAlso count < 3
                                                count = count + 1
                                                ' isCloseConn = False keeps the connection open
                                                ' across pages; the web loop closes it at the end.
                                                TransferFile(targetPath, targetPathWithTemp, targetFile, targetProtocol, False, , , pagetoPublishObj)
                                                ' In mode "3" each transferred page is renamed from
                                                ' the temp folder into the live folder at once.
                                                If FTP_PublishToTempFolder.Equals("3") Then
                                                    'Publish to temp folder

                                                    'Move all files that transfer done from temp folder to target folder
                                                    MoveTempToTargetFolder(_web)
                                                End If
                                            End While
                                            PagesToUpload.Clear()
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                WriteMessage("1: Error: " & ex.Message)
                                WriteMessage(ex.StackTrace)
                            End Try
                        Next

                        ' publish webLink
                        ContentPropertiesUtility.SetPlannedDateWhenContentPropertyExpired(pagetoPublishObj.Id)
                        ' Content-property dates and archiving are handled once per page, after
                        ' all its languages.
                        ContentPropertiesUtility.ArchiveContentPropertyPage(pagetoPublishObj.Id)
                        'Fix error Path not found' when publish schedule test.
                        'Change status here,
                        '   + from condition allow to transfer file to temp folder (2) or both.
                        '   + public=3 Content data status
                        If (Not FTP_PublishToTempFolder.Equals("2")) Then
                            'Hide change page status publish in alternative sever.
                            If (Not IsDelayStatusChange(_web.Id)) Then
                                ' Statuses become Published here except in mode "2", where they
                                ' change after the deferred transfer. When Value2 lists several
                                ' webs, they change only on the last web listed.
                                ChangeStatus(pagetoPublishObj, RelationStatus.Published)
                                ChangeChildrenContainerStatus(pagetoPublishObj, RelationStatus.Published)
                            End If

                        End If

                        If TargetWebs.Count = 1 Then
                            ' With a single target web the loop variable is cleared after the page
                            ' is handled.
                            pagetoPublishObj = Nothing ' habe ich den Obj weiter benoetigt, muss diese Zeile geloescht werden
                        End If

                    Next

                End If

                ' Mode "2" sends every queued page only after all pages of this web are rendered.
                If FTP_PublishToTempFolder.Equals("2") Then
                    Dim _page As New Page
                    For Each pageItem As KeyValuePair(Of String, String()) In PagesToUpload

                        ' isFirstTry = False means a failed upload is not retried inside
                        ' TransferFile. isNoTemp = False records the path for the temp-folder
                        ' move.
                        Dim isSuccess = TransferFile(pageItem.Value(0), pageItem.Value(1), pageItem.Value(2), pageItem.Value(3), False, True, False)

                        If isSuccess Then
                            Try
                                ' Indexes 0, 1, 2, 11, 8, 9 and 10 are source, target folder, file
                                ' name, object path, object id, class id and language code, as
                                ' laid out when the entry was added.
                                SaveLog(pageItem.Value(0), pageItem.Value(1), pageItem.Value(2), pageItem.Value(11), "", pageItem.Value(8), _web.Id, pageItem.Value(9), pageItem.Value(10))
                            Catch ex As Exception
                                WriteMessageDebug("Insert log failure: " & pageItem.Value(2))
                            End Try
                        End If

                        WriteMessage("Transfer File to " & pageItem.Key)
                        ' The page is found again from its URL, made by replacing the web path
                        ' plus temp folder name in the key with "/".
                        _page.LoadByUrl(pageItem.Key.Replace(_web.Properties.Item("path").Value & _web.PathInfo.FTPTempFolderName, "/"))
                        'Hide change page status publish in alternative sever.
                        If (Not IsDelayStatusChange(_web.Id)) Then
                            ChangeStatus(_page, RelationStatus.Published)
                            ChangeChildrenContainerStatus(_page, RelationStatus.Published)
                        End If
                    Next
                    ' Cleared so the next web starts with an empty queue.
                    PagesToUpload.Clear()
                End If
                ' Publish Resource Json Files
                PublishDataResourceJsonFile(_web, transferObjIds)

                'Move all files that transfer done from temp folder to target folder
                MoveTempToTargetFolder(_web)
                ' Deleted data-exchange JSON files are sent after the temp move for this web.
                DeleteDataExchangeJsonFile(_web)
                ' Closing per web clears FTPCon when it is connected, so the next web's
                ' credentials open a new connection.
                CloseFtpConnection()
            Next
            WriteMessageDebug("[PublishPage -- End]")
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].PublishPage function:" & vbCrLf & ex.Message)
        Finally
            CloseFtpConnection()
        End Try

    End Sub

    ''' <summary>
    ''' True when the comma- or semicolon-separated list contains the web's id; parts that do not
    ''' parse are ignored. For example, "3;7" gives True for web 7, and an empty value gives False.
    ''' </summary>
    Private Function PublishOnWeb(ByVal publishWebObject As String, web As Web) As Boolean
        Dim webIds() As String = publishWebObject.Split(",;".ToCharArray(),
                                                        StringSplitOptions.RemoveEmptyEntries)
        For Each sWebId As String In webIds
            Dim webId As Integer
            If Integer.TryParse(sWebId, webId) Then
                If webId = web.Id Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ' FileUpload for Images and files
    Public Sub FileUpload(ByVal files As Objects)
        ' Uploads the given images or files to every usable target web, once for each language.
        ' Scaled images upload each processed variant, database-stored files go up as bytes, and
        ' other files go up from their local path. After each object its relation status is set to
        ' Published unless the change is deferred, and then temp files are moved and the
        ' connection closed for each web.
        Dim targetFile As String
        Dim targetProtocol As String
        Dim addItem As Boolean
        Dim protokoll As String = ""

        Dim Lang As Language
        Dim file As Obj

        Dim rest As Integer
        ' The null check sits outside the Try, so a Nothing argument reaches the caller instead of
        ' being logged.
        If files Is Nothing Then Throw New ArgumentNullException("files")
        Try
            For Each _web As Web In TargetWebs
                addItem = False
                targetProtocol = _web.TransferProtocol
                If isPublishViaWebService Then
                    targetProtocol = "WS"
                End If

                Select Case targetProtocol
                    Case "FTP"
                        addItem = InitFTPSetting(_web)
                    Case "SMB"
                        ' For SMB this checks the web's FtpPath, while PublishPage checks
                        ' FileSystemPath.
                        addItem = Directory.Exists(_web.FtpPath) And SelectedFTPServer = FTPServerOption.Main
                    Case "WS"
                        ' bypass createDirectory config
                        addItem = True
                End Select

                ' publishFiles only keeps the transfer message from being logged once per language
                ' for the same path.
                Dim publishFiles As New List(Of String)
                Dim targetPathWithTemp As String = ""

                If addItem Then
                    For Each file In files
                        For Each Lang In file.Languages

                            file.LanguageCode = Lang.Id
                            file.Web = _web

                            targetFile = file.Properties("Filename").Value
                            If targetFile <> "" Then
                                ' When consecutive languages resolve to the same target path, the
                                ' object is uploaded once; a new path triggers a new upload.
                                If file.PathInfo.TargetPathWithTemp & targetFile <> protokoll Then
                                    ChangeStatus(file, RelationStatus.Changed)

                                    protokoll = file.PathInfo.TargetPathWithTemp & targetFile
                                    targetPathWithTemp = file.PathInfo.TargetPathWithTemp & targetFile 'For check already transfer
                                    If Not publishFiles.Contains(targetPathWithTemp) Then
                                        publishFiles.Add(targetPathWithTemp)
                                        WriteMessage("Transfer File " & targetPathWithTemp) 'Move log to here to prevent log many time when has Language
                                    End If


                                    Try
                                        ' Images are scaled only when the scaleimages setting is
                                        ' not empty; otherwise they take the plain file path
                                        ' below.
                                        If file.ClassId = ClassName.Image And Utility.GetSettingValue("scaleimages") <> "" Then
                                            Dim img As Image

                                            img = New Image
                                            img.Load(file.Id)
                                            img.LanguageCode = file.LanguageCode
                                            img.Web = _web
                                            ' ProcessImage produces the processed file and the
                                            ' optional variants whose paths are read below.
                                            img.ProcessImage()

                                            FilesToUpload.Add(img.PathInfo.TargetPathWithTemp & img.ProcessedFileName, New String() {img.ProcessedPath,
                                                                                                                            img.PathInfo.TargetPathWithTemp,
                                                                                                                            img.ProcessedFileName,
                                                                                                                            targetProtocol,
                                                                                                                            ftpserver,
                                                                                                                            ftpuser,
                                                                                                                            ftppwd,
                                                                                                                            ftpmode
                                                                                                                            }
                                                     )
                                            ' Each variant gets up to three attempts; the queue is
                                            ' cleared afterwards so the next variant starts empty.
                                            rest = 0
                                            While FilesToUpload.Count > 0 AndAlso rest < 3
                                                rest = rest + 1
                                                TransferFile(img.ProcessedPath, img.PathInfo.TargetPathWithTemp, img.ProcessedFileName, targetProtocol, False, , , img)
                                            End While
                                            rest = 0
                                            FilesToUpload.Clear()

                                            ' The alternative variants are queued under the
                                            ' processed file name's key, and TransferFile removes
                                            ' the key built from the variant's own name.
                                            If img.AlternativeVersion Then
                                                FilesToUpload.Add(img.PathInfo.TargetPathWithTemp & img.ProcessedFileName, New String() {img.AlternativeProcessedPath,
                                                                                                                                img.PathInfo.TargetPathWithTemp,
                                                                                                                                img.AlternativeProcessedFileName,
                                                                                                                                targetProtocol,
                                                                                                                                ftpserver,
                                                                                                                                ftpuser,
                                                                                                                                ftppwd,
                                                                                                                                ftpmode
                                                                                                                                }
                                                        )
                                                While FilesToUpload.Count > 0 AndAlso rest < 3
                                                    rest = rest + 1
                                                    TransferFile(img.AlternativeProcessedPath, img.PathInfo.TargetPathWithTemp, img.AlternativeProcessedFileName, targetProtocol, False, , , img)
                                                End While
                                                rest = 0
                                                FilesToUpload.Clear()
                                            End If

                                            If img.WatermarkVersion Then
                                                FilesToUpload.Add(img.PathInfo.TargetPathWithTemp & img.AlternativeWatermarkFileName, New String() {img.AlternativeWatermarkedPath,
                                                                                                                                img.PathInfo.TargetPathWithTemp,
                                                                                                                                img.AlternativeWatermarkFileName,
                                                                                                                                targetProtocol,
                                                                                                                                ftpserver,
                                                                                                                                ftpuser,
                                                                                                                                ftppwd,
                                                                                                                                ftpmode
                                                                                                                                }
                                                        )
                                                While FilesToUpload.Count > 0 AndAlso rest < 3
                                                    rest = rest + 1
                                                    TransferFile(img.AlternativeWatermarkedPath, img.PathInfo.TargetPathWithTemp, img.AlternativeWatermarkFileName, targetProtocol, False, , , img)
                                                End While
                                                rest = 0
                                                FilesToUpload.Clear()
                                            End If

                                            If img.AlternativeVersion3 Then
                                                FilesToUpload.Add(img.PathInfo.TargetPathWithTemp & img.ProcessedFileName, New String() {img.AlternativeProcessedPath3,
                                                                                                                                img.PathInfo.TargetPathWithTemp,
                                                                                                                                img.AlternativeProcessedFileName3,
                                                                                                                                targetProtocol,
                                                                                                                                ftpserver,
                                                                                                                                ftpuser,
                                                                                                                                ftppwd,
                                                                                                                                ftpmode
                                                                                                                                }
                                                        )
                                                While FilesToUpload.Count > 0 AndAlso rest < 3
                                                    rest = rest + 1
                                                    TransferFile(img.AlternativeProcessedPath3, img.PathInfo.TargetPathWithTemp, img.AlternativeProcessedFileName3, targetProtocol, False, , , img)
                                                End While
                                                rest = 0
                                                FilesToUpload.Clear()
                                            End If

                                            If img.AlternativeVersion4 Then
                                                FilesToUpload.Add(img.PathInfo.TargetPathWithTemp & img.ProcessedFileName, New String() {img.AlternativeProcessedPath4,
                                                                                                                                img.PathInfo.TargetPathWithTemp,
                                                                                                                                img.AlternativeProcessedFileName4,
                                                                                                                                targetProtocol,
                                                                                                                                ftpserver,
                                                                                                                                ftpuser,
                                                                                                                                ftppwd,
                                                                                                                                ftpmode
                                                                                                                                }
                                                        )
                                                While FilesToUpload.Count > 0 AndAlso rest < 3
                                                    rest = rest + 1
                                                    TransferFile(img.AlternativeProcessedPath4, img.PathInfo.TargetPathWithTemp, img.AlternativeProcessedFileName4, targetProtocol, False, , , img)
                                                End While
                                                rest = 0
                                                FilesToUpload.Clear()
                                            End If
                                            ' protokoll now holds the processed name's path, so
                                            ' the next language is compared against it.
                                            protokoll = file.PathInfo.TargetPathWithTemp & img.ProcessedFileName
                                            If file.Properties("L-Filename").Value <> "" Then
                                                WriteMessage("Transfer Large Image  " & file.PathInfo.TargetPathWithTemp & file.Properties("L-Filename").Value)
                                                ' The large image comes from the local path with the
                                                ' filename replaced. For example, "...\img\a.jpg"
                                                ' with L-Filename "a_big.jpg" becomes
                                                ' "...\img\a_big.jpg", sent once with no retry loop.
                                                TransferFile(file.PathInfo.LocalPath.Replace(targetFile, file.Properties("L-Filename").Value), file.PathInfo.TargetPathWithTemp, file.Properties("L-Filename").Value, targetProtocol, False, , , file)
                                            End If
                                        Else
                                            Dim ftpFile As File
                                            Dim dbFile As DBFile
                                            Dim count As Integer = 0

                                            ftpFile = New File
                                            ftpFile.LanguageCode = Lang.Id

                                            ftpFile.Load(file.Id)
                                            ' Database-stored files are looked up by filename and
                                            ' template path and sent through the byte-array
                                            ' overload, which always uses the FTP connection.
                                            If ftpFile.FileStore = FileStoreStatus.Database Then
                                                dbFile = New DBFile
                                                dbFile.Filename = targetFile
                                                dbFile.Path = file.Properties("templatepath").Value
                                                dbFile.Search()

                                                TransferFile(dbFile.File, file.PathInfo.TargetPathWithTemp, targetFile, targetProtocol)

                                            Else
                                                'Add all file in folder with PDFBrowser for fix issue missing file when fetching by PDFBrowser
                                                If UtilCommon.IsSettingTrue("PDFBrowser") Then
                                                    ' With PDFBrowser on, a ".pdf" (any letter case)
                                                    ' flagged UsePDFBrowser "1" or "true" also sends its
                                                    ' page-image folders before the PDF itself.
                                                    WriteMessage("PDFBrowser is true")
                                                    If Microsoft.VisualBasic.Right(targetFile, 4).ToLowerInvariant() = ".pdf" And (file.Properties("UsePDFBrowser").Value = "1" Or file.Properties("UsePDFBrowser").Value = "true") Then
                                                        TransferPDFFolders(file, targetProtocol)
                                                    Else
                                                        WriteMessage("no viewer file to upload: " & targetFile)
                                                    End If
                                                End If
                                                'Add file local path
                                                FilesToUpload.Add(file.PathInfo.TargetPathWithTemp & targetFile, New String() {file.PathInfo.LocalPath,
                                                                                                                            file.PathInfo.TargetPathWithTemp,
                                                                                                                            targetFile,
                                                                                                                            targetProtocol,
                                                                                                                            ftpserver,
                                                                                                                            ftpuser,
                                                                                                                            ftppwd,
                                                                                                                            ftpmode
                                                                                                                            }
                                                        )
                                                ' Same three-attempt loop as for pages, ended early
                                                ' when TransferFile removes the key.
                                                While FilesToUpload.Count > 0 AndAlso count < 3
                                                    count = count + 1
                                                    TransferFile(file.PathInfo.LocalPath, file.PathInfo.TargetPathWithTemp, targetFile, targetProtocol, False, , , file)
                                                End While
                                                count = 0
                                                FilesToUpload.Clear()
                                            End If
                                        End If
                                    Catch ex As Exception
                                        WriteMessage("2: Error: " & ex.Message)
                                        WriteMessage(ex.StackTrace)
                                    End Try

                                End If

                            End If
                        Next

                        'Hide change file status publish in the source alternative sever.
                        If Not IsDelayStatusChange(_web.Id) Then
                            ' The status change runs for every object whose Filename is set, and
                            ' is deferred like page statuses when Value2 lists several webs.
                            ChangeStatus(file, RelationStatus.Published)
                        End If


                        If TargetWebs.Count = 1 Then
                            file = Nothing ' habe ich den Obj weiter benoetigt, muss diese Zeile geloescht werden
                        End If
                    Next


                End If
                ' The temp move and close run for each web, even when the web was not usable.
                MoveTempToTargetFolder(_web)
                CloseFtpConnection()
            Next
        Catch ex As Exception
            DevLog.Write("PublishTask", "", "EXCEPTION", "Error happen at the [PublishTask.vb].FileUpload function:" & vbCrLf & ex.Message)
            WriteMessageDebug("Error happen at the [PublishTask.vb].FileUpload function:" & vbCrLf & ex.Message)
        End Try
    End Sub

    '' Upload File with Limit Attemp
    Public Function TransferFile(ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, ByVal protocol As String, ByVal isCloseConn As Boolean, Optional ByVal isFirstTry As Boolean = True, Optional ByVal isNoTemp As Boolean = False, Optional ByVal _obj As Obj = Nothing) As Boolean
        ' Sends one file and returns whether it counts as transferred. "WS" only queues the file
        ' for the zip and returns True. "SMB" creates the folder, copies with overwrite and logs.
        ' Anything else uploads over the shared FTP connection, retrying once after a 5-second
        ' wait on error. A successful transfer with an object records that object's id for
        ' cleanup.
        Dim Result As Boolean = False
        If protocol = "WS" Then
            If _obj Is Nothing Then
                ' Without an object the entry carries id 0 and no file name, class, language or
                ' paths.
                filesToZip.Add(New WsPublishFileDTO() With {.Destination = targetPath, .Source = sourcePath, .ObjId = 0, .Type = "file"})
            Else
                filesToZip.Add(New WsPublishFileDTO() With {.Destination = targetPath, .Source = sourcePath, .ObjId = _obj.Id,
                                                        .Type = "file", .FileName = fileName, .ClassId = _obj.ClassId, .LanguageId = _obj.LanguageCode,
                                                        .FilePath = _obj.Properties("Path").Value, .TemplatePath = _obj.Properties("TemplatePath").Value})
            End If
            Result = True
        ElseIf protocol = "SMB" Then
            ' Open Directory if not available
            If Not Directory.Exists(targetPath) Then
                Directory.CreateDirectory(targetPath)
            End If
            Try
                ' An existing target file is overwritten. A failed copy is only logged and returns
                ' False.
                IO.File.Copy(sourcePath, targetPath & fileName, True)
                SaveLog(sourcePath, targetPath, fileName, _obj, ftpWebId)
                Result = True
            Catch ex As Exception
                WriteMessage("Error4: " & ex.Message)
            End Try

        Else
            Try
                WriteMessageDebug("[TransferFile -- FTP Start] " & fileName)
                ' The connection is created from the ftp* fields that InitFTPSetting last set, and
                ' an existing but dropped connection is reconnected.
                If FTPCon Is Nothing Then
                    OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
                End If
                If FTPCon IsNot Nothing AndAlso Not FTPCon.IsConnected Then
                    WriteMessage("Open Connection to " & ftpserver & " " & ftpuser)
                    FTPCon.Connect()
                End If
                ' If the folder cannot be entered, the path is created segment by segment. A
                ' control-channel failure while creating it resets the connection and tries again.
                If targetPath <> "" Then
                    Try
                        FTPCon.ChangeWorkingDirectory(targetPath)
                    Catch 'targetPath nicht bekannt
                        Try
                            CreateHierarchy(targetPath, ftpuser)
                        Catch ex As ControlChannelIOException
                            ResetFTPConnection(targetPath)
                        Catch ex As Exception
                            WriteMessageDebug("****** Error at TransferFile/CreateHierarchy ********")
                            WriteMessageDebug("targetPath:" & targetPath)
                            WriteMessageDebug("Message:" & ex.ToString())
                            WriteMessageDebug("***********************************************")
                        End Try
                    End Try
                End If

                ' A missing source file returns False without raising, so no retry is made for it.
                If IO.File.Exists(sourcePath) Then
                    FTPCon.UploadFile(sourcePath, fileName, False)
                    SaveLog(sourcePath, targetPath, fileName, _obj, ftpWebId)
                    Result = True
                Else
                    WriteMessageDebug("[TransferFile -- FTP] File not existed " & sourcePath)
                End If

                ' In mode "2" PublishPage is enumerating PagesToUpload while calling this, and
                ' removing an entry during that enumeration would raise.
                If Not FTP_PublishToTempFolder.Equals("2") Then
                    PagesToUpload.Remove(targetPath & fileName)
                End If
                ' Removing the key ends the caller's three-attempt loop, whether or not the source
                ' existed.
                FilesToUpload.Remove(targetPath & fileName)

                ' Resets the shared counter that the byte-array overload uses for its retries.
                count = 0
                WriteMessageDebug("[TransferFile -- FTP End] " & fileName)

                ' Paths are stored lower-cased and once each. isNoTemp leaves a path out, so it
                ' stays where it was written.
                Dim path As String = (targetPath & fileName).ToLower().Trim()
                If Not isNoTemp And Not TempTargetFilePathList.Contains(path) Then
                    TempTargetFilePathList.Add(path)
                End If

            Catch ex As Exception
                WriteMessageDebug(String.Format("Error2: {0}--{1}--{2}", ex.Message, count, fileName))
                WriteMessageDebug("************************** Debuger Info ********************************")
                WriteMessageDebug("targetPath:" & targetPath)
                WriteMessageDebug(ex.ToString())
                WriteMessageDebug("************************************************************************")
                WriteMessageDebug(String.Format("[TransferFile -- FTP Error] {0}--{1}--{2}", ex.Message, count, fileName))
                Try
                    ' After a failure the code waits five seconds and closes the connection, then
                    ' retries once with isFirstTry = False, which stops further retries.
                    WriteMessageDebug("Waiting in 5 secs, then resume transfer")
                    Threading.Thread.Sleep(5000)
                Catch e As Exception
                    WriteMessageDebug("Cannot wait by Thread.Sleep()")
                End Try
                CloseFtpConnection()
                If isFirstTry Then
                    WriteMessageDebug("************************************************************************")
                    WriteMessageDebug("Then resume transfer process")
                    Result = TransferFile(sourcePath, targetPath, fileName, protocol, isCloseConn, False, isNoTemp, _obj)
                End If
            Finally
                ' The connection is closed here only when the caller asked for it; the
                ' four-argument overload does.
                If FTPCon IsNot Nothing AndAlso FTPCon.IsConnected AndAlso isCloseConn Then
                    CloseFtpConnection()
                End If
            End Try
        End If

        ' Only successful transfers that carry an object count as transferred.
        If Result AndAlso _obj IsNot Nothing Then
            AddTransferedObjId(_obj.Id)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Records an id for cleanup; ids of 0 or below and duplicates are ignored.
    ''' </summary>
    Public Sub AddTransferedObjId(objId As Integer)
        If objId > 0 AndAlso Not _transferedObjIds.Contains(objId) Then
            _transferedObjIds.Add(objId)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as AddTransferedObjId, for published-page ids of invalid pages.
    ''' </summary>
    Public Sub AddInvalidPublishedPagesId(objId As Integer)
        If objId > 0 AndAlso Not _invalidPublishedPagesIds.Contains(objId) Then
            _invalidPublishedPagesIds.Add(objId)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the physical files of every object transferred in this run and of every page that
    ''' failed the publish check. It groups the resources into page, file and image ids on one
    ''' DeleteResourceDto for _obj's web. Nothing runs when _obj is Nothing or both id lists are
    ''' empty, and errors are only logged.
    ''' </summary>
    Public Sub CleanUpPhysicalFiles(_obj As Obj)
        Try
            If _obj IsNot Nothing AndAlso (_transferedObjIds.Count > 0 OrElse _invalidPublishedPagesIds.Count > 0) Then
                ' Resource rows are looked up from the transferred object ids and from the
                ' published-page ids of invalid pages, then merged into one list.
                Dim accessedPages As List(Of ResourceInfoDto) = UtilCommon.GetDeletePhysicalFiles(_transferedObjIds)
                Dim invalidPages As List(Of ResourceInfoDto) = UtilCommon.GetPublishedPagesByIds(_invalidPublishedPagesIds)
                Dim resourceDtos As List(Of ResourceInfoDto) = accessedPages.Concat(invalidPages).ToList()

                If resourceDtos IsNot Nothing AndAlso resourceDtos.Any() Then
                    Dim deleteLogic As New DeleteResourceDto()
                    deleteLogic.IsCheckCuObjDeleted = False
                    deleteLogic.Web = _obj.Web

                    For Each _item As ResourceInfoDto In resourceDtos
                        ' Each object id is added once per class. Resources of any other class are
                        ' left out.
                        If _item.ClassId = RelationChildClass.Page Then
                            If Not deleteLogic.PageIds.Contains(_item.ObjId) Then
                                deleteLogic.PageIds.Add(_item.ObjId)
                            End If
                        ElseIf _item.ClassId = RelationChildClass.File Then
                            If Not deleteLogic.FileIds.Contains(_item.ObjId) Then
                                deleteLogic.FileIds.Add(_item.ObjId)
                            End If
                        ElseIf _item.ClassId = RelationChildClass.Image Then
                            If Not deleteLogic.ImageIds.Contains(_item.ObjId) Then
                                deleteLogic.ImageIds.Add(_item.ObjId)
                            End If
                        End If
                    Next

                    WriteMessageDebug("Begin clean up files")

                    ' The joined published-page ids are only written to the debug log.
                    Dim listPublishedIds As String = String.Join(",", resourceDtos.Distinct().Select(Function(f) f.PublishedPageId.ToString()).ToArray())
                    WriteMessageDebug(String.Format("Clean up PublishedPageIds: {0}", listPublishedIds))

                    UtilCommon.DeleteResourceFiles(deleteLogic, True, True)
                    WriteMessageDebug("End clean up files")
                End If

            End If
        Catch ex As Exception
            WriteMessageDebug(ex.Message)
        End Try

    End Sub

    '' Will transfer file for FTP
    Public Sub TransferFile(ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, ByVal protocol As String)
        ' Closes the connection after the file and allows one retry, for callers that send single
        ' files.
        TransferFile(sourcePath, targetPath, fileName, protocol, True, True)
    End Sub

    ''' <summary>
    ''' Like the four-argument overload, but the file is written straight to targetPath and is not
    ''' moved by MoveTempToTargetFolder.
    ''' </summary>
    Public Sub TransferFile_NoTemp(ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, ByVal protocol As String)
        TransferFile(sourcePath, targetPath, fileName, protocol, True, True, True)
    End Sub

    ''Will transfer file for file which upload to database
    Public Sub TransferFile(ByVal file As Byte(), ByVal targetPath As String, ByVal fileName As String, ByVal protocol As String)
        ' Uploads a byte array over FTP, whatever protocol says. When the error message contains
        ' "unable to " (any letter case), it calls itself again while the shared count stays below
        ' 5, so at most five retries follow the first attempt. Any other error resets count and
        ' gives up. The path is recorded for the temp move without being lower-cased.
        Try
            WriteMessageDebug("[TransferFile -- FTP byte Start] " & fileName)

            If FTPCon Is Nothing Then
                OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
            End If

            If FTPCon IsNot Nothing AndAlso Not FTPCon.IsConnected Then
                FTPCon.Connect()
            End If

            If targetPath <> "" Then
                Try
                    FTPCon.ChangeWorkingDirectory(targetPath)
                Catch 'targetPath nicht bekannt
                    Try
                        CreateHierarchy(targetPath, ftpuser)
                    Catch ex As ControlChannelIOException
                        ResetFTPConnection(targetPath)
                    Catch ex As Exception
                        WriteMessage("****** Error at TransferFile/CreateHierarchy ********")
                        WriteMessage("targetPath:" & targetPath)
                        WriteMessage("Message:" & ex.ToString())
                        WriteMessage("***********************************************")
                    End Try
                End Try
            End If
            FTPCon.UploadByteArray(file, fileName, False)

            count = 0
            WriteMessageDebug("[TransferFile -- FTP byte End] " & fileName)

            If Not TempTargetFilePathList.Contains(targetPath & fileName) Then
                TempTargetFilePathList.Add(targetPath & fileName)
            End If

        Catch ex As Exception
            WriteMessage("Error2: " & ex.Message & "--" & count & "--" & fileName)
            WriteMessageDebug("[TransferFile -- FTP byte Error] " & ex.Message & "--" & count & "--" & fileName)

            CloseFtpConnection()

            If ex.Message.ToLower().Contains("unable to ") And count < 5 Then
                count += 1
                TransferFile(file, targetPath, fileName, protocol)
            Else
                count = 0
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens a connection with encryption mode 0.
    ''' </summary>
    Public Function OpenFtpConnection(ByVal server As String, ByVal user As String, ByVal password As String, ByVal connectionMode As String) As Boolean
        Return OpenFtpConnection(server, user, password, connectionMode, 0)
    End Function

    ''' <summary>
    ''' Hands the open to OpenSecureFtpConnection along with the FTPCon field.
    ''' </summary>
    Public Function OpenFtpConnection(ByVal server As String, ByVal user As String, ByVal password As String, ByVal connectionMode As String, encryptionMode As Integer) As Boolean
        Return OpenSecureFtpConnection(server, user, password, connectionMode, encryptionMode, FTPCon)
    End Function

    ''Will parse the source file to actual file and save to the target path
    Public Function ParseNSave(ByVal url As String, ByVal path As String) As Boolean
        ' Saves the page produced at url to path and returns whether it worked. On the second pass
        ' of a "both" run it returns True without fetching. A ticks value is appended so every
        ' request URL differs, and parameters are appended with "&", so url needs an existing
        ' query string. Setting lists decide, by file extension, the BOM flag and whitespace
        ' trimming passed to __SaveAsFile.
        If PageGenerated Then Return True
        If Me.Workflow.IgnoreTemplateWorkflow Then
            url = url & "&ignoreworkflow=true"
        End If

        url = url & "&" & Now.Ticks.ToString()

        Dim encodingNoneBOM = True

        Dim pubFInfo As New FileInfo(path)

        ' Extensions are matched as substrings. For example, a setting ".html,.xml" turns the flag
        ' off for "index.html", and it would also match ".htm" files.
        If Not Utility.GetSettingValue("PublishFileUTF8NoBom").Equals("") Then
            If Utility.GetSettingValue("PublishFileUTF8NoBom").ToLower.Contains(pubFInfo.Extension.ToLower()) Then
                encodingNoneBOM = False
            End If
        End If

        Dim result As Boolean = False
        Dim message As String = String.Empty
        WriteMessage(String.Format("Start generate file: {0}", url))
        Dim enableTrim As Boolean = False
        ' Trimming uses the same substring match against PublishFileTrimWhitespace.
        If Not Utility.GetSettingValue("PublishFileTrimWhitespace").Equals("") AndAlso Utility.GetSettingValue("PublishFileTrimWhitespace").ToLower().Contains(pubFInfo.Extension.ToLower()) Then
            enableTrim = True
        End If
        ' message receives the failure text, which is logged when the save fails.
        result = Renmenex.Utility.CUWebPage.__SaveAsFile(url, path, encodingNoneBOM, message, enableTrim)
        If Not result Then
            WriteMessageDebug(String.Format("Error when call: [CUWebPage.__SaveAsFile(""{0}"", ""{1}"")] message {2}", url, path, message))
            WriteMessage(String.Format("Cannot publish file: {0}", path))
        End If
        WriteMessage(String.Format("End generate file: {0}", url))
        Return result
    End Function

    Public Sub ParseNSaveOld(ByVal url As String, ByVal path As String)

        url = url & "&" & Now.Ticks.ToString()

        Try
            Dim req As WebRequest = WebRequest.Create(url)
            req.Method = "GET"
            req.Timeout = 1000000
            req.ContentType = "application/x-www-form-urlencoded"

            ' Send the request to the Internet resource and wait for
            ' the response.
            ' Note: you can't use HttpWebRequest here because the
            ' the WebRequest class is a factory you can't create
            ' directly; if you try you'll get an exception.
            Dim rep As WebResponse

            rep = req.GetResponse()


            ' Get the response stream.
            Dim outstream As New System.IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write)

            ReadWriteStream(rep.GetResponseStream(), outstream)

            rep.Close()

        Catch ex As WebException
            If CType(ex.Response, HttpWebResponse).StatusCode = Net.HttpStatusCode.Found Then
                WriteMessage("redirect: " & CType(ex.Response, HttpWebResponse).Headers("Location"))
                redirectCount += 1
                If redirectCount < 2 Then
                    ParseNSave(CType(ex.Response, HttpWebResponse).Headers("Location"), path)
                Else
                    WriteMessage("To many redirects")
                End If

            Else
                WriteMessage("Error5: " & CInt(CType(ex.Response, HttpWebResponse).StatusCode) & " URL:" & url)
            End If

        Catch ex As Exception
            Utility.WriteApplicationLog(ex.Message)
            WriteMessage(path)
            WriteMessage(url)
            WriteMessage("Error: " & ex.Message)
        End Try
        redirectCount = 0
    End Sub

    Private Shared Sub ReadWriteStream(ByVal readStream As System.IO.Stream, ByVal writeStream As System.IO.Stream)

        Dim bytesSize As Integer = 256
        Dim readBytes(bytesSize) As [Byte]
        Dim realReadLen As Integer
        ' Read from Internet into file in chunks of 256 bytes.
        realReadLen = readStream.Read(readBytes, 0, bytesSize)
        Do While realReadLen > 0
            writeStream.Write(readBytes, 0, realReadLen)
            realReadLen = readStream.Read(readBytes, 0, bytesSize)
        Loop

        readStream.Close()
        writeStream.Close()

    End Sub

    ''' <summary>
    ''' Sets every relation of obj to status; Nothing is ignored.
    ''' </summary>
    Public Shared Sub ChangeStatus(ByVal obj As Obj, ByVal status As RelationStatus)

        If obj IsNot Nothing Then
            For Each r As Relation In obj.Relations
                r.Status = status
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs the udsp_ChangeChildrenContainerStatus stored procedure with the page id and status,
    ''' only for objects of class Page.
    ''' </summary>
    Public Shared Sub ChangeChildrenContainerStatus(ByVal pageObj As Obj, ByVal status As RelationStatus)
        If pageObj IsNot Nothing AndAlso pageObj.ClassId = ClassName.Page Then
            ' Call Store Proc: udsp_ChangeChildrenContainerStatus
            Dim parameters(1) As SqlParameter
            parameters(0) = New SqlParameter("@ObjID", SqlDbType.Int)
            parameters(0).Value = pageObj.Id
            parameters(1) = New SqlParameter("@Status", SqlDbType.Int)
            parameters(1).Value = status
            Utility.ExecNonQuery(CommandType.StoredProcedure, "udsp_ChangeChildrenContainerStatus", parameters, 720)
        End If
    End Sub

    ''' <summary>
    ''' Renders the content-list row of the editor: a select named "PublishContentList*" plus the
    ''' task id, with option "0" first and one option for each direct ListObj child of the task
    ''' object. When the object has no list children nothing is written.
    ''' </summary>
    Private Sub MakeContentListCondition(ByVal writer As HtmlTextWriter)
        Dim obj As New Obj
        obj.Load(Me.Task.ObjId)
        obj.LanguageCode = Me.Task.LanguageId

        Dim contentListObjs As Objects = obj.GetChildObjects(ClassName.ListObj, False)
        If contentListObjs Is Nothing OrElse contentListObjs.Count = 0 Then
            Return
        End If
        writer.WriteFullBeginTag("tr")
        writer.WriteLine()
        writer.Indent += 1
        writer.WriteFullBeginTag("td")
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.Write("ContentList")
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.WriteBeginTag("select")
        writer.WriteAttribute("size", "1")
        writer.WriteAttribute("name", "PublishContentList*" & Me.Task.ObjWorkflowTaskId)
        writer.Write(HtmlTextWriter.TagRightChar)

        ' Write default option
        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "0")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write("Select ContentList")
        writer.WriteEndTag("option")

        For Each listObj As Obj In contentListObjs
            ' Each option is labelled from the list's parent container: its caption by default, or
            ' the first TextValue child whose name contains "title", using its Value, or its
            ' Caption when Value is blank.
            Dim parentId As Integer = Utility.GetDirectParentId(listObj.Id, CUClass.Container)
            Dim parentDisplayName As String = String.Empty
            If parentId > 0 Then
                Dim dp As New Obj(parentId)
                dp.LanguageCode = Me.Task.LanguageId
                parentDisplayName = dp.Caption
                Dim titleItems = dp.GetChildObjects(ClassName.TextValue)
                If (titleItems IsNot Nothing AndAlso titleItems.Count > 0) Then
                    For Each item As Obj In titleItems
                        If item.ObjName.IndexOf("title", StringComparison.OrdinalIgnoreCase) >= 0 Then
                            Dim value As String = item.Properties("Value").Value
                            If Not String.IsNullOrEmpty(value) AndAlso value.Trim() <> "" Then
                                parentDisplayName = value
                            ElseIf Not String.IsNullOrEmpty(item.Caption) AndAlso item.Caption.Trim() <> "" Then
                                parentDisplayName = item.Caption
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If

            writer.WriteBeginTag("option")
            writer.WriteAttribute("value", listObj.Id.ToString())
            writer.Write(HtmlTextWriter.TagRightChar)
            ' For example, a list 345 under a container titled "Products" shows "Products - 345".
            writer.Write(String.Format("{0} - {1}", parentDisplayName, listObj.Id))
            writer.WriteEndTag("option")
        Next

        writer.WriteEndTag("select")
        writer.WriteEndTag("td")
        writer.WriteEndTag("tr")

    End Sub

    ''' <summary>
    ''' Renders the task options: content list, sub pages, images, files and FTP server, each as a
    ''' select named option name plus "*" plus the task id, the keys SaveEditorData reads back. When
    ''' Value1 holds an id, or the task is named "PublishExtended", only the base editor is
    ''' rendered.
    ''' </summary>
    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)
        If Me.Task.Value1 <> "" And Me.Task.Value1 <> "0" Then
            MyBase.RenderEditorHtml(writer)
            Exit Sub
        End If

        ' The null check runs after the Value1 branch, so that branch passes the writer to the
        ' base without checking it.
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If

        MyBase.RenderEditorHtml(writer)

        If Me.Task.Name.Equals("PublishExtended", StringComparison.OrdinalIgnoreCase) Then
            Exit Sub
        End If

        ' Fixed Labelling
        Dim languageId As Integer = 0
        Try
            ' If the UI language cannot be read, labels load with language 0.
            languageId = Identity.UILanguageId
        Catch ex As Exception

        End Try

        Dim labelling As New Renmenex.Labelling.Labelling(languageId)

        writer.WriteFullBeginTag("tr")
        writer.WriteBeginTag("td")
        writer.WriteAttribute("colspan", "3")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.WriteEndTag("td")
        writer.WriteEndTag("tr")

        MakeContentListCondition(writer)


        writer.WriteFullBeginTag("tr")
        writer.WriteLine()
        writer.Indent += 1


        writer.WriteFullBeginTag("td")
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.Write(labelling.getString("SubPagesLabel"))
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")

        writer.WriteBeginTag("select")
        writer.WriteAttribute("size", "1")
        writer.WriteAttribute("name", "PublishSubPages*" & Me.Task.ObjWorkflowTaskId)
        writer.Write(HtmlTextWriter.TagRightChar)

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "modified")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("OnlySubPagesLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "none")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("NoSubpagesLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "all")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("AllSubpagesLabel"))
        writer.WriteEndTag("option")

        writer.WriteEndTag("select")
        writer.WriteEndTag("td")
        writer.WriteEndTag("tr")

        writer.WriteFullBeginTag("tr")
        writer.WriteFullBeginTag("td")
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.Write(labelling.getString("ImagesLabel"))
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")

        writer.WriteBeginTag("select")
        writer.WriteAttribute("size", "1")
        writer.WriteAttribute("name", "PublishImages*" & Me.Task.ObjWorkflowTaskId)
        writer.Write(HtmlTextWriter.TagRightChar)

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "modified")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("NewImagesLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "none")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("NoImagesLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "all")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("AllImagesLabel"))
        writer.WriteEndTag("option")

        writer.WriteEndTag("select")
        writer.WriteEndTag("td")

        writer.WriteEndTag("tr")

        writer.WriteFullBeginTag("tr")
        writer.WriteFullBeginTag("td")
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.Write(labelling.getString("FilesLabel"))
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")

        writer.WriteBeginTag("select")
        writer.WriteAttribute("size", "1")
        writer.WriteAttribute("name", "PublishFiles*" & Me.Task.ObjWorkflowTaskId)
        writer.Write(HtmlTextWriter.TagRightChar)

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "modified")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("NewFilesLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "none")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("NoFilesLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "all")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("AllFilesLabel"))
        writer.WriteEndTag("option")

        writer.WriteEndTag("select")
        writer.WriteEndTag("td")

        writer.WriteEndTag("tr")

        ' The FTP server row is always rendered so the field is posted, but it is hidden unless
        ' some web has an alternative server.
        If HasAlternativeFTPServer() Then
            writer.WriteFullBeginTag("tr")
        Else
            writer.WriteFullBeginTag("tr style=""display:none""")
        End If

        writer.WriteFullBeginTag("td")
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.Write(labelling.getString("PublishFTPServerLabel"))
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")

        writer.WriteBeginTag("select")
        writer.WriteAttribute("size", "1")
        writer.WriteAttribute("name", "PublishFTPServer*" & Me.Task.ObjWorkflowTaskId)
        writer.Write(HtmlTextWriter.TagRightChar)

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "main")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("PublishFTPServerMainLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "alternative")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("PublishFTPServerAlternativeLabel"))
        writer.WriteEndTag("option")

        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "both")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(labelling.getString("PublishFTPServerBothLabel"))
        writer.WriteEndTag("option")

        writer.WriteEndTag("select")
        writer.WriteEndTag("td")

        writer.WriteEndTag("tr")
    End Sub

    ''' <summary>
    ''' Reads the posted option values under the same "*"-plus-task-id names RenderEditorHtml wrote.
    ''' Errors are logged and the values already set stay.
    ''' </summary>
    Public Overrides Sub SaveEditorData()
        Try
            MyBase.SaveEditorData()
            Dim forms As NameValueCollection = HttpContext.Current.Request.Form

            Me.Task("PublishSubPages").Value = forms("PublishSubPages*" & Me.Task.ObjWorkflowTaskId)
            Me.Task("PublishImages").Value = forms("PublishImages*" & Me.Task.ObjWorkflowTaskId)
            Me.Task("PublishFiles").Value = forms("PublishFiles*" & Me.Task.ObjWorkflowTaskId)
            Me.Task("PublishFTPServer").Value = forms("PublishFTPServer*" & Me.Task.ObjWorkflowTaskId)

            ' Save ContentList ID
            Dim contentList As String = forms("PublishContentList*" & Me.Task.ObjWorkflowTaskId)
            ' A missing or empty content list is stored as "0", which OnStart treats as no content
            ' list.
            Me.Task("PublishContentList").Value = CStr(IIf(String.IsNullOrEmpty(contentList), "0", contentList))
            'end SaveEditorData publish content list 
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].SaveEditorData function:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the chosen sub-page, image and file options for manually scheduled tasks. When Value1
    ''' holds an id, when the task is not manually scheduled, or when it is named "PublishExtended",
    ''' only the base message is written.
    ''' </summary>
    Public Overrides Sub WriteSelectedOptionInfoMessage()
        Try
            If Me.Task.Value1 <> "" And Me.Task.Value1 <> "0" Then
                MyBase.WriteSelectedOptionInfoMessage()
                Exit Sub
            End If

            MyBase.WriteSelectedOptionInfoMessage()

            Dim Message As String

            ' This should not be informed when started by event
            'When called per sub page options than do not write options
            'in this case Me.Task.Value1 is filled.
            If Me.Task.ManualSchedule Then
                If Me.Task.Name.Equals("PublishExtended", StringComparison.OrdinalIgnoreCase) Then
                    Exit Sub

                End If
                ' Fixed Labelling
                Dim languageId As Integer = 0
                Try
                    languageId = Identity.UILanguageId
                Catch ex As Exception

                End Try
                Dim labelling As New Renmenex.Labelling.Labelling(languageId)

                ' Each option value is matched ignoring case. An unknown value logs the label with
                ' nothing after it.
                Message = String.Format("{0}", labelling.getString("SubPagesLabel"))
                Dim publishSubPage As String = Me.Task("PublishSubPages").Value

                If publishSubPage.Equals("modified", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("OnlySubPagesLabel"))
                ElseIf publishSubPage.Equals("none", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("NoSubpagesLabel"))
                ElseIf publishSubPage.Equals("all", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("AllSubpagesLabel"))
                End If
                WriteMessage(Message)

                Message = String.Format("{0}", labelling.getString("ImagesLabel"))
                Dim publishImages As String = Me.Task("PublishImages").Value
                If publishImages.Equals("modified", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("NewImagesLabel"))
                ElseIf publishImages.Equals("none", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("NoImagesLabel"))
                ElseIf publishImages.Equals("all", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("AllImagesLabel"))
                End If
                WriteMessage(Message)

                Message = String.Format("{0}", labelling.getString("FilesLabel"))
                Dim publishFiles As String = Me.Task("PublishFiles").Value
                If publishFiles.Equals("modified", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("NewFilesLabel"))
                ElseIf publishFiles.Equals("none", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("NoFilesLabel"))
                ElseIf publishFiles.Equals("all", StringComparison.OrdinalIgnoreCase) Then
                    Message = String.Format("{0} = {1}", Message, labelling.getString("AllFilesLabel"))
                End If
                WriteMessage(Message)
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].WriteSelectedOptionInfoMessage function:" & ex.Message)
        End Try

    End Sub

    Private Sub TransferFlashFolder(ByVal file As Obj, ByVal protocol As String)
        Try
            Dim path As String
            Dim targetPath As String
            Dim filename As String
            Dim linkfile As String
            Dim count As Integer = 0

            filename = file.Properties("Filename").Value
            linkfile = filename.Substring(0, filename.Length - 4)

            If Not String.IsNullOrEmpty(file.Properties("OutputSwfPath").Value) Then
                path = Utility.AddFirstSlash(Utility.AddLastSlash(file.Properties("OutputSwfPath").Value))
            Else
                path = Utility.AddFirstSlash(Utility.AddLastSlash(file.Properties("Templatepath").Value))
            End If
            path = Utility.GetSettingValue("webpath") & path

            If Not String.IsNullOrEmpty(file.Properties("LiveSwfPath").Value) Then
                targetPath = Utility.AddLastSlash(file.Properties("LiveSwfPath").Value)
            Else
                targetPath = Utility.AddLastSlash(file.Properties("Path").Value)
            End If
            targetPath = file.Web.FtpPath & targetPath
            targetPath = targetPath.Replace("//", "/")

            ' transfer swf
            FilesToUpload.Add(targetPath & linkfile & ".swf", New String() {path,
                                                                            targetPath,
                                                                            linkfile & ".swf",
                                                                            protocol,
                                                                            ftpserver,
                                                                            ftpuser,
                                                                            ftppwd,
                                                                            ftpmode
                                                                            }
                                                        )
            While FilesToUpload.Count > 0 AndAlso count < 3
                count = count + 1
                TransferFile(path & linkfile & ".swf", targetPath, linkfile & ".swf", protocol)
            End While
            count = 0
            FilesToUpload.Clear()
            WriteMessage("Transfer File " & targetPath & linkfile & ".swf")

            ' transfer all images
            Dim folder As New DirectoryInfo(path & linkfile)
            If folder.Exists Then
                For Each _file In folder.GetFiles
                    FilesToUpload.Add(_file.FullName, New String() {_file.FullName,
                                                                    targetPath & linkfile,
                                                                    _file.Name,
                                                                    protocol,
                                                                    ftpserver,
                                                                    ftpuser,
                                                                    ftppwd,
                                                                    ftpmode
                                                                    }
                                                            )
                    While FilesToUpload.Count > 0 AndAlso count < 3
                        count = count + 1
                        TransferFile(_file.FullName, targetPath & linkfile, _file.Name, protocol)
                    End While
                    count = 0
                    FilesToUpload.Clear()
                    WriteMessage("Transfer File " & targetPath & linkfile & "/" & _file.Name)
                Next
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].TransferFlashFolder function:" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the page-image folders of a PDF shown in the PDF browser. It waits while the
    ''' conversion status is 1, then uploads every file in the direct subfolders of the folder named
    ''' after the PDF. These go to the live folder under targetPath/&lt;name&gt;/&lt;subfolder&gt;/.
    ''' Errors are only logged.
    ''' </summary>
    Private Sub TransferPDFFolders(ByVal file As Obj, ByVal protocol As String)
        Try
            ' PDF output folder
            Dim path As String
            Dim linkfile As String

            Dim filename As String = file.Properties("Filename").Value
            ' The last four characters are dropped, so "manual.pdf" becomes "manual".
            linkfile = filename.Substring(0, filename.Length - 4)

            'Waiting for the convert PDF to complete
            'The time executes convert PDF is unknown
            'We will wait up to 30 seconds as checking exist of PDF convert
            Dim isWaiting As Boolean = True
            ' The status is checked every 3 seconds, and waiting stops after the eleventh wait
            ' (countCheck 11), about 33 seconds, even if conversion is still running.
            Dim countCheck As Integer = 0
            While isWaiting
                If UtilFile.GetPdfConvertStatus(filename) = 1 Then
                    'Waiting for 3 second and + 1 to count and check again
                    Thread.Sleep(3000)
                    WriteMessage("waiting PDF to convert: " & filename)
                    countCheck += 1
                Else
                    isWaiting = False
                End If
                If countCheck > 10 Then
                    isWaiting = False
                End If
            End While

            ' transfer all images
            Dim _file As New FileInfo(file.PathInfo.LocalPath)
            ' The page-image folder sits beside the local PDF file.
            path = _file.DirectoryName & "\"

            Dim targetPath As String = file.Web.FtpPath & Utility.AddLastSlash(file.Properties("Path").Value)
            targetPath = targetPath.Replace("//", "/")

            Dim folder As DirectoryInfo = New DirectoryInfo(path & linkfile)
            If folder.Exists Then
                Dim filePDFList As New List(Of FileInfo)
                ' Only files inside subfolders are sent; files lying directly in the folder, or
                ' deeper down, are not.
                Dim imgFolderList() As DirectoryInfo = folder.GetDirectories()
                For Each imgFolder As DirectoryInfo In imgFolderList
                    filePDFList.AddRange(imgFolder.GetFiles)
                Next

                For Each _file2 In filePDFList
                    ' In web-service mode the files go into the zip; otherwise they go straight to
                    ' their final path without the temp-folder step.
                    If protocol = "WS" Then
                        TransferFile(_file2.FullName, targetPath & linkfile & "/" & _file2.Directory.Name & "/", _file2.Name, protocol)
                    Else
                        TransferFile_NoTemp(_file2.FullName, targetPath & linkfile & "/" & _file2.Directory.Name & "/", _file2.Name, protocol)
                        WriteMessage(String.Format("Transfer File {0}{1}/{2}/{3}", targetPath, linkfile, _file2.Directory.Name, _file2.Name))
                    End If

                Next
            End If
        Catch ex As Exception
            WriteMessageDebug("Error happen at the [PublishTask.vb].TransferFlashFolder function:" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Renames every temp file recorded in TempTargetFilePathList to its live path, by removing the
    ''' web's temp folder name. It deletes an existing live file first, or creates the live folder.
    ''' It does nothing unless the mode is "1", "2" or "3" and the web has a temp folder name, and
    ''' it clears the list at the end.
    ''' </summary>
    Private Sub MoveTempToTargetFolder(web As Web)
        If (Not "1".Equals(FTP_PublishToTempFolder) AndAlso Not "2".Equals(FTP_PublishToTempFolder) AndAlso Not "3".Equals(FTP_PublishToTempFolder)) Or web.PathInfo.FTPTempFolderName.Length = 0 Then Exit Sub

        ' A connection closed earlier is reconnected before the renames.
        If FTPCon IsNot Nothing AndAlso Not FTPCon.IsConnected Then
            FTPCon.Connect()
        End If

        Dim targetPath As String = ""
        Dim targetFolder As String = ""
        For Each path As String In TempTargetFilePathList
            ' The temp folder name is removed wherever it appears. For example, with temp folder
            ' "tmp/" the path "/tmp/de/a.html" becomes "/de/a.html", whose folder is "/de".
            targetPath = path.Replace(web.PathInfo.FTPTempFolderName, "")
            targetFolder = targetPath.Substring(0, targetPath.LastIndexOf("/"))
            Try
                ' When the existence check raises, the folder is created instead; a failure there
                ' is only logged and the rename is still tried.
                If FTPCon.Exists(targetPath) Then
                    FTPCon.DeleteFile(targetPath)
                    WriteMessage("Deleted old file before updating new file " & targetPath)
                Else
                    CreateHierarchy(targetFolder, ftpuser)
                End If

            Catch
                Try
                    CreateHierarchy(targetFolder, ftpuser)
                    WriteMessage("Created folder: " & targetFolder)
                Catch ex As Exception
                    WriteMessage("****** Error at MoveTempToTargetFolder/Check Exist file ********")
                    WriteMessage("targetFolder:" & targetFolder)
                    WriteMessage("Message:" & ex.ToString())
                    WriteMessage("***************************************************************")
                End Try
            End Try

            Try
                'If file exist -> move it to target path
                If FTPCon.Exists(path) Then
                    ' A missing temp file is reported and skipped, so a second move of the same
                    ' path does no harm.
                    FTPCon.RenameFile(path, targetPath)
                    WriteMessage("Moved " & path & " to " & targetPath)
                Else
                    WriteMessage(path & " does not exist or it has been moved to " & targetPath)
                End If
            Catch ex As Exception
                WriteMessage("********** Move file Error *************")
                WriteMessage("Message:" & ex.ToString())
                WriteMessage("SourcePath:" & path)
                WriteMessage("targetPath:" & targetPath)
                WriteMessage("****************************************")
                DevLog.Write("PublishTask", "MoveTempToTargetFolder", "", "MoveTempToTargetFolder. Error: " & ex.Message)
                DevLog.Write("PublishTask", "MoveTempToTargetFolder", "", "MoveTempToTargetFolder. logged: path=" & path & " --- targetPath=" & targetPath)
            End Try
        Next

        TempTargetFilePathList.Clear()
    End Sub

    ''' <summary>
    ''' Walks targetPath one segment at a time and creates each folder that cannot be entered. For
    ''' example, "/a/b/c" visits "/a", "/a/b" and "/a/b/c", and empty segments are skipped. If a
    ''' folder cannot be created, the ignoreHome overload retries the whole path.
    ''' </summary>
    Private Sub CreateHierarchy(ByVal targetPath As String, ByVal ftpUserName As String)
        Dim targetPathArray() As String = targetPath.Split("/"c)
        Dim hirarchy As String = ""

        For Each s As String In targetPathArray
            If s.Trim.Length = 0 Then
                Continue For
            End If
            Try
                hirarchy += "/" & s

                FTPCon.ChangeWorkingDirectory(hirarchy)
            Catch
                Try
                    FTPCon.CreateDirectory(hirarchy)
                    FTPCon.ChangeWorkingDirectory(hirarchy)
                Catch ex As Exception
                    WriteMessageDebug("Cannot create, error: " & ex.Message)
                    WriteMessageDebug("Try to create in alternative way")
                    ' The fallback retries the whole path, not just the failing segment, and the
                    ' loop then goes on with the next segment.
                    CreateHierarchy(targetPath, ftpUserName, True)
                End Try

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same walk, but it does not enter the "home" segment or the segment equal to the FTP user
    ''' name, while still adding them to the path. With user "ftpuser", "/home/ftpuser/www" enters
    ''' only "/home/ftpuser/www". Failures are rethrown to the caller.
    ''' </summary>
    Private Sub CreateHierarchy(ByVal targetPath As String, ByVal ftpUserName As String, ByVal ignoreHome As Boolean)
        Dim targetPathArray() As String = targetPath.Split("/"c)
        Dim hirarchy As String = ""

        For Each s As String In targetPathArray
            If s.Trim.Length = 0 Then
                Continue For
            End If
            Try
                hirarchy += "/" & s
                If s = "home" Or s = ftpUserName Then
                    Continue For
                End If
                FTPCon.ChangeWorkingDirectory(hirarchy)
            Catch
                Try
                    WriteMessageDebug("Try to create folder because it not found: " & hirarchy)
                    FTPCon.CreateDirectory(hirarchy)
                    FTPCon.ChangeWorkingDirectory(hirarchy)
                Catch ex As Exception
                    Throw ex
                End Try
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Closes and reopens the connection, then builds targetPath again. Errors are logged and not
    ''' rethrown.
    ''' </summary>
    Private Sub ResetFTPConnection(ByVal targetPath As String)
        Try
            WriteMessage("***********************************************")
            WriteMessage("Reset connection")

            FTPCon.Close()
            FTPCon.Connect()
            CreateHierarchy(targetPath, ftpuser)

        Catch ex As Exception

            WriteMessage("****** Error at ResetFTPConnection / CreateHierarchy ********")
            WriteMessage("targetPath:" & targetPath)
            WriteMessage("Message:" & ex.ToString())
            WriteMessage("***********************************************")
        End Try
        WriteMessage("Reset connection - End ************************")
    End Sub

    ''' <summary>
    ''' Credentials set by InitFTPSetting for the current web and server option; they are used
    ''' whenever TransferFile or DeleteFile opens FTPCon.
    ''' </summary>
    Private ftpserver As String
    Private ftpuser As String
    Private ftppwd As String
    Private ftpmode As String
    Private ftpEncryptionMode As Integer = 0
    ''' <summary>
    ''' Web id written to the publish log by the object-based SaveLog overload.
    ''' </summary>
    Private ftpWebId As Integer = 0
    ''' <summary>
    ''' Retry counter shared by the transfer methods; the byte-array overload counts its retries
    ''' here.
    ''' </summary>
    Private count As Integer = 0
    Private redirectCount As Integer = 0

    ''' <summary>
    ''' Copies the main or alternative FTP settings of web into the ftp* fields and returns True. It
    ''' returns False, leaving the fields unchanged, when the chosen server name is empty. An
    ''' unparsable encryption mode becomes 0.
    ''' </summary>
    Private Function InitFTPSetting(ByVal web As Web) As Boolean
        If SelectedFTPServer = FTPServerOption.Main Then
            If web.Properties("FTPServer").Value <> "" Then
                ftpserver = web.Properties("FTPServer").Value
                ftpuser = web.Properties("FTPUser").Value
                ftppwd = web.Properties("FTPPassword").Value
                ftpmode = web.Properties("FtpConnectionMode").Value
                Integer.TryParse(web.Properties("FtpEncryptionMode").Value, ftpEncryptionMode)
                ftpWebId = web.Id
                Return True
            End If
        ElseIf SelectedFTPServer = FTPServerOption.Alternative Then
            If web.Properties("FTPServer2").Value <> "" Then
                ftpserver = web.Properties("FTPServer2").Value
                ftpuser = web.Properties("FTPUser2").Value
                ftppwd = web.Properties("FTPPassword2").Value
                ftpmode = web.Properties("FtpConnectionMode2").Value
                Integer.TryParse(web.Properties("FtpEncryptionMode2").Value, ftpEncryptionMode)
                ftpWebId = web.Id
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True as soon as one of the workflow object's webs has FTPServer2 set.
    ''' </summary>
    Private Function HasAlternativeFTPServer() As Boolean
        For Each _webObj As Obj In Task.Workflow.Obj.Webs
            If _webObj.Properties("FTPServer2").Value <> "" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True for every web except the last one listed in Value2; with lastWebObjId 0 it is always
    ''' False.
    ''' </summary>
    Private Function IsDelayStatusChange(ByVal currentWebId As Integer) As Boolean
        If lastWebObjId = 0 Or currentWebId = lastWebObjId Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Publishes product resources for the workflow object's ProdImage children. It runs only when
    ''' there is exactly one child, or when sub pages are set to "all". It collects images,
    ''' documents, certificate and configuration images per product id, plus the files to delete,
    ''' then uploads them and deletes the stale files on each target web. It needs a request context
    ''' for ApplicationPath and MapPath, and errors are only logged.
    ''' </summary>
    Private Sub LoadProductResourcesToPublish()
        Try
            Dim protocol As String = ""
            Dim _objProduct As Obj = Task.Workflow.Obj
            ' For example, two ProdImage children with sub pages "modified" skip the whole method.
            If _objProduct.GetChildObjects(ClassName.ProdImage).Count > 0 And (_objProduct.GetChildObjects(ClassName.ProdImage).Count = 1 Or Task.Item("PublishSubPages").Value = "all") Then
                'Load prod image files by ProductId
                For Each objProdImg As Obj In _objProduct.GetChildObjects(ClassName.ProdImage)
                    Dim productId As Integer = 0
                    ' A ProdImage whose Value is not a number is skipped.
                    If Integer.TryParse(objProdImg.Properties("Value").Value, productId) Then
                        WriteMessage("Start Publish Product Data by ProductId: " + productId.ToString())
                        'Get Images for Product
                        WriteMessage("Get Product Images of ProductId: " + productId.ToString())
                        LoadProductResourceByType(productId, "img")
                        'Get Documents for Product
                        WriteMessage("Get Product Documents of ProductId: " + productId.ToString())
                        LoadProductResourceByType(productId, "doc")
                        'Get Certifications for Product
                        WriteMessage("Get Product Certifications of ProductId: " + productId.ToString())
                        WriteMessage("Get Product configuration image ProductId: " + productId.ToString())
                        Try
                            If _objProduct.Languages.Count > 0 Then
                                ' Certificate and configuration images are loaded once for each
                                ' language of the object.
                                For Each objLang In _objProduct.Languages
                                    LoadProductResourceByType(productId, "cert", objLang.Id)
                                    LoadProductResourceByType(productId, "conf", objLang.Id)
                                Next
                            End If
                        Catch ex As Exception
                            WriteMessageDebug("cannot load product resource by language")
                        End Try

                        'Delete Product File and Image - No Language
                        Try
                            WriteMessage("Start Delete Product Product File by ProductId: " + productId.ToString())

                            'Delete Images for Product
                            WriteMessage("Get Product Images for Delete: " + productId.ToString())
                            ' Delete lists are loaded without a language (id 0), and any failure
                            ' is ignored.
                            LoadFileDeleteByType(productId, "img", 0)
                            'Delete Documents for Product
                            WriteMessage("Get Product Document for delete: " + productId.ToString())
                            LoadFileDeleteByType(productId, "doc", 0)
                            'Delete Product Configuration Image for Product
                            WriteMessage("Get Product Product Config Image for delete: " + productId.ToString())
                            LoadFileDeleteByType(productId, "conf", 0)
                        Catch ex As Exception
                        End Try

                    End If
                Next
                ' Upload files
                WriteMessage("before access TargetWebs")
                If TargetWebs Is Nothing Then
                    WriteMessageDebug("TargetWebs is nothing, cannot publish product data")
                    Exit Sub
                End If
                ' Each web uses its own TransferProtocol here, and InitFTPSetting runs only for
                ' FTP webs.
                For Each _web As Web In TargetWebs
                    Dim addItem As Boolean = False
                    WriteMessageDebug("publish for each web: " & _web.Id)

                    protocol = _web.TransferProtocol
                    Select Case protocol
                        Case "FTP"
                            addItem = InitFTPSetting(_web)
                        Case "SMB"
                            WriteMessage(_web.FileSystemPath)
                            addItem = Directory.Exists(_web.FileSystemPath) And SelectedFTPServer = FTPServerOption.Main
                            WriteMessage("Path found:" & addItem)
                    End Select
                    WriteMessageDebug("Before get appPath , problem happen in HttpContext")
                    If HttpContext.Current Is Nothing Then
                        WriteMessageDebug("HttpContext.Current Is Nothing")
                    End If
                    If HttpContext.Current.Request Is Nothing Then
                        WriteMessageDebug("HttpContext.Current.Request Is Nothing")
                    End If

                    Dim appPath, pathLiveFolderImgs, pathLiveFolderDocs, pathCertificateImgs, pathLiveFolderConfigImg As String
                    appPath = HttpContext.Current.Request.ApplicationPath
                    ' Live folders are the web's FtpPath plus the product setting, with doubled
                    ' slashes collapsed.
                    pathLiveFolderImgs = String.Format("{0}{1}", _web.FtpPath, ProductData.GetProdSetting("Img_Publish_LiveFolder")).Replace("//", "/")
                    pathLiveFolderDocs = String.Format("{0}{1}", _web.FtpPath, ProductData.GetProdSetting("Doc_Publish_LiveFolder")).Replace("//", "/")
                    pathCertificateImgs = String.Format("{0}{1}", _web.FtpPath, ProductData.GetProdSetting("Certificate_ImgPath")).Replace("//", "/")
                    pathLiveFolderConfigImg = String.Format("{0}{1}", _web.FtpPath, ProductData.GetProdSetting("Config_Img_Publish_LiveFolder")).Replace("//", "/")
                    WriteMessageDebug("appPath" & appPath)
                    WriteMessage("Begin For each and upload Product Data: " & ProductResourcesToUpload.Count)
                    For Each resDetail As KeyValuePair(Of String, ProductResourceDTO) In ProductResourcesToUpload
                        ' For example, with appPath "/cms", Path "PROD/img/" and filename "a.jpg",
                        ' the string "/cms/PROD/PROD/img/a.jpg" becomes "/cms/PROD/img/a.jpg"
                        ' before MapPath.
                        Dim virtualSourcePath As String = String.Format("{0}/PROD/{1}{2}", appPath, resDetail.Value.Path, resDetail.Value.Filename).Replace("//", "/")
                        virtualSourcePath = virtualSourcePath.Replace("/PROD/PROD/", "/PROD/")
                        Dim sourcePath As String = HttpContext.Current.Server.MapPath(virtualSourcePath)
                        Dim targetPath As String = ""

                        Select Case resDetail.Value.FileType
                            Case "img"
                                'Publish all image resolutions
                                Dim imgList As List(Of String) = ProductData.GetAllImageSize(resDetail.Value.Filename)
                                targetPath = String.Format("/{0}/{1}", pathLiveFolderImgs, ProductData.GetLangFolder(resDetail.Value.Path)).Replace("//", "/")
                                For Each img As String In imgList
                                    virtualSourcePath = String.Format("{0}/PROD/{1}{2}", appPath, resDetail.Value.Path, img).Replace("//", "/")
                                    virtualSourcePath = virtualSourcePath.Replace("/PROD/PROD/", "/PROD/")
                                    sourcePath = HttpContext.Current.Server.MapPath(virtualSourcePath)
                                    If IO.File.Exists(sourcePath) Then
                                        WriteMessage("Transfer file Images: " & img)
                                        TransferFile(sourcePath, targetPath, img, protocol)
                                    Else
                                        WriteMessageDebug("Image not found: " & resDetail.Value.Filename)
                                    End If
                                Next
                            Case "doc"
                                targetPath = String.Format("/{0}/{1}", pathLiveFolderDocs, ProductData.GetLangFolder(resDetail.Value.Path)).Replace("//", "/")
                                If IO.File.Exists(sourcePath) Then
                                    WriteMessage("Transfer file Documents: " & resDetail.Value.Filename)
                                    TransferFile(sourcePath, targetPath, resDetail.Value.Filename, protocol)
                                Else
                                    WriteMessageDebug("Document not found: " & resDetail.Value.Filename)
                                End If
                            Case "cert"
                                targetPath = pathCertificateImgs
                                If IO.File.Exists(sourcePath) Then
                                    WriteMessage("Transfer file Certifications: " & resDetail.Value.Filename)
                                    TransferFile(sourcePath, targetPath, resDetail.Value.Filename, protocol)
                                End If
                            Case "conf"
                                ' Configuration images are skipped when their live folder is
                                ' empty.
                                If String.IsNullOrEmpty(pathLiveFolderConfigImg) Then
                                    Continue For
                                End If
                                targetPath = String.Format("/{0}/{1}", pathLiveFolderConfigImg, ProductData.GetLangFolder(resDetail.Value.Path)).Replace("//", "/")
                                If IO.File.Exists(sourcePath) Then
                                    WriteMessage("Transfer file config image: " & resDetail.Value.Filename)
                                    TransferFile(sourcePath, targetPath, resDetail.Value.Filename, protocol)
                                End If
                        End Select

                    Next
                    WriteMessage("End upload Product Data")
                    ' Stale product files are deleted on each web after its uploads.
                    ExecDeleteProdFiles(pathLiveFolderImgs, pathLiveFolderDocs, pathLiveFolderConfigImg, protocol)
                Next
            End If
        Catch ex As Exception
            WriteMessageDebug("LoadProductResourcesToPublish: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Loads resources that have no language, as language 0.
    ''' </summary>
    Private Sub LoadProductResourceByType(ByVal productId As Integer, ByVal resType As String)
        LoadProductResourceByType(productId, resType, 0)
    End Sub

    ''' <summary>
    ''' "img" and "doc" (any letter case) read FilePath and FileName for the product. "cert" (any
    ''' letter case) and "conf" (exact) read image path and name columns for the given language.
    ''' Other types add nothing, and errors are only logged.
    ''' </summary>
    Private Sub LoadProductResourceByType(ByVal productId As Integer, ByVal resType As String, ByVal languageId As Integer)
        Try
            Dim _dtProdRes As New DataTable
            If resType.Equals("img", StringComparison.OrdinalIgnoreCase) Or resType.Equals("doc", StringComparison.OrdinalIgnoreCase) Then
                _dtProdRes = ProductData.GetFileByProduct(productId, resType)
                For Each prodRes As DataRow In _dtProdRes.Rows
                    AssignProductResources(prodRes("FilePath").ToString(), prodRes("FileName").ToString(), resType)
                Next
            ElseIf resType.Equals("cert", StringComparison.OrdinalIgnoreCase) Then
                _dtProdRes = ProductData.GetCertImage(productId, languageId)
                For Each prodRes As DataRow In _dtProdRes.Rows
                    AssignProductResources(prodRes("ImagePath").ToString(), prodRes("ImageName").ToString(), resType)
                Next
            ElseIf resType.Equals("conf") Then
                _dtProdRes = ProductData.GetConfigImage(productId, languageId)
                For Each prodRes As DataRow In _dtProdRes.Rows
                    AssignProductResources(prodRes("ImagePath").ToString(), prodRes("ImageNameOnly").ToString(), resType)
                Next
            End If

        Catch ex As Exception
            WriteMessageDebug("Cannot load product resource type: " & resType)
        End Try
    End Sub


    ''' <summary>
    ''' Adds a resource once per path plus file name, so a later entry with the same key keeps the
    ''' first type.
    ''' </summary>
    Private Sub AssignProductResources(ByVal filePath As String, ByVal fileName As String, ByVal resType As String)
        Dim key As String = String.Format("{0}{1}", filePath, fileName)
        If Not ProductResourcesToUpload.ContainsKey(key) Then
            ProductResourcesToUpload.Add(key, New ProductResourceDTO With {.Filename = fileName, .Path = filePath, .FileType = resType})
        End If
    End Sub

    ''' <summary>
    ''' Queues the product files of one type for deletion; any error is swallowed.
    ''' </summary>
    Private Sub LoadFileDeleteByType(ByVal productId As Integer, ByVal resType As String, ByVal languageId As Integer)
        Try
            Dim _dtProdRes As New DataTable
            _dtProdRes = ProductData.GetFileDeleteProduct(productId, resType, True)
            For Each prodRes As DataRow In _dtProdRes.Rows
                AssignProductFileDelete(prodRes("FilePath").ToString(), prodRes("FileName").ToString(), resType)
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The key is type plus file name, so files of one type with the same name in different paths
    ''' are deleted only once.
    ''' </summary>
    Private Sub AssignProductFileDelete(ByVal filePath As String, ByVal fileName As String, ByVal resType As String)
        Dim key As String = String.Format("{0}{1}", resType, fileName)
        If Not ProductFilesToDelete.ContainsKey(key) Then
            ProductFilesToDelete.Add(key, New ProductResourceDTO With {.Filename = fileName, .Path = filePath, .FileType = resType})
        End If
    End Sub

    ''' <summary>
    ''' Deletes each queued product file from its live folder. Images lose every size, documents and
    ''' configuration images one file. Certificates have no case here and are not deleted.
    ''' </summary>
    Private Sub ExecDeleteProdFiles(ByVal liveFolderImgs As String, ByVal liveFolderDocs As String, ByVal liveFolderConfigImg As String, ByVal protocol As String)
        WriteMessage(String.Format("Files to delete: {0}", ProductFilesToDelete.Count))
        If ProductFilesToDelete.Count > 0 Then
            For Each resDetail As KeyValuePair(Of String, ProductResourceDTO) In ProductFilesToDelete
                Dim targetPath As String = ""
                Select Case resDetail.Value.FileType
                    Case "img"
                        'Publish all image resolutions
                        Dim imgList As List(Of String) = ProductData.GetAllImageSize(resDetail.Value.Filename)
                        targetPath = String.Format("/{0}/{1}", liveFolderImgs, ProductData.GetLangFolder(resDetail.Value.Path)).Replace("//", "/")
                        For Each img As String In imgList
                            WriteMessage("Delete file Image: " & img)
                            DeleteFile(targetPath, img, protocol)
                        Next
                    Case "doc"
                        targetPath = String.Format("/{0}/{1}", liveFolderDocs, ProductData.GetLangFolder(resDetail.Value.Path)).Replace("//", "/")
                        WriteMessage("Delete file Document: " & resDetail.Value.Filename)
                        DeleteFile(targetPath, resDetail.Value.Filename, protocol)
                    Case "conf"
                        targetPath = String.Format("/{0}/{1}", liveFolderConfigImg, ProductData.GetLangFolder(resDetail.Value.Path)).Replace("//", "/")
                        WriteMessage("Delete file Product Configuration Image: " & resDetail.Value.Filename)
                        DeleteFile(targetPath, resDetail.Value.Filename, protocol)
                End Select
            Next
        End If
        WriteMessage("End delete")
    End Sub

    ''' <summary>
    ''' Deletes one file over FTP. An empty protocol counts as FTP, and any other protocol does
    ''' nothing. Failures are only logged.
    ''' </summary>
    Private Sub DeleteFile(ByVal targetPath As String, ByVal fileName As String, ByVal protocol As String)
        If String.IsNullOrEmpty(protocol) Then
            protocol = "FTP"
        End If
        If protocol = "FTP" Then
            WriteMessageDebug("[DeleteProdFile -- FTP Start] " & fileName)

            If FTPCon Is Nothing Then
                OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
            End If

            If FTPCon IsNot Nothing AndAlso Not FTPCon.IsConnected Then
                WriteMessage("Open Connection to " & ftpserver & " " & ftpuser)
                FTPCon.Connect()
            End If

            If targetPath <> "" Then
                Try
                    FTPCon.ChangeWorkingDirectory(targetPath)
                    ' For example, folder "/live/img/de" and name "a.jpg" give
                    ' "/live/img/de/a.jpg".
                    Dim fileDel As String = String.Format("{0}/{1}", targetPath, fileName)
                    If FTPCon.Exists(fileDel) Then
                        Try
                            FTPCon.DeleteFile(fileDel)
                        Catch ex As Exception
                            WriteMessageDebug(String.Format("{0}: {1}", "****** Error at delete prod file ********", fileName))
                        End Try
                    End If
                Catch 'targetPath nicht bekannt
                    WriteMessageDebug("****** Error at Change working directory when delete prod file ********")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends ",id", building the comma-prefixed list that UpdateSearchIndexData sends.
    ''' </summary>
    Private Sub AddToSearchIndexList(ByVal obj As Obj)
        searchIndexIds = String.Concat(searchIndexIds, ",", obj.Id.ToString())
    End Sub

    ''' <summary>
    ''' Sends the collected id list once for each language flagged Publish.
    ''' </summary>
    Private Sub UpdateSearchIndexData(ByVal obj As Obj)
        For Each l As Language In obj.Languages
            If Not l.Publish Then
                Continue For
            End If
            UtilCommon.UpdateSearchIndex(searchIndexIds, False, Identity.ContactId, l.Id)
        Next
    End Sub


    ''' <summary>
    ''' Writes one publish log row through the udsp_CU_Save_Log_PublishedPages stored procedure.
    ''' Failures are only logged.
    ''' </summary>
    Private Sub SaveLog(ByVal command As LogPublishedCommand)
        Try
            Dim params(16) As SqlParameter
            params(0) = New SqlParameter("@classId", command.ClassId)
            params(1) = New SqlParameter("@ObjectId", command.ObjectId)
            params(2) = New SqlParameter("@WebId", command.WebId)
            params(3) = New SqlParameter("@LanguageId", command.LanguageId)
            params(4) = New SqlParameter("@FileName", command.FileName)
            params(5) = New SqlParameter("@FilePath", command.FilePath)
            params(6) = New SqlParameter("@templatePath", command.TemplatePath)
            params(7) = New SqlParameter("@LanguagePath", command.LanguagePath)
            params(8) = New SqlParameter("@UrlPath", command.UrlPath)
            params(9) = New SqlParameter("@FTPPath", command.FtpPath)
            params(10) = New SqlParameter("@SourcePath", command.SourcePath)
            params(11) = New SqlParameter("@TargetPath", command.TargetPath)
            params(12) = New SqlParameter("@Published", command.Published)
            params(13) = New SqlParameter("@ToDelete", command.ToDelete)
            params(14) = New SqlParameter("@Deleted", command.Deleted)
            params(15) = New SqlParameter("@Status", command.Status)
            params(16) = New SqlParameter("@UserId", command.UserId)

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Save_Log_PublishedPages", params)
        Catch ex As Exception
            WriteMessageDebug("Insert log with command param failure: " & command.FileName)
        End Try
    End Sub

    ''' <summary>
    ''' Logs a transfer for an object, taking class, language, path and template path from the
    ''' object. Nothing is written when the object is Nothing.
    ''' </summary>
    Private Sub SaveLog(ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, ByVal _obj As Obj, ByVal webId As Integer)
        Try
            If _obj IsNot Nothing Then
                Dim command As New LogPublishedCommand
                command.ObjectId = _obj.Id
                command.WebId = webId
                command.ClassId = _obj.ClassId
                command.LanguageId = _obj.LanguageCode
                command.FileName = fileName
                command.FilePath = _obj.Properties("Path").Value
                command.TemplatePath = _obj.Properties("Templatepath").Value
                command.TargetPath = targetPath
                command.SourcePath = sourcePath

                SaveLog(command)
            End If
        Catch ex As Exception
            WriteMessageDebug("Insert log with obj param failure: " & fileName)
        End Try
    End Sub


    ''' <summary>
    ''' Logs a transfer from string values. Nothing is written unless objId parses to a number above
    ''' 0. A class or language that does not parse is logged as 0.
    ''' </summary>
    Private Sub SaveLog(ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, ByVal filePath As String, ByVal templatePath As String, ByVal objId As String, ByVal webId As Integer, ByVal classId As String, ByVal languageId As String)
        Try

            Dim intObjId As Integer = 0
            Dim intClassId As Integer = 0
            Dim intLanguageId As Integer = 0

            Integer.TryParse(classId, intClassId)
            Integer.TryParse(languageId, intLanguageId)

            If Integer.TryParse(objId, intObjId) Then
                If intObjId > 0 Then
                    Dim command As New LogPublishedCommand
                    command.ObjectId = intObjId
                    command.WebId = webId
                    command.ClassId = intClassId
                    command.LanguageId = intLanguageId
                    command.FileName = fileName
                    command.FilePath = filePath
                    command.TemplatePath = templatePath
                    command.TargetPath = targetPath
                    command.SourcePath = sourcePath

                    SaveLog(command)
                End If
            End If
        Catch ex As Exception
            WriteMessageDebug("Insert log with string params failure: " & fileName)
        End Try
    End Sub


    ''' <summary>
    ''' Reads the .htaccess name or folder from Task.Value7, and only when url rewriting is active
    ''' for the object's web. For example, "\site\conf\.htaccess" becomes "/site/conf/.htaccess".
    ''' That gives the name ".htaccess" and the folder "/site/conf/". Errors leave an empty result.
    ''' </summary>
    Private Function GetHtAccessFileNameOrPath(ByVal isGetFileName As Boolean, ByVal obj As Obj) As String
        Dim result As String = String.Empty
        Try
            If Not IsActiveUrlRewrite(obj) Then
                Return String.Empty
            End If

            Dim paramValue7 As String = Me.Task.Value7.Replace("\", "/").Trim()
            If String.IsNullOrEmpty(paramValue7) Then Return String.Empty

            Dim htaccessPattern As New Regex("/?[\w-]*\.htaccess$", RegexOptions.IgnoreCase)
            Dim match As Match = htaccessPattern.Match(paramValue7)
            Dim fileName As String = ""


            If match.Success Then
                fileName = match.Value.Replace("/", "").Trim()
            End If

            If isGetFileName Then
                'Return filename of .htaccess
                If Not String.IsNullOrEmpty(fileName) AndAlso fileName.Trim() <> "" Then
                    result = fileName
                End If

            Else
                'Return path of .htaccess
                Dim path As String = paramValue7.Replace(fileName, "")
                result = "/" & Regex.Replace(path, "[/]+", "/").Trim().Trim("/".ToCharArray()).Trim() & "/"
            End If
        Catch ex As Exception
            WriteMessageDebug("Error GetHtAccessFileNameOrPath: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Gives the page's local render path, or, for a page IsHtAccessPage accepts, the webpath
    ''' setting plus template path, object path and .htaccess name.
    ''' </summary>
    Private Function GetLocalPath(pageObj As Obj) As String
        Dim result As String = pageObj.PathInfo.LocalPath
        Try
            If Not IsHtAccessPage(pageObj) Then
                Return result
            End If

            Dim filename As String = GetHtAccessFileNameOrPath(True, pageObj)
            If Not String.IsNullOrEmpty(filename) AndAlso filename.Trim() <> "" Then
                result = Utility.GetSettingValue("webpath") & pageObj.Web.TemplatePath & GetObjPath(pageObj) & filename
            End If

        Catch ex As Exception
            WriteMessageDebug("Error GetLocalPath: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Gives TargetPathWithTemp, or for .htaccess pages the target built from GetObjPath with
    ''' doubled slashes collapsed.
    ''' </summary>
    Private Function GetTargetPathWithTemp(pageObj As Obj) As String
        Dim result As String = pageObj.PathInfo.TargetPathWithTemp
        Try
            If Not IsHtAccessPage(pageObj) Then
                Return result
            End If

            Dim path As String = GetObjPath(pageObj)
            result = pageObj.PathInfo.GetTargetPathWithTemp(path)
            result = Regex.Replace(result, "[/]+", "/").Trim()
        Catch ex As Exception
            WriteMessageDebug("Error GetTargetPathWithTemp: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Normalises the page's path property to one leading and one trailing slash. For example, "
    ''' de/news/ " becomes "/de/news/". For .htaccess pages it uses the folder from Task.Value7 when
    ''' that is not blank.
    ''' </summary>
    Private Function GetObjPath(pageObj As Obj) As String
        Dim result As String = "/" & pageObj.Properties("path").Value.Trim().Trim("/".ToCharArray()).Trim() & "/"
        Try
            If Not IsHtAccessPage(pageObj) Then
                Return result
            End If

            Dim path As String = GetHtAccessFileNameOrPath(False, pageObj)
            If Not String.IsNullOrEmpty(path) AndAlso path.Trim() <> "" Then
                result = path
            End If
        Catch ex As Exception
            WriteMessageDebug("Error GetObjPath: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Gives the Filename property, or for .htaccess pages the .htaccess name from Task.Value7 when
    ''' that is not blank.
    ''' </summary>
    Private Function GetFileName(pageObj As Obj) As String
        Dim result As String = pageObj.Properties("Filename").Value

        Try
            If Not IsHtAccessPage(pageObj) Then
                Return result
            End If

            Dim filename As String = GetHtAccessFileNameOrPath(True, pageObj)
            If Not String.IsNullOrEmpty(filename) AndAlso filename.Trim() <> "" Then
                result = filename
            End If
        Catch ex As Exception
            WriteMessageDebug("Error GetFileName: " & ex.Message)
        End Try

        Return result
    End Function

    Private Function IsHtAccessPage(pageObj As Obj) As Boolean
        Return False
    End Function

#Region "Publish Data JSON File"

    ''' <summary>
    ''' When DataExchangeEnable is on, sends the data-exchange JSON files of one page to the web's
    ''' live folder. For example, id 57 is read as "57.json" from the local folder. The ids that
    ''' transferred are logged as published.
    ''' </summary>
    Private Sub PublishDataExchangeJsonFile(ByVal web As Web, ByVal pageId As String)
        If Not UtilCommon.IsSettingTrue("DataExchangeEnable") Then
            Return
        End If

        WriteMessage("Transfer DataExchange Json Files for Page " & pageId)

        'Local Path
        Dim localPath As String = Utility.GetSettingValue("DataExchangePath").Trim().Replace("/", "\").Trim("\".ToCharArray()).Trim()

        'Live Path
        Dim livePath As String = web.Properties("DataExchangePath").Value.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim()
        ' The local folder is the application root plus the DataExchangePath setting, with slashes
        ' normalised and trimmed.
        Dim sourceFolder As String = String.Format("{0}\{1}\", HttpContext.Current.Server.MapPath("~"), localPath)

        ' Transfer Json Files
        Dim fileIds As List(Of Integer) = GetDataExchangeContainerIds(pageId)
        If fileIds.Count() > 0 Then
            WriteMessage(String.Format("Total Files: {0}", fileIds.Count()))

            Dim exten As String = ".json"
            Dim protocol As String = web.TransferProtocol
            ' The target is the web's FtpPath plus its own DataExchangePath property and a
            ' trailing slash.
            Dim destPath As String = String.Format("{0}{1}/", web.FtpPath, livePath)
            Dim publishIds As New List(Of Integer)
            For Each fileId As Integer In fileIds
                Dim fileName As String = String.Format("{0}{1}", fileId, exten)
                Dim sourcePath As String = Path.Combine(sourceFolder, fileName)
                Try
                    WriteMessage(String.Format("Transfer file: {0}", sourcePath))
                    If IO.File.Exists(sourcePath) Then
                        ' The web's own TransferProtocol is used here, and the connection stays
                        ' open for the next file.
                        Dim transferResult As Boolean = TransferFile(sourcePath, destPath, fileName, protocol, False)
                        If transferResult Then
                            publishIds.Add(fileId)
                        End If
                    Else
                        WriteMessage("File not exist")
                    End If
                Catch ex As Exception
                    WriteMessageDebug(String.Format("Transfer DataExchange file {0} Error: {1}", sourcePath, ex.Message))
                End Try
            Next

            If publishIds.Count > 0 Then
                Dim ids As String() = publishIds.Select(Function(id As Integer) id.ToString()).ToArray()
                ' Only ids that transferred are recorded, together with their live server URL and
                ' live path.
                Dim serverUrl As String = String.Format("{0}/{1}/", web.LiveServer, livePath)
                Dim path As String = String.Format("{0}{1}/", web.LivePath, livePath)
                DataExchange.SaveActionLog(0, web.Id, String.Join(",", ids), serverUrl, path, exten, ExchangeActionStatus.Published, Nothing, Nothing, Nothing)
            End If
        Else
            WriteMessage("No Files to transfer")
        End If
    End Sub


    ''' <summary>
    ''' Reads the container ids for the given page id from udsp_UNDA_Get_DataExchange_ContainerIds.
    ''' On error it returns what was read so far, possibly nothing.
    ''' </summary>
    Private Function GetDataExchangeContainerIds(ByVal pageId As String) As List(Of Integer)
        Dim result As New List(Of Integer)()
        Try
            Dim params() As SqlParameter = New SqlParameter(0) {}
            params(0) = New SqlParameter("@ObjIds", pageId)

            Using sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Get_DataExchange_ContainerIds", params)
                Do While sdr.Read
                    result.Add(sdr.GetInt32(0))
                Loop
            End Using
        Catch ex As Exception
            WriteMessageDebug("GetDataExchangeContainerIds failure: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' When DataExchangeEnable is on, sends the JSON files of data-exchange ids due for deletion on
    ''' this web. The ids that transferred are then marked with SetToDelete.
    ''' </summary>
    Private Sub DeleteDataExchangeJsonFile(ByVal web As Web)
        If Not UtilCommon.IsSettingTrue("DataExchangeEnable") Then
            Return
        End If

        WriteMessage("Transfer DataExchange Json Files for Deleting")

        'Local Path
        Dim localPath As String = Utility.GetSettingValue("DataExchangePath").Trim().Replace("/", "\").Trim("\".ToCharArray()).Trim()

        'Live Path
        Dim livePath As String = web.Properties("DataExchangePath").Value.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim()
        Dim sourceFolder As String = String.Format("{0}\{1}\", HttpContext.Current.Server.MapPath("~"), localPath)

        ' Transfer Json Files
        Dim fileIds As List(Of Integer) = GetDataExchangeDeletedIds(web.Id)
        If fileIds.Count() > 0 Then
            WriteMessage(String.Format("Total Files: {0}", fileIds.Count()))

            Dim exten As String = ".json"
            Dim protocol As String = web.TransferProtocol
            Dim destPath As String = String.Format("{0}{1}/", web.FtpPath, livePath)
            Dim deletedIds As New List(Of Integer)
            For Each fileId As Integer In fileIds
                Dim fileName As String = String.Format("{0}{1}", fileId, exten)
                Dim sourcePath As String = Path.Combine(sourceFolder, fileName)
                Try
                    WriteMessage(String.Format("Transfer file: {0}", sourcePath))
                    If IO.File.Exists(sourcePath) Then
                        Dim transferResult As Boolean = TransferFile(sourcePath, destPath, fileName, protocol, False)
                        If transferResult Then
                            deletedIds.Add(fileId)
                        End If
                    Else
                        WriteMessage("File not exist")
                    End If
                Catch ex As Exception
                    WriteMessageDebug(String.Format("Transfer DataExchange file {0} Error: {1}", sourcePath, ex.Message))
                End Try
            Next

            If deletedIds.Count > 0 Then
                Dim ids As String() = deletedIds.Select(Function(id As Integer) id.ToString()).ToArray()
                DataExchange.SetToDelete(0, web.Id, String.Join(",", ids))
            End If
        Else
            WriteMessage("No Files to transfer")
        End If
    End Sub

    ''' <summary>
    ''' Reads the ids pending deletion for this client and web; on error it returns what was read so
    ''' far.
    ''' </summary>
    Private Function GetDataExchangeDeletedIds(ByVal webId As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)()
        Try
            Dim params() As SqlParameter = New SqlParameter(1) {}
            params(0) = New SqlParameter("@ClientId", Utility.GetClientIdFromCuSetting())
            params(1) = New SqlParameter("@WebId", webId)

            Using sdr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Get_DataExchange_DeleteIds", params)
                Do While sdr.Read
                    result.Add(sdr.GetInt32(0))
                Loop
            End Using
        Catch ex As Exception
            WriteMessageDebug("GetDataExchangeDeletedIds failure: " & ex.Message)
        End Try

        Return result
    End Function

#End Region

#Region "Publish Data Resource JSON File"

    ''' <summary>
    ''' When DataResourceEnable is on, sends the resource JSON files referenced by the published
    ''' pages. Files missing locally have their sync state reset. When files were sent, the code
    ''' calls the external exchange service and resets their sync state only if that call succeeds.
    ''' Errors are only logged.
    ''' </summary>
    Private Sub PublishDataResourceJsonFile(ByVal web As Web, ByVal pageIds As String)
        Try
            If Not UtilCommon.IsSettingTrue("DataResourceEnable") Then
                Return
            End If

            WriteMessage("Transfer Resource Json Files for Page ")

            'Local Path
            Dim localPath As String = web.Properties("DataResourceLocalPath").Value.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim()
            ' The web's DataResourceLocalPath property is used first; only when it is empty does
            ' the DataResourcePath setting apply.
            If String.IsNullOrEmpty(localPath) Then
                localPath = Utility.GetSettingValue("DataResourcePath").Trim().Replace("/", "\").Trim("\".ToCharArray()).Trim()
            End If

            'Live Path
            Dim livePath As String = web.Properties("DataResourcePath").Value.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim()
            Dim sourceFolder As String = String.Format("{0}\{1}\", HttpContext.Current.Server.MapPath("~"), localPath)

            ' Transfer Json Files
            Dim externalService As String = String.Empty
            ' pageIds is the comma list built in PublishPage, leading comma included.
            Dim fileIds As List(Of Integer) = UtilPublishCheck.GetReferenceChildrenIdsForSync(pageIds, Utility.GetClientIdFromCuSetting(), web.Id, ExchangeActionStatus.None)
            If fileIds.Count() > 0 Then
                Dim exten As String = ".json"
                Dim protocol As String = web.TransferProtocol
                Dim destPath As String = String.Format("{0}{1}/", web.FtpPath, livePath)
                Dim publishIds As New List(Of Integer)
                Dim publishFailIds As New List(Of Integer)
                For Each fileId As Integer In fileIds
                    Dim fileName As String = String.Format("{0}{1}", fileId, exten)
                    Dim sourcePath As String = Path.Combine(sourceFolder, fileName)
                    Try
                        WriteMessage(String.Format("Transfer file: {0}", sourcePath))
                        If IO.File.Exists(sourcePath) Then
                            Dim transferResult As Boolean = TransferFile(sourcePath, destPath, fileName, protocol, False)
                            If transferResult Then
                                publishIds.Add(fileId)
                            End If
                        Else
                            ' A missing local file counts as a failure rather than a skip.
                            publishFailIds.Add(fileId)
                            WriteMessage("File not exist")
                        End If
                    Catch ex As Exception
                        WriteMessageDebug(String.Format("Transfer Resource file {0} Error: {1}", sourcePath, ex.Message))
                    End Try
                Next

                If publishFailIds.Count > 0 Then
                    Dim delimiter As String = ","
                    Dim ids As String = String.Join(delimiter, publishFailIds.Select(Function(id As Integer) id.ToString()).ToArray())
                    ' Missing files have their sync state reset right away.
                    UtilPublishCheck.ResetReferenceSync(ids, Utility.GetClientIdFromCuSetting(), web.Id, False, True)
                End If

                If publishIds.Count > 0 Then
                    Dim delimiter As String = ","
                    Dim ids As String = String.Join(delimiter, publishIds.Select(Function(id As Integer) id.ToString()).ToArray())
                    externalService = ids
                    Dim wc As New WebClient()
                    Dim externalServiceSetting As String = Utility.GetSettingValue("ExternalServiceJsonExchange")
                    Dim wcUrl As String
                    ' An absolute setting starting with "http" is used as is. Otherwise it is
                    ' appended to the web's live server and live path.
                    If (externalServiceSetting.StartsWith("http", StringComparison.OrdinalIgnoreCase)) Then
                        wcUrl = externalServiceSetting
                    Else
                        wcUrl = String.Format("{0}{1}{2}", web.LiveServer, web.LivePath, externalServiceSetting)
                    End If

                    Try
                        wc.DownloadString(wcUrl)
                        ' If the service call fails, the sent ids keep their sync state.
                        UtilPublishCheck.ResetReferenceSync(externalService, Utility.GetClientIdFromCuSetting(), web.Id, False, True)
                    Catch ex As Exception
                        WriteMessageDebug(String.Format("Transfer Resource Trigger external service Error: {0}", ex.Message))
                    End Try
                End If
            Else
                WriteMessageDebug("No Resource json files to transfer")
            End If
        Catch ex As Exception
            WriteMessageDebug(String.Format("Transfer Resource Error: {0}", ex.Message))
        End Try
    End Sub

#End Region

End Class
