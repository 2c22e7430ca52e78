#Region " Imports "
Imports System
Imports System.Web
Imports Renmenex.ContentUpdate
Imports Renmenex.MessageHandler
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Web.UI
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports System.IO
Imports System.Data
Imports Renmenex.ContentUpdate.UI.CUControls
Imports System.Text
Imports Renmenex.ContentUpdate.UI.ContentPropertiesUtility
Imports System.Data.SqlClient
Imports Renmenex.Utility.ConstantsUtility
Imports Renmenex.Contact
Imports System.Web.UI.Page
Imports Renmenex.ContentUpdate.UI.UtilFile
Imports Renmenex.ContentUpdate.UI.MetadataUtility
Imports Renmenex.ContentUpdate.UI.ContentPropertyChangedUtility
#End Region

Partial Public Class fileupload
    Inherits System.Web.UI.Page

#Region "Add new file"
    ''' <summary>
    ''' Uploads the posted file under a name that is new in its folder and saves it through
    ''' SaveFile. It then records the file with Insert_CubFile, updates the usage count of the file
    ''' the object held before, updates the status and rebinds the choose list. SaveFile must
    ''' succeed first: an empty return exits before any database record is written. Any exception
    ''' only shows the upload-failed label. Steps that completed before the exception are not
    ''' undone.
    ''' </summary>
    Private Sub NewNameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewNameButton.Click
        Dim fileName As String = String.Empty
        Dim count As Integer = 1
        ' Nothing runs unless the request carried a posted file.
        If filefield.PostedFile IsNot Nothing Then
            Try
                'Retrieve clicked file object based on the name of clicked file property
                'Store path of clicked file here to compare later
                'Prevent case that user click upload file in wrong file link
                Dim clickedFileName As String = File.Properties.Item("filename").Value
                Dim fname As String = filefield.Value
                Dim postedFile As HttpPostedFile = filefield.PostedFile
                Dim path As Object = File.Properties.Item("templatepath").Value
                ' Integer divided by Integer gives a Double in VB, so the size is kept in units of
                ' 1000 bytes with fractions. For example, 2500 bytes gives 2.5.
                Dim fileSize As Decimal = postedFile.ContentLength / 1000
                Dim fileType As String = System.IO.Path.GetExtension(postedFile.FileName)
                ' The extension is stored without its dot, for example ".PDF" becomes "PDF". A
                ' name with no extension leaves this empty.
                If fileType.Length > 0 Then fileType = fileType.Replace(".", "")
                'Get par of the name doesn't contain the path (i.e the real name of uploading file)
                Dim uploadingFileName As String = System.IO.Path.GetFileName(postedFile.FileName)
                ' This is the physical folder behind templatepath. The loop below tests clashing
                ' names against it.
                Dim fpath As String = Server.MapPath(CType(path, String))
                ' The posted name is first reduced to its file part, then passed through
                ' GetValidFilename. Only after that is a counter added.
                uploadingFileName = UtilCommon.GetValidFilename(uploadingFileName, "file", False)
                'Find the name of the new file to store in the temp folder
                If File.FileStore = FileStoreStatus.database Then
                    'Change file name following database filenaming rules
                    fileName = DBFile.GetNewFileName(CType(path, String), uploadingFileName, fileType)
                Else
                    ' For disk storage, a counter is put before every dot until no file of that
                    ' name exists. For example, "report.pdf" becomes "report1.pdf", and then
                    ' "report2.pdf" if that name is taken. "a.b.pdf" becomes "a1.b1.pdf", and
                    ' "readme" becomes "readme1". Numbering starts at 1, so even a name that does
                    ' not clash gets a counter.
                    Do
                        fileName = If(uploadingFileName.Contains("."), uploadingFileName.Replace(".", count & "."), uploadingFileName & count)
                        count = count + 1
                    Loop While IO.File.Exists(fpath & fileName)
                End If

                'Get refer filename
                Dim referFileName As String = String.Empty

                ' Names with non-ASCII characters get a refer name from GetUniqueReferFilename,
                ' built from the original posted name. Otherwise the refer name is the stored name
                ' itself.
                If UtilCommon.HaveNonASCIIChar(postedFile.FileName) Then
                    referFileName = GetUniqueReferFilename(CType(path, String), _
                                                           System.IO.Path.GetFileName(postedFile.FileName))
                Else
                    'File name can contains only ASCII character, refer filename now is actually file name
                    referFileName = fileName
                End If

                ' The box shows the stored name without its last extension. A name with no dot
                ' makes LastIndexOf return -1 and Substring throw. The Catch turns that into the
                ' upload-failed message.
                FilenameBox.Text = fileName.Substring(0, fileName.LastIndexOf("."))

                'Changed extension display as concatenation of name and refer
                FiletypeLiteral.Text = fileName.Substring(fileName.LastIndexOf(".")) + UtilCommon.DisplayReferFilename(uploadingFileName, referFileName)

                Dim tempFileName As String = Me.File.FileName

                'When saving new file, this value must be available
                'After save file result, save cub_file here

                If SaveFile(fileName) = String.Empty Then Exit Sub

                ' This runs after SaveFile has changed the file name, size, type and legend
                ' properties. The status change therefore covers the new values.
                ContainerEditor.ChangeAllStatus(File)

                'Add new file to database
                Insert_CubFile(fileName, referFileName, fileType, fileSize)

                ' clickedFileName was read before SaveFile overwrote the file properties. The
                ' usage count is therefore updated for the file the object pointed to before this
                ' upload.
                UpdateUsageCountForOldFile(clickedFileName)

                'Update status
                UpdateStatus_CubFile(fileName)

                'Check if FLASHVIEWER is on, enable Convert to PDF Viewer button
                ShowHideFlashViewer(fileName)

                ' Rebinds the choose-tab list from page 0, sorted by filename ascending, with tab
                ' index 0.
                BindFiles(pagCTList, 0, "filename", "ASC", 0)

                'Assign default values for generic ContentProperty. E.q: Risk-Group=2(Interne Gründe)
                ContentPropertiesUtility.SetDefaultPropertyValuesToDocument(File)

                ' RefreshOpener only fills ClientScriptString. Nothing is sent to the browser
                ' until MakeRefreshing registers it.
                RefreshOpener()
                ' FileName is set by now, so the Change tab becomes enabled.
                EnableDisableChangeTab()

                'Reset PDF checkbox options
                ShowHidePdfCheckboxes()
                DefaultCheckedPdfCheckboxes()
            Catch ex As Exception
                ' The exception text is discarded. The user sees only the labelled failure
                ' message.
                message.Text = CULabelling.getString("UploadFileFailedMessage")
            End Try
        End If


    End Sub

