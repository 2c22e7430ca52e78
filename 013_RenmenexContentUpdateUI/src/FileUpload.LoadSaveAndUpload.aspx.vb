Imports System.IO
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports DetailFileInfo
Imports Renmenex.ContentUpdate.XMLExchange
Imports Renmenex.ContentUpdate.Utility


Partial Public Class fileupload
    Inherits System.Web.UI.Page

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Page_Init only calls InitializeComponent, whose body is empty, so initialization does no
    ''' setup.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: Das folgende Platzhalterdeklarationselement ist für den Web Form-Designer erforderlich.
        'Nicht mit dem Code-Editor löschen oder verschieben.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The three sort settings live in ViewState and fall back to 1, "Name" and "ASC" until they
    ''' are assigned.
    ''' </summary>
    Public Property sortIndex() As Integer
        Get
            If Not (ViewState("_sortIndex_") Is Nothing) Then
                Return CType(ViewState("_sortIndex_"), Integer)
            Else
                Return 1
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("_sortIndex_") = Value
        End Set
    End Property

    Public Property sortExpression() As String
        Get
            If Not (ViewState("_sortExpression_") Is Nothing) Then
                Return ViewState("_sortExpression_").ToString
            Else
                Return "Name"
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("_sortExpression_") = Value
        End Set
    End Property


    Public Property sortDirection() As String
        Get
            If Not (ViewState("_sortDirection_") Is Nothing) Then
                Return ViewState("_sortDirection_").ToString
            Else
                Return "ASC"
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("_sortDirection_") = Value
        End Set
    End Property


    ''' <summary>
    ''' These DataTables are serialized into ViewState, so they travel with every round trip. They
    ''' read as Nothing until they are assigned.
    ''' </summary>
    Public Property dataTableDeleteFiles() As DataTable
        Get
            If Not (ViewState("_dataTableDeleteFiles_") Is Nothing) Then
                Return CType(ViewState("_dataTableDeleteFiles_"), DataTable)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As DataTable)
            ViewState("_dataTableDeleteFiles_") = Value
        End Set
    End Property

    Public Property dataTableDisableFiles() As DataTable
        Get
            If Not (ViewState("_dataTableDisableFiles_") Is Nothing) Then
                Return CType(ViewState("_dataTableDisableFiles_"), DataTable)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As DataTable)
            ViewState("_dataTableDisableFiles_") = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads as 0 when the value was never set. Convert.ToInt32 accepts whatever numeric type was
    ''' stored.
    ''' </summary>
    Private Property CurrentCubFileID() As Integer
        Set(ByVal Value As Integer)
            ViewState("_CurrentCubFileID_") = Value
        End Set
        Get
            Dim obj As Object

            obj = ViewState("_CurrentCubFileID_")
            If obj Is Nothing Then Return 0
            Return Convert.ToInt32(obj)
        End Get
    End Property

    ''' <summary>
    ''' True whenever link_file is present anywhere in Request.Params (query string, form, cookies
    ''' or server variables), whatever its value, even an empty one.
    ''' </summary>
    Private ReadOnly Property IsFromWysiwyg() As Boolean
        Get
            If Request.Params("link_file") IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setting the maskLanguage and the labels
        MaskLanguage = "0"
        ' If Identity.UILanguageId throws, MaskLanguage stays "0". The Labelling object is built
        ' from it before any caption is set.
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

        '-- Reset the Mesage label
        message.Text = ""
        ' Hidden on every request. It is shown again only after a file change or a save succeeds.
        Validation.Visible = False

        ' In the WYSIWYG case the object named by image_id is loaded first. If
        ' buildListLinkFileStructure returns Nothing, the page marks the link as an error, leaves
        ' an empty File and returns, so none of the setup below runs.
        If IsFromWysiwyg Then
            Dim wi As New Obj
            wi.Load(CInt(Request.QueryString("image_id")))

            Dim lnkAG As Integer = 0
            If buildListLinkFileStructure(wi, FileID, lnkAG) Is Nothing Then
                IsErrorFileLink.Value = CStr(1)
                File = New File
                ReloadLiteral.Text = "false"
                Exit Sub
            End If
            ' A nonzero lnkAG after the call replaces the hidden imageid, so that id is the file
            ' loaded below.
            If lnkAG <> 0 Then
                imageid.Value = lnkAG.ToString
            End If
        End If

        ' Outside the WYSIWYG case the query-string id is copied into the hidden imageid. This
        ' keeps the file id across postbacks, where the query string may differ.
        File = New File
        If Request.QueryString("image_id") <> "" AndAlso Not IsFromWysiwyg Then
            FileID = CInt(Request.QueryString("image_id"))
            imageid.Value = CStr(FileID)
        End If

        ' Whenever imageid holds a value, the file is loaded and folder points at its mapped
        ' template path. A non-numeric value makes CInt throw.
        If imageid.Value <> "" Then
            FileID = CInt(imageid.Value)
            File.Load(FileID)
            Dim path As String = File.Properties("templatepath").Value
            Dim newPath As String = Server.MapPath(path)
            folder = New DirectoryInfo(newPath)

        End If

        lang = GetDefaultLanguage()
        ' A Lang query value overrides the default language, and the file is read in that
        ' language.
        If Request.QueryString("Lang") <> "" Then
            lang = Request.QueryString("Lang")
        End If
        File.LanguageCode = CInt(lang)


        ' A caller-given filecomponent is script-encoded into both literals and turns reloading
        ' on. Otherwise the first literal is "WysiwygFile" or the file's object name, and the
        ' second is always the object name.
        If Request.QueryString("filecomponent") <> "" Then
            ScriptLiteral1.Text = HttpUtility.JavaScriptStringEncode(Request.QueryString("filecomponent"))
            ScriptLiteral2.Text = HttpUtility.JavaScriptStringEncode(Request.QueryString("filecomponent"))
            ReloadLiteral.Text = "true"
        Else
            If IsFromWysiwyg Then
                ScriptLiteral1.Text = "WysiwygFile"
            Else
                ScriptLiteral1.Text = File.ObjName
            End If

            ScriptLiteral2.Text = File.ObjName
            ReloadLiteral.Text = "false"
        End If

        If Not IsPostBack Then
            LoadImportButton()
            Dim fileName As String = Request.QueryString("imgName")
            'ChangeTab Part
            If Len(fileName) > 4 And FileID <> 0 Then

                ' With neither delete nor setFile in the query, the chosen file's details are
                ' copied onto the object.
                If Request.QueryString("delete") Is Nothing Then
                    If Request.QueryString("setFile") Is Nothing Then
                        Dim oldFilename As String = File.Properties("Filename").Value
                        ' For database storage the stored file is searched by template path and
                        ' name. Size is shown in thousands of bytes without rounding: 2500 bytes
                        ' gives "2.5".
                        If (File.FileStore = FileStoreStatus.Database) Then
                            Dim newDBFile As DBFile
                            newDBFile = New DBFile
                            newDBFile.Path = File.Properties("templatepath").Value
                            newDBFile.Filename = fileName
                            newDBFile.Search()
                            If newDBFile.ID > 0 Then
                                File.FileName = newDBFile.Filename
                                File.Properties("size").Value = CStr(newDBFile.Size / 1000)
                                File.Properties("filetype").Value = newDBFile.Filetype
                                File.Properties("Date").Value = newDBFile.CreationDate.ToString
                            End If
                        Else
                            Dim path As String = Server.MapPath(File.Properties("templatepath").Value)
                            ' The name is used only if it resolves inside the template folder.
                            ' Here size is rounded by CInt: 2500 bytes gives 2.5, which rounds to
                            ' even, so 2.
                            If IsFileInFolder(path, fileName) Then
                                Dim cFInfo As New CFileInfo(path + fileName)
                                File.FileName = fileName
                                File.Properties("size").Value = CStr(CInt(cFInfo.FileSize / 1000))
                                File.Properties("filetype").Value = cFInfo.FileName.Substring(fileName.LastIndexOf(".") + 1, (fileName.Length - (fileName.LastIndexOf(".") + 1)))
                                File.Properties("Author").Value = CleanUpFileAuthor(cFInfo.FileAuthor)
                                File.Properties("Date").Value = CStr(cFInfo.FileModificationDate)
                                'Delete old name in changelist
                                Dim newFilepath As String = File.Properties("Path").Value
                                ChangePublishedPagesToDeleteStatus(File.Id, File.ClassId, oldFilename, newFilepath, fileName, newFilepath)
                            End If
                        End If
                    End If
                    ' This runs whenever delete is absent, including when setFile is given or no
                    ' matching file was found.
                    ContainerEditor.ChangeAllStatus(File)
                    Validation.Visible = True
                Else
                    ' The OK button carries the file name as its argument. The question fills
                    ' [anz] with the file's link count and [filename] with the HTML-encoded name,
                    ' and the update panel is refreshed so the dialog appears.
                    DeleteOKButton.CommandArgument = fileName
                    DeleteDiv.Visible = True
                    DeleteQuestionLabel.Text = CULabelling.getString("DeleteFileMessage").Replace("[anz]", DBFile.Number_of_Links(fileName, File.Properties("templatepath").Value).ToString()).Replace("[filename]", Server.HtmlEncode(fileName))
                    updDeleteView.Update()
                End If
            End If

            Legend.Text = EditorReplaceUmlaut(RevertToSpecialCharacter(File.Properties("Legend").Value), True)

            Me.Labelling()
            CheckDeletePermission()
            CheckDisablePermission()
            ShowHideFlashViewer(File.FileName)

            SetView(0)
        End If
        Dim fileProperty As String
        ' The properties panel shows when the file has a name or a fileName parameter was sent. Or
        ' evaluates both sides.
        If File.FileName <> "" Or Not Request.Params("fileName") Is Nothing Then
            UploadProperties.Visible = True
            If Not IsPostBack Then
                If IsFromWysiwyg = False Then
                    ' The box gets the name without its last extension: "report.v2.pdf" gives
                    ' "report.v2", and a name with no dot is kept whole.
                    FilenameBox.Text = If(File.FileName.LastIndexOf(".") >= 0, File.FileName.Substring(0, File.FileName.LastIndexOf(".")), File.FileName)

                    ShowHidePdfCheckboxes()
                    DefaultCheckedPdfCheckboxes()
                Else

                    Dim fileNmae As String = If(Request.Params("fileName"), String.Empty)
                    If fileNmae.Length > 0 Then
                        FilenameBox.Text = If(fileNmae.LastIndexOf(".") >= 0, fileNmae.Substring(0, fileNmae.LastIndexOf(".")), fileNmae)
                        ' The type is the text after the last dot. With no dot, LastIndexOf gives
                        ' -1, so the start index is 0 and the whole name is used.
                        selectedFileType = fileNmae.Substring(fileNmae.LastIndexOf(".") + 1)
                    End If
                End If
                FiletypeLiteral.Text = "." & File.Properties("filetype").Value
                'Find CubFileID for specific Name in CubFile
                LoadCubFileID()
                FiletypeLiteral.Text += DisplayReferFilename(File.FileName, ReferFileName)
            End If
            '4579 Disabeled the file name text 
            fileProperty = GetSettingValue("FileStore")
            ' Unless the FileStore setting is "db" in any case, the name box cannot be edited,
            ' even though saving reads it.
            If (fileProperty.ToLower() <> "db") Then
                FilenameBox.Enabled = False
            End If
        Else
            UploadProperties.Visible = False
        End If

        'load the file properties 
        fileProperty = GetSettingValue("FileDialogTemplatePathVisible")
        ' The template path is shown when the setting is "true" in any case, or "1".
        If (fileProperty.Equals("true", StringComparison.OrdinalIgnoreCase) Or fileProperty.Equals("1")) Then
            Dim tempplatepath As String = File.Properties("TemplatePath").Value
            TemplatePathCaptionChooseLabel.Visible = True
            TemplatePathValueChooseLabel.Visible = True
            TemplatePathCaptionChooseLabel.InnerHtml = "TemplatePath: "
            TemplatePathValueChooseLabel.InnerHtml = tempplatepath
        Else
            TemplatePathCaptionChooseLabel.Visible = False
            TemplatePathValueChooseLabel.Visible = False
        End If

        ' The content property markup is built only for a file that has a name.
        If File.FileName <> "" Then ContentProperty = RenderContentPropertySourcePage(File)

    End Sub

    ''' <summary>
    ''' Both the folder and folder-plus-name are resolved to full paths. A trailing separator is
    ''' added to the base, so "C:\files" cannot match "C:\files2\x". A name such as "..\x" that
    ''' leaves the folder gives False, and any path exception also gives False.
    ''' </summary>
    Private Shared Function IsFileInFolder(ByVal folderPath As String, ByVal fileName As String) As Boolean
        Try
            Dim baseFull As String = System.IO.Path.GetFullPath(folderPath)
            If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                baseFull &= System.IO.Path.DirectorySeparatorChar
            End If
            Dim targetFull As String = System.IO.Path.GetFullPath(folderPath + fileName)
            Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The Delete and Disable tab captions are copied from the Change tab controls. Those must be
    ''' set first, so this order has to be kept.
    ''' </summary>
    Private Sub Labelling()

        ChangeTabLink.Text = CULabelling.getString("ChangeLabel")
        ChooseTabLink.Text = CULabelling.getString("FileLabel")
        DeleteTabLink.Text = CULabelling.getString("UnusedFilesLabel")
        DisableTabLink.Text = CULabelling.getString("DisableLabel")
        TitleLegend.InnerText = CULabelling.getString("FileUploadLabel")

        DescriptionLabel.InnerText = CULabelling.getString("DescriptionLabel")
        filenameLabel.Text = CULabelling.getString("FilenameLabel")
        SaveButton.Text = CULabelling.getString("SaveButton")
        btnSaveClose.Text = String.Format("{0} / {1}", SaveButton.Text, CULabelling.getString("Close2Button"))
        DeleteButton.Value = CULabelling.getString("DeleteButton")
        UploadButton.Value = CULabelling.getString("UploadButton")
        OverwriteButton.Text = CULabelling.getString("OverwriteButton")
        NewNameButton.Text = CULabelling.getString("NewNameButton")
        CancelButton.Value = CULabelling.getString("CancelButton")
        ' Both client handlers only hide OverwriteDiv; no postback happens.
        CancelButton.Attributes.Add("onClick", "displayElementByID('OverwriteDiv','false')")
        DeleteOKButton.Text = CULabelling.getString("OKButton")
        CancelDeleteButton.Text = CULabelling.getString("CancelButton")
        DeleteLabel.InnerText = CULabelling.getString("DeleteFileLabel")
        OverwriteLabel.InnerText = CULabelling.getString("ExistingFileNameLabel")
        OverwriteQuestionLabel.Text = CULabelling.getString("OverwriteFileMessage")
        PopUpClose.Attributes.Add("onClick", "displayElementByID('OverwriteDiv','false')")
        MessageText.InnerText = CULabelling.getString("MessageSaveLabel")
        CloseButton.Value = CULabelling.getString("CloseButton")
        btnFlashViewer.Value = CULabelling.getString("FlashViewerLabel")
        btnRetrieveInformation.Text = CULabelling.getString("RetrieveInformationFileLabel")
        btnImportFiles.Text = CULabelling.getString("ImportFilesLabel")
        lblCTCategory.Text = CULabelling.getString("CategoryLabel")
        drpCTCategory.ToolTip = lblCTCategory.Text
        lblCTFileName.Text = CULabelling.getString("FilenameLabel")
        txtCTFileName.ToolTip = CULabelling.getString("FilenameLabel")
        drpCTType.ToolTip = CULabelling.getString("TypeLabel")
        lblCTSize.Text = CULabelling.getString("SizeLabel")
        drpCTSize.ToolTip = CULabelling.getString("SizeLabel")
        lblCTDate.Text = CULabelling.getString("DateLabel")
        drpCTDateFrom.ToolTip = lblCTDate.Text & " " & CULabelling.getString("FromLabel")
        drpCTDateTo.ToolTip = lblCTDate.Text & " " & CULabelling.getString("ToLabel")
        btnCTSearch.Text = CULabelling.getString("SearchButton")
        btnCTSearch.ToolTip = CULabelling.getString("SearchButton")

        NewTagButton.Text = CULabelling.getString("OKButton")
        MussTagsTitle.Text = CULabelling.getString("MussTagsLabel")
        TagsTitle.Text = CULabelling.getString("TagsLabel")
        LastTagQuestion.InnerText = CULabelling.getString("LastTagRemoveMessage")
        LastTagOKButton.Text = CULabelling.getString("OKButton")

        lblDelCategory.Text = lblCTCategory.Text
        drpDelCategory.ToolTip = lblCTCategory.Text
        lblDelFileName.Text = lblCTFileName.Text
        txtDelFileName.ToolTip = lblCTFileName.Text

        drpDelType.ToolTip = drpCTType.ToolTip
        lblDelSize.Text = lblCTSize.Text
        drpDelSize.ToolTip = lblCTSize.Text
        lblDelDate.Text = lblCTDate.Text
        drpDelFromDate.ToolTip = drpCTDateFrom.ToolTip
        drpDelToDate.ToolTip = drpCTDateTo.ToolTip
        btnDelSearch.Text = btnCTSearch.Text
        btnDelSearch.ToolTip = btnCTSearch.ToolTip

        lblDisCategory.Text = lblCTCategory.Text
        drpDisCategory.ToolTip = lblCTCategory.Text
        lblDisFileName.Text = lblCTFileName.Text
        txtDisFileName.ToolTip = lblCTFileName.Text

        drpDisType.ToolTip = drpCTType.ToolTip
        lblDisSize.Text = lblCTSize.Text
        drpDisSize.ToolTip = lblCTSize.Text
        lblDisDate.Text = lblCTDate.Text
        drpDisFromDate.ToolTip = drpCTDateFrom.ToolTip
        drpDisToDate.ToolTip = drpCTDateTo.ToolTip
        btnDisSearch.Text = btnCTSearch.Text
        btnDisSearch.ToolTip = btnCTSearch.ToolTip

        EnableDisableOKButton.Text = CULabelling.getString("OKButton")
        CancelEnableDisableButton.Text = CULabelling.getString("CancelButton")
        lblPDFBrowser.Text = CULabelling.getString("PDFBrowserLabel")
        lblPDFDownload.Text = CULabelling.getString("DownloadableLabel")
        lblPDFPrint.Text = CULabelling.getString("PrintableLabel")
    End Sub


    ' The record will always be updated with new data with new filename too if the file changes or the legend changes.
    ' This will cause the hasChanges flag in the cub_file table to be updated to true
    ' also the usagecount is recalculated
    Protected Sub save_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        ' The clicked button's CommandName later decides whether the window closes ("SaveClose")
        ' or only refreshes its opener ("Save").
        Dim tab As WebControls.Button
        tab = CType(sender, WebControls.Button)

        'note: name change must also be saved....

        Dim Single_template As String = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(File.Properties("templatepath").Value))
        Dim Single_filename As String = File.FileName.Trim
        Dim Single_NewFileName As Object = FilenameBox.Text.Trim
        Dim Single_referFileName As String = ""
        Dim Single_filetype As String = "." & File.Properties("filetype").Value

        ' A name with non-ASCII characters is kept as the display (refer) name, and a valid
        ' replacement name is generated for storage.
        If HaveNonASCIIChar(Single_NewFileName) Then
            Single_referFileName = Single_NewFileName
            Single_NewFileName = GetValidFilename(Single_NewFileName, "file")
        End If

        Dim bl As CubFile = New CubFile

        ' An empty name or a name already taken in the template folder only sets a message. The
        ' PDF and refresh steps after this block still run in every case.
        If Single_NewFileName = "" Then
            message.Text = CULabelling.getString("FileNameRequiredLabel")
        ElseIf bl.IsExistedFile(Single_template, Single_filename, Single_NewFileName & Single_filetype, File.FileStore) Then
            '-- Check if new file name already exists or not
            message.Text = CULabelling.getString("ExistingFileNameLabel")
        Else
            File.Properties("Legend").Value = EditorReplaceUmlaut(ConvertSpecialCharacterToHtmlEntites(Legend.Text, False))

            ' For database storage the stored file is renamed first. File.FileName takes whatever
            ' name ChangeFilename returns.
            If File.FileStore = FileStoreStatus.Database Then
                Dim newDBFile As DBFile = New DBFile
                newDBFile.Path = File.Properties("templatepath").Value
                newDBFile.Filename = File.FileName
                newDBFile.Search()
                File.FileName = newDBFile.ChangeFilename(ReplaceCharacter(Single_NewFileName, False) & Single_filetype)
            End If
            ' The CubFile row is found by the old name before its name is changed, so the lookup
            ' still matches.
            bl.LoadByFilePath(Single_template, Single_filename, File.FileStore)
            bl.FileName = File.FileName

            If (Single_referFileName <> "") Then
                bl.ReferFileName = Single_referFileName
            End If

            bl.Update()

            ' The file is linked to this object, language and web, and its usage count is
            ' recalculated.
            Dim cufObj As CubFileObject = New CubFileObject()
            cufObj.Insert(bl.FileID, File.Id, File.LanguageCode, File.Web.ClassId, File.Web.Id, bl.LastUser)
            bl.UpdateUsageCount()


            ' The comparison includes the extension: renaming "a.pdf" to "b" compares "a.pdf" with
            ' "b.pdf", and the row under the new name is recounted too.
            If Not (Single_filename.Equals(CStr(Single_NewFileName) & Single_filetype)) Then
                Dim bl1 As CubFile = New CubFile

                bl1.LoadByFilePath(Single_template, CStr(Single_NewFileName) & Single_filetype, File.FileStore)
                bl1.UpdateUsageCount()
            End If

            ' For non-ASCII input the box now shows the generated storage name.
            If Single_referFileName <> "" Then
                FilenameBox.Text = CStr(Single_NewFileName)
            End If

            UpdateFavoritesRemarks()
            ContainerEditor.ChangeAllStatus(File)
            Validation.Visible = True
            RefreshOpener()

            If (tab.CommandName.Equals("SaveClose", StringComparison.OrdinalIgnoreCase)) Then
                ClientScriptString = "refreshOpener('" & File.FileName & "'); self.close();"
            End If

            If (tab.CommandName.Equals("Save", StringComparison.OrdinalIgnoreCase)) Then
                ClientScriptString = "refreshOpener('" & File.FileName & "');"
            End If

            ' When the file has a content property, the nearest ContentField parent's text child
            ' with the document-list description name, matched without regard to case, receives
            ' the legend as its Value.
            If File.ContentPropertyId > 0 Then
                Dim contentProperty As Obj
                Dim ccObj As Obj
                ccObj = GetNearestParent(File.Id, ObjectClasses.ContentField)
                If Not ccObj Is Nothing Then
                    If ccObj.Id > 0 Then
                        'select ten contentproperty object
                        contentProperty = ccObj.GetChildObjects(ObjectClasses.AttribText).Cast(Of Obj).FirstOrDefault(Function(f) f.ObjName.Equals(ContentPropertiesUtility.GetDocumentListDescName(), StringComparison.OrdinalIgnoreCase))

                        If Not contentProperty Is Nothing Then
                            contentProperty.Properties("Value").Value = File.Properties("Legend").Value
                        End If
                    End If
                End If
            End If
        End If

        ' The PDF properties are saved whether or not the checks above passed.
        SavePDFProperties()

        ' This tests for a ".pdf" ending in any case: "Report.PDF" has length 10, and the match
        ' sits at index 6, which equals 10 - 4.
        If File.FileName.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = File.FileName.Length - 4 Then
            UtilFile.SendPDFConvertRequest(File)
        End If

        MakeRefreshing()
    End Sub

    Protected Sub HiddenUploadButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UploadButton.ServerClick
        ' Upload File process
        NewUpdateFile("upload")
        ' The choose list is rebound at page 0, sorted by file name ascending.
        BindFiles(pagCTList, 0, "filename", "ASC", 0)
        EnableDisableChangeTab()

        selectedFileType = FiletypeLiteral.Text
        ' The dots are stripped, so ".pdf" becomes "pdf" before the PDF checkboxes are shown or
        ' hidden.
        selectedFileType = selectedFileType.Replace(".", "")
        ShowHidePdfCheckboxes()
        DefaultCheckedPdfCheckboxes()
        updChooseView.Update()
    End Sub

    Private Sub OverwriteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverwriteButton.Click
        ' Overwrite exists file
        NewUpdateFile("overwrite")
        ' Unlike upload, overwrite does not recompute selectedFileType or refresh updChooseView.
        BindFiles(pagCTList, 0, "filename", "ASC", 0)
        EnableDisableChangeTab()
        ShowHidePdfCheckboxes()
        DefaultCheckedPdfCheckboxes()
    End Sub

    Private Sub NewUpdateFile(ByVal evt As String)
        ' evt = upload or overwrite
        ' 1. save file (upload or overwrite)
        ' 2. show properties of uploaded file
        ' 3. set value in filebox for filename
        If Not filefield.PostedFile Is Nothing Then
            Try
                Dim oldFileName As String = File.Properties("filename").Value
                Dim File_Path As String = File.Properties("templatepath").Value

                ' An empty template path stops the upload with a message before anything is saved.
                If File_Path.Trim = String.Empty Then
                    message.Text = CULabelling.getString("UploadFileFailedMessage") & "-" & CULabelling.getString("TemplatePathIsEmpty")
                    Exit Sub
                Else
                    message.Text = String.Empty
                End If

                Dim postedFile As System.Web.HttpPostedFile = filefield.PostedFile
                ' The limit defaults to 1024000 bytes when the setting is missing or not an
                ' integer. With no setting, a 2,000,000-byte file is rejected.
                Dim maxFileSizeInBytes As Integer = 1024000
                If GetSettingValue("MaxFileSizeInBytes") <> "" Then
                    If (Integer.TryParse(GetSettingValue("MaxFileSizeInBytes"), maxFileSizeInBytes) = False) Then
                        maxFileSizeInBytes = 1024000
                    End If
                End If

                If postedFile.ContentLength > maxFileSizeInBytes Then
                    message.Text = CULabelling.getString("FileTooBig")
                    Exit Sub
                End If
                ' Only the name part of whatever path the browser sent is kept.
                Dim filename As Object = System.IO.Path.GetFileName(postedFile.FileName)
                Dim newfilename As String = CType(filename, String)
                ' Size is in thousands of bytes: 153600 bytes gives 153.6.
                Dim filesize As Decimal = CDec(postedFile.ContentLength / 1000)
                Dim filetype As String = System.IO.Path.GetExtension(CType(filename, String))
                If filetype.Length > 0 Then filetype = filetype.Replace(".", "")
                newfilename = ReplaceCharacter(newfilename)
                Dim referfilename As String = String.Empty

                ' On upload the name is cleaned and made valid before saving. SaveFile's result is
                ' the name used, and an empty result stops the process. The row is inserted, and
                ' the old name's status is updated.
                If evt = "upload" Then
                    '2787 - 17.04.2008 - Files with special characters not saved 
                    newfilename = SaveFile(GetValidFilename(newfilename, "file"))
                    If newfilename = String.Empty Then Exit Sub
                    '*** Insert file information to table CubFile ***
                    referfilename = ReplaceCharacter(filename)
                    Insert_CubFile(newfilename, referfilename, filetype, filesize)
                    '*** Update the status for CubFile. Ex: if file name change, then CubFileID of the old file must be changed status ****
                    UpdateStatus_CubFile(oldFileName)

                ElseIf evt = "overwrite" Then

                    ' On overwrite a non-ASCII name first looks for a row with that refer name.
                    ' When one is found, its stored name and refer name are reused so the same
                    ' file is replaced; otherwise a fresh valid name is generated. ASCII names
                    ' keep an empty refer name.
                    If HaveNonASCIIChar(newfilename) Then
                        Dim cf As CubFile = New CubFile

                        cf.LoadByReferFilePath(File_Path, newfilename, File.FileStore)

                        If Not String.IsNullOrEmpty(cf.FileName) Then
                            newfilename = cf.FileName
                            referfilename = cf.ReferFileName
                        Else
                            referfilename = ReplaceCharacter(filename)
                            newfilename = GetValidFilename(newfilename, "file")
                        End If

                    End If

                    newfilename = SaveFile(newfilename)
                    If newfilename = String.Empty Then Exit Sub

                    ' A row is inserted only when Override_CubFile reports that none existed for
                    ' this name.
                    Dim IsExisted As Boolean = Override_CubFile(newfilename, referfilename, filesize)

                    If Not IsExisted Then
                        Insert_CubFile(newfilename, referfilename, filetype, filesize)
                    End If

                    '*** Update the status for CubFile. Ex: if file name change, then CubFileID of the old file must be changed status ****
                    If Not oldFileName.Equals(newfilename, StringComparison.OrdinalIgnoreCase) Then
                        ' The old name's status is updated only when the names differ, ignoring
                        ' case.
                        UpdateStatus_CubFile(oldFileName)
                    End If
                End If

                '-- Show the file properties
                UploadProperties.Visible = True
                ' The name is expected to contain a dot here. With none, Substring throws, and the
                ' Catch below reports the upload as failed.
                FilenameBox.Text = newfilename.Substring(0, newfilename.LastIndexOf("."))
                FiletypeLiteral.Text = newfilename.Substring(newfilename.LastIndexOf(".")) & DisplayReferFilename(newfilename, referfilename)

                ' Default content property values are set on the document after every successful
                ' upload or overwrite.
                ContentPropertiesUtility.SetDefaultPropertyValuesToDocument(File)

                ShowHideFlashViewer(newfilename)
                RefreshOpener()

            Catch exc As Exception
                ' Any exception in these steps is shown as the failure message followed by its
                ' text.
                message.Text = CULabelling.getString("UploadFileFailedMessage") & "-" & exc.Message
            End Try
        End If
    End Sub

End Class