#End Region

#Region "SaveFile"

    ''' <summary>
    ''' Checks the extension, then writes the upload either into the database through DBFile or to
    ''' disk under the template folder. It updates the file object's size, type, name, legend and
    ''' date, marks every relation as changed and flags published pages that used the old name. It
    ''' returns the stored name. It returns String.Empty only for a rejected extension, and the
    ''' caller relies on that to stop. A failed database save still returns the name.
    ''' </summary>
    Private Function SaveFile(ByVal filename As String) As String
        Dim objFile As HttpPostedFile = filefield.PostedFile
        'get current path
        Dim path As String = Server.MapPath(File.Properties.Item("templatepath").Value)
        ' Adds a trailing backslash so that path & filename forms a full path.
        If Not path.EndsWith("\") Then path = path & "\"
        Dim uploadFileLength As Integer
        'store ActionType \document\image ...
        Dim contenttype As String = objFile.ContentType
        'store extension of file as XLS, DOC ...
        Dim fileExt As String = System.IO.Path.GetExtension(objFile.FileName)
        'check file type is JAva, Doc..Determine if file type can be uploaded or not
        uploadFileLength = objFile.ContentLength
        ' A blocked extension skips all saving and property changes. It goes straight to the
        ' not-supported message and the empty return.
        If FileTypeTest(fileExt) Then
            ' The old name is taken before File.FileName is replaced further down.
            ' ChangePublishedPagesToDeleteStatus needs both the old name and the new one.
            Dim oldFileName As String = File.Properties.Item("Filename").Value
            If File.FileStore = FileStoreStatus.database Then
                ' The buffer is sized to exactly ContentLength bytes. The whole upload is read
                ' into it and stored as the record's File content.
                Dim DBFile As New DBFile
                ' create buffer to write
                Dim mBuffer(uploadFileLength - 1) As Byte

                DBFile.Filename = filename
                DBFile.Path = File.Properties.Item("templatepath").Value
                ' Same dot removal as for the file object's filetype property. For example,
                ' ".docx" becomes "docx".
                DBFile.Filetype = fileExt.Replace(".", "").Trim
                DBFile.Size = uploadFileLength
                DBFile.Counter = 0
                DBFile.ContentType = contenttype
                DBFile.CreationDate = DateTime.Now
                Try
                    'Read from uploaded file into the buffer
                    objFile.InputStream.Read(mBuffer, 0, uploadFileLength)
                    DBFile.File = mBuffer
                    DBFile.Save()
                    File.Properties.Item("Date").Value = DBFile.CreationDate.ToString
                Catch ex As Exception
                    ' A database error is shown in the ChooseTabLink text. Execution then
                    ' continues: properties are still updated and the name is returned.
                    ChooseTabLink.Text = ex.Message
                End Try
            Else
                ' The name was chosen so that no file with it exists yet. The saved file is then
                ' opened through CFileInfo to read its author and modification date into the
                ' properties.
                objFile.SaveAs(path & filename)
                Dim ff As New DetailFileInfo.CFileInfo(path & filename)
                'Clean up author value
                File.Properties.Item("Author").Value = UtilFile.CleanUpFileAuthor(ff.FileAuthor)
                File.Properties.Item("Date").Value = CStr(ff.FileModificationDate)
            End If
            ' Stored in whole units of 1000 bytes. CInt rounds halves to even, so 2500 bytes gives
            ' 2 and 3500 bytes gives 4.
            File.Properties.Item("size").Value = CType(CInt(uploadFileLength / 1000), String)
            File.Properties.Item("filetype").Value = fileExt.Replace(".", "")
            File.FileName = filename
            ' The legend text is stored with special characters converted to HTML entities.
            File.Properties.Item("Legend").Value = UtilCommon.ConvertSpecialCharacterToHtmlEntites(Legend.Text, False)
            'In a change state to keep file notification
            For Each r As Relation In File.Relations
                ' Every relation of the file is set to Changed.
                r.Status = ContentUpdate.RelationStatus.Changed
            Next
            Dim path2 As String = File.Properties("Path").Value

            ' The same Path property value is passed as both the old and the new path. Only the
            ' file name differs between them.
            UtilCommon.ChangePublishedPagesToDeleteStatus(File.Id, File.ClassId, oldFileName, path2, filename, path2)
            message.Text = filename & " " & CULabelling.getString("UploadedLabel")
        Else
            ' The message joins two labels around the extension including its dot, for example
            ' ".exe".
            message.Text = CULabelling.getString("TheLabel") & " " & fileExt & " " & CULabelling.getString("FormatNotSupportedMessage")
            Return String.Empty

        End If
        Return filename
    End Function
#End Region

#Region "File Delete"

    ''' <summary>
    ''' Removes the file from the object in the current language. It deletes the matching link rows,
    ''' recounts usage for each linked file, clears the file properties and the form fields, then
    ''' sends the refresh script.
    ''' </summary>
    Private Sub delete_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteButton.ServerClick
        ' The name is captured before FileName is cleared below. UpdateStatus_CubFile still
        ' receives the file that was removed.
        Dim fileName As String = Me.File.FileName

        'need delete the reference item in cub_cubobject and cub_cubfile
        For Each cubFileObj As CubFileObject In CubFileObject.LoadByObjId(File.Id)
            ' Links in other languages are kept. Only rows whose ObjLang equals the file's
            ' LanguageCode are deleted.
            If cubFileObj.ObjLang <> File.LanguageCode Then Continue For
            cubFileObj.Delete()

            Dim cubFile As New CubFile
            ' The usage count is updated after the link row is deleted, so the deleted link is not
            ' counted.
            cubFile.UpdateUsageCount(cubFileObj.CubFileId)
        Next

        Me.File.FileName = ""
        File.Properties.Item("size").Value = ""
        File.Properties.Item("filetype").Value = ""
        File.Properties.Item("Legend").Value = ""
        Legend.Text = ""
        File.Properties.Item("Author").Value = ""
        File.Properties.Item("Date").Value = ""
        FilenameBox.Text = ""
        UploadProperties.Visible = False
        ' Runs after all properties are cleared, so the status change applies to the emptied
        ' object.
        ContainerEditor.ChangeAllStatus(File)
        UpdateStatus_CubFile(fileName)

        RefreshOpener()
        ' Unlike the upload handler, this handler registers the script itself through
        ' MakeRefreshing.
        MakeRefreshing()
    End Sub

#End Region

#Region "Refresh opener"
    ''' <summary>
    ''' Refresh referring dialog(OPENER) with current uploaded filename
    ''' </summary>
    Public Sub RefreshOpener(ByVal previewFileUrl As String, ByVal liveFileUrl As String)
        Dim fileExtension As String = String.Empty

        ' The string is "true" or "false". It is placed unquoted into the script as a JavaScript
        ' boolean.
        Dim reloadOpenerStatus As String = ReloadOpener()

        ' FiletypeLiteral holds the extension followed by the refer display text (set in
        ' NewNameButton_Click). Removing the extension's length leaves only the appended refer
        ' text. File names of four characters or fewer get no suffix.
        If Me.File.FileName.Length > 4 Then fileExtension = FiletypeLiteral.Text.Remove(0, System.IO.Path.GetExtension(Me.File.FileName).Length)

        ' Without a preview URL, the script gets the name plus the refer suffix and empty URLs.
        ' With one, it gets the plain name and both URLs.
        If String.IsNullOrEmpty(previewFileUrl) Then
            ClientScriptString = "refreshOpener('" & Me.File.FileName & fileExtension & "', '', ''," & reloadOpenerStatus & ");"
        Else
            ClientScriptString = "refreshOpener('" & Me.File.FileName & "', '" & previewFileUrl & "', '" & liveFileUrl & "'," & reloadOpenerStatus & ");"
        End If
    End Sub

    ''' <summary>
    ''' Check if current loaded page in Metadata editor
    ''' </summary>
    ''' <returns>true: reload opener; false: don't reload opener</returns>
    Public Function ReloadOpener() As String
        ' Returns a JavaScript literal string, not a Boolean. RefreshOpener inserts it directly
        ' into the script call.
        Dim reloadOpenerStatus As String = "false"

        If UtilCommon.IsActiveContentProperty(File) = True Then reloadOpenerStatus = "true"

        Return reloadOpenerStatus
    End Function

    Public Sub RefreshOpener()
        ' With empty URLs, RefreshOpener takes its branch that appends the refer suffix to the
        ' name.
        RefreshOpener("", "")
    End Sub
#End Region


#Region "MakeRefreshing"

    Public Sub MakeRefreshing()
        ' The key "Refresh_script" is fixed. A second registration with the same key in the same
        ' request is ignored by ScriptManager.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "Refresh_script", ClientScriptString, True)
    End Sub

#End Region


    ''' <summary>
    ''' Returns False only when the extension, with leading dots trimmed and lowercased, equals an
    ''' entry of the blocked list. For example, ".ASPX" becomes "aspx" and is rejected, while ".pdf"
    ''' passes. An empty extension always passes.
    ''' </summary>
    Function FileTypeTest(ByVal fileType As String) As Boolean
        Dim verboten As String
        Dim verboteneArray() As String
        Dim verbotenerTypeLvP As Integer
        Dim returnValue As Boolean = True

        If fileType = "" Then
        Else
            ' A comma-separated list of blocked extensions, lowercase and without dots. To block
            ' another extension, add it to this list.
            verboten = "asa,asax,ascx,ashx,asmx,asp,aspx,axd,ade,adp,bas,bat,cer,chm,cfm,cmd,com,config,cpl,crt,cshtml,exe,hlp,hta,inf,ins,isp,js,jse,jsp,lnk,mda,mde,mdz,msc,msi,msp,mst,pcd,php,php3,pif,reg,scr,sct,shs,shtml,stm,svc,url,vb,vbe,vbhtml,vbs,wsc,wsf,wsh"
            verboteneArray = verboten.Split(",".ToCharArray)
            For verbotenerTypeLvP = 0 To UBound(verboteneArray)
                If verboteneArray(verbotenerTypeLvP) = LCase(fileType.TrimStart("."c)) Then
                    returnValue = False
                    Exit For
                End If
            Next verbotenerTypeLvP
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the lowercased type when it is in the icon list and "dok" otherwise. Leading dots
    ''' are not trimmed here. For example, "PDF" gives "pdf", while ".pdf" and "png" both give
    ''' "dok".
    ''' </summary>
    Function FileIconTest(ByVal FileType As String) As String
        Dim Erlaubt As String
        Dim ErlaubteArray() As String
        Dim ErlaubterTypeLvP As Integer
        Dim returnValue As String

        returnValue = "dok"
        If FileType = "" Then
        Else
            Erlaubt = "vcard,doc,dok,dot,eps,gif,jpg,pdf,ppt,tif,xls,xlt,mpt,xml,zip"
            ErlaubteArray = Erlaubt.Split(",".ToCharArray)
            For ErlaubterTypeLvP = 0 To UBound(ErlaubteArray)
                If ErlaubteArray(ErlaubterTypeLvP) = LCase(FileType) Then
                    returnValue = ErlaubteArray(ErlaubterTypeLvP)
                    Exit For
                End If
            Next ErlaubterTypeLvP
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' The confirmation button acts on the active view. In view 0 it marks the matching database
    ''' file record as deleted and redirects. In view 2 it removes an unused file from disk and
    ''' hides its record, or reports that the file is in use.
    ''' </summary>
    Protected Sub DeleteOKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteOKButton.Click
        If Views.ActiveViewIndex = 0 Then
            Dim findByNameFile As New DBFile
            findByNameFile.Path = File.Properties.Item("templatepath").Value
            findByNameFile.Filename = DeleteOKButton.CommandArgument

            findByNameFile.Search()
            ' An ID greater than 0 means Search found a record for this path and name.
            If findByNameFile.ID > 0 Then
                findByNameFile.Deleted = True
                findByNameFile.Update()
            End If
            DeleteDiv.Visible = False
            ' Redirecting with endResponse True ends the request here. The query flag
            ' "&delete=true" is replaced with "&setFile=false" in the new address.
            Response.Redirect(Request.Url.PathAndQuery.Replace("&delete=true", "&setFile=false"), True)
            ViewPanel.Update()

            Exit Sub
        ElseIf Views.ActiveViewIndex = 2 Then

            Dim okButton As System.Web.UI.WebControls.Button = sender
            Dim filePath() As String
            ' The argument has the form "name|page|sortExpression|sortDirection". Parts 0, 2 and 3
            ' are decoded with Base64Decode2, and part 1 is the plain page index.
            filePath = okButton.CommandArgument.Split("|"c)
            Dim fileName As String = Utility.Base64Decode2(filePath(0))


            Dim currentPageInGrid As Integer = 0
            ' An unparsable page index leaves currentPageInGrid at 0.
            Integer.TryParse(filePath(1), currentPageInGrid)
            Dim sortedExpressionInGrid As String = Utility.Base64Decode2(filePath(2))
            Dim sortedDirectionInGrid As String = Utility.Base64Decode2(filePath(3))
            Dim pathString As String = ""
            Dim path As String = File.Properties.Item("templatepath").Value
            Dim cubFile As New CubFile
            cubFile.LoadByFilePath(path, fileName, File.FileStore)

            ' Only files that FileIsUnused reports for this FileID are archived, deleted and
            ' hidden. Files in use keep their disk file and record.
            If cubFile.FileIsUnused(cubFile.FileID) Then

                If File IsNot Nothing Then
                    Dim folderpath = Server.MapPath(path)
                    pathString = Utility.AddLastSlash(folderpath) & fileName
                    'Find out and archive the file
                    UtilCommon.ArchiveFile(pathString, fileName)
                    If IO.File.Exists(pathString) Then
                        Try
                            IO.File.Delete(pathString)
                        Catch ex As Exception

                        End Try
                    End If
                End If

                ' The record is kept with Hide set, and with Inused and Disabled cleared. The row
                ' is not removed.
                If cubFile.FileID > 0 Then
                    ' delete this file by setting hide = 1
                    cubFile.Inused = False
                    cubFile.Disabled = False
                    cubFile.Hide = True
                    cubFile.Update()
                End If

                ' Rebinding with the decoded page and sort keeps the grid at the position the user
                ' was on.
                BindFiles(pagDelete, currentPageInGrid, sortedExpressionInGrid, sortedDirectionInGrid, 1)
                DeleteDiv.Visible = False
                updDeleteView.Update()
            Else
                BindFiles(pagDelete, currentPageInGrid, sortedExpressionInGrid, sortedDirectionInGrid, 1)
                ' The dialog becomes a notice with only an OK button. CancelDeleteButton_Click
                ' restores the OK button and the labels.
                DeleteOKButton.Visible = False
                CancelDeleteButton.Text = CULabelling.getString("OKButton")
                DeleteLabel.InnerText = CULabelling.getString("FileIsInUsed")
                DeleteDiv.Visible = True
                updDeleteView.Update()
            End If
        End If
    End Sub
#Region "FLASHVIEWER"
    Protected Sub btnFlashViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Conversion is requested only when the file object has a FLASHVIEWER property.
        If File.Properties.Contains("FLASHVIEWER") Then
            SendPDFConvertRequest(File)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Resets the dialog texts and the OK button that the in-use branch of DeleteOKButton_Click
    ''' changed.
    ''' </summary>
    Protected Sub CancelDeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelDeleteButton.Click
        DeleteDiv.Visible = False
        DeleteOKButton.Visible = True
        DeleteOKButton.Text = CULabelling.getString("OKButton")
        CancelDeleteButton.Text = CULabelling.getString("CancelButton")
        DeleteLabel.InnerText = CULabelling.getString("DeleteFileLabel")
        updDeleteView.Update()
    End Sub

    ''' <summary>
    ''' Show the Convert to PDF Viewer button for PDF files and enable it when layout and output path are set
    ''' </summary>
    ''' <param name="fileName">file name which need to convert to PDF Viewer</param>
    Private Sub ShowHideFlashViewer(ByVal fileName As String)
        ' The button shows when ".pdf" sits at the last four characters, in any case. For example,
        ' "Report.PDF" has length 10, and LastIndexOf gives 6, which equals 10 - 4.
        If fileName.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = fileName.Length - 4 Then
            btnFlashViewer.Visible = True
        Else
            btnFlashViewer.Visible = False
        End If

        ' The button is enabled only when both layout and OutputSwfPath are non-empty.
        If Not File.Properties.Item("layout").Value = "" AndAlso Not File.Properties("OutputSwfPath").Value = "" Then
            btnFlashViewer.Disabled = False
        Else
            btnFlashViewer.Disabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enable Change tab if current CubFile is having filename
    ''' </summary>
    Private Sub EnableDisableChangeTab()
        ' The Change tab is enabled only while the file object has a file name.
        If File.FileName = "" Then
            ChangeTabLink.Enabled = False
        Else
            ChangeTabLink.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Index 0 is the choose view, 1 the change view, 2 the delete view, and any other value the
    ''' disable view. Each list view binds search conditions and files with its own tab index: the
    ''' choose view uses 0, the delete view 1 and the disable view 2. These match
    ''' UploadTypeFileDirectory, so view index 2 uses tab index 1. The Change tab state and the
    ''' visibility are set first for every view.
    ''' </summary>
    Private Sub SetView(ByVal index As Integer)
        EnableDisableChangeTab()
        SetVisibility()
        If index = 0 Then
            Views.ActiveViewIndex = 0
            DeleteTab.Attributes.Item("class") = "passivetab"
            ChooseTab.Attributes.Item("class") = "activetab"
            DisableTab.Attributes.Item("class") = "passivetab"
            ChangeTab.Attributes.Item("class") = "passivetab"
            BindSearchConditions(0)
            BindFiles(pagCTList, 0, "filename", "ASC", 0)
        ElseIf index = 1 Then
            Views.ActiveViewIndex = 1
            DeleteTab.Attributes.Item("class") = "passivetab"
            ChooseTab.Attributes.Item("class") = "passivetab"
            DisableTab.Attributes.Item("class") = "passivetab"
            ChangeTab.Attributes.Item("class") = "activetab"
            ' The change view reloads CurrentCubFileID before InitChangeView uses it.
            CurrentCubFileID = LoadCubFileID()
            InitChangeView()
        ElseIf index = 2 Then
            Views.ActiveViewIndex = 2
            ChooseTab.Attributes.Item("class") = "passivetab"
            DeleteTab.Attributes.Item("class") = "activetab"
            DisableTab.Attributes.Item("class") = "passivetab"
            ChangeTab.Attributes.Item("class") = "passivetab"
            BindSearchConditions(1)
            BindFiles(pagDelete, 0, "filename", "ASC", 1)
        Else
            Views.ActiveViewIndex = 3
            ChooseTab.Attributes.Item("class") = "passivetab"
            DeleteTab.Attributes.Item("class") = "passivetab"
            DisableTab.Attributes.Item("class") = "activetab"
            ChangeTab.Attributes.Item("class") = "passivetab"
            BindSearchConditions(2)
            BindFiles(pagDisable, 0, "filename", "ASC", 2)
        End If
        ' Refreshes the update panel that holds the views, so the tab change is sent back in a
        ' partial postback.
        ViewPanel.Update()
    End Sub

    Protected Sub ChooseTabLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChooseTabLink.Click
        SetView(0)
    End Sub

    Protected Sub ChangeTabLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChangeTabLink.Click
        SetView(1)
    End Sub

    Protected Sub DeleteTabLink_Click(ByVal sender As Object, ByVal e As EventArgs)
        SetView(2)
    End Sub

    Protected Sub DisableTabLink_Click(ByVal sender As Object, ByVal e As EventArgs)
        SetView(3)
    End Sub

    ''' <summary>
    ''' Lists the files on disk in the template folder that CheckInusedStatus does not report as in
    ''' use. The table is cached in dataTableDeleteFiles. It is rebuilt only when reloadList is True
    ''' or no table is cached yet. Sorting and paging pass False so that they reuse the cached
    ''' table.
    ''' </summary>
    Private Sub InitDeleteView(ByVal reloadList As Boolean)
        Dim fileTable As DataTable
        Dim dataView As DataView
        If reloadList Or dataTableDeleteFiles Is Nothing Then
            ' Get path
            If File Is Nothing Then Exit Sub
            Dim path As String
            path = Server.MapPath(File.Properties("templatepath").Value)

            ' Get current files from disk
            Dim directoryInfo As New IO.DirectoryInfo(path)
            Dim files As New Generic.List(Of IO.FileInfo)
            Dim currentFiles() As IO.FileInfo = directoryInfo.GetFiles
            fileTable = New DataTable
            fileTable.Columns.Add("Name", GetType(String))
            fileTable.Columns.Add("Length", GetType(Integer))
            fileTable.Columns.Add("CreationTime", GetType(DateTime))
            For Each fileItem As IO.FileInfo In currentFiles
                ' CheckInusedStatus compares full paths, so each file's FullName is passed.
                If Not (CheckInusedStatus(directoryInfo.Name, fileItem.FullName)) Then
                    Dim newRow() As Object = {fileItem.Name, fileItem.Length, fileItem.CreationTime}
                    fileTable.Rows.Add(newRow)
                End If
            Next
            dataTableDeleteFiles = fileTable
            ' The page index is reset only when the list is rebuilt. Sorting and paging keep the
            ' current page.
            DocumentGrid.PageIndex = 0
        Else
            fileTable = dataTableDeleteFiles
        End If
        dataView = fileTable.DefaultView
        ' The sort string combines field and direction, for example "Name ASC" or "CreationTime
        ' DESC".
        dataView.Sort = sortExpression & " " & sortDirection
        DocumentGrid.PageSize = 20
        DocumentGrid.DataSource = dataView
        DocumentGrid.DataBind()
        ' Shows the total number of rows, not only the rows on the current page.
        ResultValueLiteral.Text = dataView.Count.ToString
    End Sub

    ''' <summary>
    ''' Names longer than 60 characters show their first 60 followed by "...". Sizes show Length /
    ''' 1000 rounded by CInt, so 1500 bytes shows "2 kb" and 2500 bytes also "2 kb". The download
    ''' link joins TemplateServer, templatepath and the name.
    ''' </summary>
    Protected Sub DocumentsGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGrid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim dataRowView As DataRowView = CType(e.Row.DataItem, DataRowView)
            If dataRowView("Name").ToString.Length > 60 Then
                e.Row.Cells(1).Text = dataRowView("Name").ToString.Substring(0, 60) & "..."
            Else
                e.Row.Cells(1).Text = dataRowView("Name")
            End If
            e.Row.Cells(2).Text = Convert.ToDateTime(dataRowView("CreationTime")).ToShortDateString
            e.Row.Cells(3).Text = CType(CInt(CType(dataRowView("Length"), Integer) / 1000), String) & " kb"
            e.Row.Cells(4).Text = "<a href=""" & File.Web.TemplateServer & File.Properties.Item("Templatepath").Value & dataRowView("Name") & """ target=""_blank"">" & CULabelling.getString("DownloadLabel") & "</a>"

            'get filename from dataview
            Dim hdField As HiddenField = CType(e.Row.FindControl("hdSelectedFileName"), HiddenField)
            ' The hidden field keeps the full name, because the shown cell text may be truncated.
            ' lnkDeleteRow_Click reads it from here.
            hdField.Value = dataRowView("Name")
        End If
    End Sub

    ''' <summary>
    ''' The header cell at sortIndex gets the current direction ("ASC" or "DESC") as its CSS class.
    ''' The styles can then show the sort state.
    ''' </summary>
    Protected Sub DocumentGrid_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGrid.RowCreated
        If e.Row.RowType = DataControlRowType.Header Then
            If Not String.Empty = sortExpression Then
                e.Row.Cells(sortIndex).CssClass = sortDirection
            End If
        End If
    End Sub

    ''' <summary>
    ''' The expression has the form "cellIndex field", for example "2 CreationTime". Sorting again
    ''' on the same field toggles the direction, and a new field starts at ASC. The expression must
    ''' contain a space, because element 1 is read before the empty check.
    ''' </summary>
    Protected Sub DocumentGrid_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles DocumentGrid.Sorting
        Dim tempExpression As String = e.SortExpression.Split(CType(" ", Char()))(1)
        If e.SortExpression <> String.Empty Then
            If tempExpression = sortExpression Then
                If sortDirection = "DESC" Then
                    sortDirection = "ASC"
                Else
                    sortDirection = "DESC"
                End If
            Else
                sortDirection = "ASC"
            End If
        End If
        sortIndex = Convert.ToInt32(e.SortExpression.Split(CType(" ", Char()))(0))
        sortExpression = tempExpression
        ' False reuses the cached table, so only the sort changes.
        InitDeleteView(False)
    End Sub

    Protected Sub DocumentGrid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles DocumentGrid.PageIndexChanging
        DocumentGrid.PageIndex = e.NewPageIndex
        InitDeleteView(False)
    End Sub

    ''' <summary>
    ''' Copies the row's full file name into hdSelectedFileNameInDeleteTab and opens the delete
    ''' confirmation.
    ''' </summary>
    Protected Sub lnkDeleteRow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedLink As LinkButton = CType(sender, LinkButton)
        Dim deleteFileNameField As HiddenField = CType(clickedLink.Parent.FindControl("hdSelectedFileName"), HiddenField)
        If deleteFileNameField IsNot Nothing Then
            hdSelectedFileNameInDeleteTab.Value = deleteFileNameField.Value
            DeleteDiv.Visible = True
            updDeleteView.Update()
        End If

    End Sub
    ''' <summary>
    ''' The in-use list is loaded only once per page instance, and only when folder is set. Later
    ''' calls ignore checkFolder. One leading and one trailing "/" are trimmed, unless the value is
    ''' a single character.
    ''' </summary>
    Private Function CheckInusedStatus(ByVal checkFolder As String, ByVal filename As String)


        If inusedFiles Is Nothing And folder IsNot Nothing Then

            If checkFolder.StartsWith("/") And checkFolder.Length > 1 Then
                checkFolder = checkFolder.Substring(1)
            End If
            If checkFolder.EndsWith("/") And checkFolder.Length > 1 Then
                checkFolder = checkFolder.Substring(0, checkFolder.Length - 1)
            End If

            inusedFiles = New List(Of String)
            Dim dadp As New SqlDataAdapter("udsp_CU_Get_Inused_Files", conn)
            dadp.SelectCommand.CommandType = CommandType.StoredProcedure

            Dim folderPara As New SqlParameter
            folderPara.ParameterName = "@folder"
            folderPara.Value = checkFolder
            dadp.SelectCommand.Parameters.Add(folderPara)

            Dim dtst As New DataSet
            dadp.Fill(dtst)

            For Each dr As DataRow In dtst.Tables(0).Rows
                ' Each entry is folder.FullName joined directly with the filename from the
                ' procedure. It is compared with the full path that InitDeleteView passes in.
                inusedFiles.Add(folder.FullName + dr("filename").ToString())
            Next
        End If

        If inusedFiles.Contains(filename) Then

            Return True
        Else
            Return False
        End If
    End Function

#Region "Disable File"
    ''' <summary>
    ''' Lists the opposite set to the delete view: files on disk whose bare name is in the in-use
    ''' list. The same reload and cache rule applies, using dataTableDisableFiles. Any open
    ''' enable/disable confirmation is closed on each bind.
    ''' </summary>
    Private Sub InitDisableView(ByVal reloadList As Boolean)
        Dim fileTable As DataTable
        Dim dataView As DataView
        If reloadList Or dataTableDisableFiles Is Nothing Then
            ' Get path
            If File Is Nothing Then Exit Sub
            Dim path As String
            path = Server.MapPath(File.Properties.Item("templatepath").Value)

            ' Get current files from disk
            Dim directoryInfo As New IO.DirectoryInfo(path)
            Dim files As New Generic.List(Of IO.FileInfo)
            Dim currentFiles() As IO.FileInfo = directoryInfo.GetFiles
            ' The list is queried again on every rebuild, with the folder's own name as @folder.
            ' It holds bare file names, so it is matched against fileItem.Name.
            Dim inusedFiles As Generic.List(Of String) = GetInusedFiles(directoryInfo.Name)
            fileTable = New DataTable
            fileTable.Columns.Add("Name", GetType(String))
            fileTable.Columns.Add("Length", GetType(Integer))
            fileTable.Columns.Add("CreationTime", GetType(DateTime))
            For Each fileItem As IO.FileInfo In currentFiles
                If inusedFiles.Contains(fileItem.Name) Then
                    Dim newRow() As Object = {fileItem.Name, fileItem.Length, fileItem.CreationTime}
                    fileTable.Rows.Add(newRow)
                End If
            Next
            dataTableDisableFiles = fileTable
            DocumentGridDisable.PageIndex = 0
        Else
            fileTable = dataTableDisableFiles
        End If
        dataView = fileTable.DefaultView
        dataView.Sort = sortExpression & " " & sortDirection
        DocumentGridDisable.PageSize = 20
        DocumentGridDisable.DataSource = dataView
        DocumentGridDisable.DataBind()
        ResultValueLiteralDisable.Text = dataView.Count.ToString
        ' Hiding the confirmation on each rebind means that sorting or paging cancels a pending
        ' enable or disable.
        EnableDisableDiv.Visible = False
        updDisableView.Update()
    End Sub

    Protected Sub DocumentGridDisable_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGridDisable.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim dataRowView As DataRowView = CType(e.Row.DataItem, DataRowView)
            Dim fileName As String = dataRowView("Name")
            If dataRowView("Name").ToString.Length > 60 Then
                e.Row.Cells(1).Text = dataRowView("Name").ToString.Substring(0, 60) & "..."
            Else
                e.Row.Cells(1).Text = fileName
            End If
            e.Row.Cells(2).Text = Convert.ToDateTime(dataRowView("CreationTime")).ToShortDateString
            e.Row.Cells(3).Text = CType(CInt(CType(dataRowView("Length"), Integer) / 1000), String) & " kb"
            e.Row.Cells(4).Text = "<a href=""" & File.Web.TemplateServer & File.Properties.Item("Templatepath").Value & dataRowView("Name") & """ target=""_blank"">" & CULabelling.getString("DownloadLabel") & "</a>"

            'get filename from dataview
            Dim hdField As HiddenField = CType(e.Row.FindControl("hdSelectedFileName"), HiddenField)
            hdField.Value = fileName

            Dim lnkEnableDisableButton As LinkButton = CType(e.Row.FindControl("lnkEnableRow"), LinkButton)
            lnkEnableDisableButton.CommandArgument = fileName
            ' A disabled file gets the command "Enable" and the label "Disabled". Any other file
            ' gets the command "Disable" and the label "Enable". The command name decides which
            ' confirmation lnkEnableRow_Click shows.
            If IsDisabledFile(fileName) Then
                lnkEnableDisableButton.CommandName = "Enable"
                lnkEnableDisableButton.Text = CULabelling.getString("Disabled")
            Else
                lnkEnableDisableButton.CommandName = "Disable"
                lnkEnableDisableButton.Text = CULabelling.getString("Enable")
            End If

            Dim lnkDetail As HtmlAnchor = CType(e.Row.FindControl("lnkDetail"), HtmlAnchor)
            lnkDetail.InnerText = CULabelling.getString("DetailsLabel")
            lnkDetail.HRef = "#"
            ' The detail link passes the language and the Base64-encoded folder name and file name
            ' to the client function showImageDetail.
            lnkDetail.Attributes.Add("onclick", String.Format("javascript:showImageDetail('{0}', '{1}', '{2}');", lang, Utility.Base64Encode(folder.Name), Utility.Base64Encode(fileName)))

        End If
    End Sub
    Protected Sub DocumentGridDisable_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGridDisable.RowCreated
        If e.Row.RowType = DataControlRowType.Header Then
            If Not String.Empty = sortExpression Then
                e.Row.Cells(sortIndex).CssClass = sortDirection
            End If
        End If
    End Sub

    Protected Sub DocumentGridDisable_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles DocumentGridDisable.Sorting
        Dim tempExpression As String = e.SortExpression.Split(CType(" ", Char()))(1)
        If e.SortExpression <> String.Empty Then
            If tempExpression = sortExpression Then
                If sortDirection = "DESC" Then
                    sortDirection = "ASC"
                Else
                    sortDirection = "DESC"
                End If
            Else
                sortDirection = "ASC"
            End If
        End If
        sortIndex = Convert.ToInt32(e.SortExpression.Split(CType(" ", Char()))(0))
        sortExpression = tempExpression
        InitDisableView(False)
    End Sub

    Protected Sub DocumentGridDisable_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles DocumentGridDisable.PageIndexChanging
        DocumentGridDisable.PageIndex = e.NewPageIndex
        InitDisableView(False)
    End Sub
    ''' <summary>
    ''' Prepares the confirmation from the clicked row. The OK button receives the row link's action
    ''' as its CommandName and the full file name from the hidden field as its CommandArgument.
    ''' </summary>
    Protected Sub lnkEnableRow_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim clickedLink As LinkButton = CType(sender, LinkButton)
        ' The selected file name is stored the Hidden field control
        Dim disableFileNameField As HiddenField = CType(clickedLink.Parent.FindControl("hdSelectedFileName"), HiddenField)
        If disableFileNameField IsNot Nothing Then
            If clickedLink.CommandName.Equals("Enable") Then
                EnableDisableQuestionLabel.Text = CULabelling.getString("ConfirmEnableFile")
                EnableDisableOKButton.Text = CULabelling.getString("Enable")
                EnableDisableOKButton.CommandName = "Enable"
                EnableDisableOKButton.CommandArgument = disableFileNameField.Value
            Else
                EnableDisableQuestionLabel.Text = CULabelling.getString("ConfirmDisableFile")
                EnableDisableOKButton.Text = CULabelling.getString("Disable")

                EnableDisableOKButton.CommandName = "Disable"
                EnableDisableOKButton.CommandArgument = disableFileNameField.Value
            End If
            EnableDisableDiv.Visible = True
            updDisableView.Update()
        End If
    End Sub
    ''' <summary>
    ''' Runs the in-use procedure on every call and returns bare file names. Unlike
    ''' CheckInusedStatus, it neither caches the result nor trims the folder argument.
    ''' </summary>
    Private Function GetInusedFiles(ByVal checkFolder As String) As Generic.List(Of String)
        Dim usedFiles As New Generic.List(Of String)
        Dim dadp As New SqlDataAdapter("udsp_CU_Get_Inused_Files", conn)
        dadp.SelectCommand.CommandType = CommandType.StoredProcedure
        Dim folderPara As New SqlParameter
        folderPara.ParameterName = "@folder"
        folderPara.Value = checkFolder
        dadp.SelectCommand.Parameters.Add(folderPara)
        Dim dtst As New DataSet
        dadp.Fill(dtst)
        For Each dr As DataRow In dtst.Tables(0).Rows
            usedFiles.Add(dr("filename").ToString())
        Next
        Return usedFiles
    End Function


#End Region


End Class
