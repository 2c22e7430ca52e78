Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.SearchControl
Imports Renmenex
Imports Renmenex.Contact
Imports Renmenex.ContentUpdate.CUBusinessLogic.CUContext

Partial Public Class ImageDialog
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Stored in ViewState, so the value lasts only across postbacks of this page; when nothing is
    ''' stored, Return Nothing on a Boolean yields False.
    ''' </summary>
    Private Property CurrentList() As Boolean
        Get
            Dim o As Object = ViewState("_CTCurrentList")
            If o Is Nothing Then
                Return Nothing
            Else
                Return Convert.ToBoolean(o)
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("_CTCurrentList") = value
        End Set
    End Property
    ''' <summary>
    ''' When no ID is stored in ViewState, Return Nothing on an Integer yields 0, so callers cannot
    ''' tell "unset" from an ID of 0.
    ''' </summary>
    Private Property CurrentCubImageID() As Integer
        Get
            Dim o As Object = ViewState("_CurrentCubImageID")
            If o Is Nothing Then
                Return Nothing
            Else
                Return Convert.ToInt32(o)
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("_CurrentCubImageID") = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept in Session rather than ViewState, so the flag survives a redirect or a later request in
    ''' the same session; a stored value that does not parse as a Boolean reads as False.
    ''' </summary>
    Private Property IsDeleteImageObject() As Boolean
        Get
            Dim o As Object = Session("_IsDeleteImageObject")
            If o Is Nothing Then
                Return Nothing
            Else
                Dim b As Boolean = False
                Boolean.TryParse(o.ToString, b)
                Return b
            End If
        End Get
        Set(ByVal value As Boolean)
            Session("_IsDeleteImageObject") = value
        End Set
    End Property


    ''' <summary>
    ''' Runs on every request, postbacks included, so the image object, template folder and
    ''' labelling are rebuilt each time before any click handler uses them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        MaskLanguage = "0"
        ' If the identity lookup throws, MaskLanguage keeps "0" and the labels are built for
        ' language 0.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch ex As Exception
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        ' The language comes from the "lang" query value when present, else from the platform
        ' default; it must be an integer, because Integer.Parse below reads it back from the
        ' literal.
        If Request.QueryString("lang") IsNot Nothing Then
            langLiteral.Text = Request.QueryString("lang")
        Else
            langLiteral.Text = UtilCommon.GetDefaultLanguage.ToString
        End If

        webidLiteral.Mode = LiteralMode.Encode
        ' Without a "webid" query value the literal shows "2", but imageObj.WebId below is always
        ' taken straight from the query string.
        If Request.QueryString("webid") IsNot Nothing Then
            webidLiteral.Text = Request.QueryString("webid")
        Else
            webidLiteral.Text = "2"
        End If

        strLabelSprache = CULabelling.getString("LanguageLabel")
        imgIDLiteral.Text = Request.QueryString("image_id")

        imageObj.WebId = Request.QueryString("webid")
        imageObj.LanguageCode = Integer.Parse(langLiteral.Text)

        ' The image is loaded before the dialog setting is checked, so a redirect to image.aspx
        ' still costs one load.
        imageObj.Load(Convert.ToInt32(imgIDLiteral.Text))

        ' Only a setting value of exactly "1" keeps this dialog; anything else, empty included,
        ' sends the same image_id, lang and webid, URL-encoded, to image.aspx, and
        ' Response.Redirect ends the current response there.
        If Utility.GetSettingValue("ImageDialog") <> "1" Then Response.Redirect("image.aspx?image_id=" + Server.UrlEncode(imgIDLiteral.Text) + "&lang=" + Server.UrlEncode(langLiteral.Text) + "&webid=" + Server.UrlEncode(webidLiteral.Text))

        ' templatePath, filepath and folder are page fields read later by InitImages and
        ' InitDeleteView, which list image files from this folder.
        templatePath = imageObj.Properties("templatepath").Value
        filepath = Server.MapPath(templatePath)
        folder = New IO.DirectoryInfo(filepath)

        ' First-request setup only: on postbacks, labels, visibility, permissions and the active
        ' view come back from ViewState instead.
        If Not IsPostBack Then
            PagingControl1.Visible = False
            ViewState.Add("pageid", "1")
            ViewState.Add("list", False)
            Labelling()
            Me.SetVisibility()

            Me.CheckDeletePermission()
            Me.CheckDisablePermission()

            ' An image that already has a file opens on the change view (index 1); an empty file
            ' name, or any "close" query value, opens the choose view (index 0).
            If imageObj.FileName <> "" AndAlso Request.QueryString("close") Is Nothing Then
                SetView(1)
            Else
                SetView(0)
            End If

            pnlCTSearch.Visible = False
        End If

        ' Set on every request, not only the first, so ContentProperty always matches the image
        ' loaded above.
        If imageObj.FileName <> "" Then
            ContentProperty = UtilCommon.RenderContentPropertySourcePage(imageObj)
        End If

    End Sub

    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        ' The flag is cleared before RefreshCloseWindow runs, so the refresh-and-close happens
        ' once per set and not again on the next request of the session.
        If IsDeleteImageObject Then
            IsDeleteImageObject = False
            RefreshCloseWindow(False, True)
        End If
    End Sub
    ''' <summary>
    ''' Each "hide..." property counts as set when its value is any non-empty text; the value itself
    ''' is not read.
    ''' </summary>
    Private Sub SetVisibility()
        If imageObj.Properties("hideupload").Value <> "" Then
            UploadPart.Visible = False
        End If

        If imageObj.Properties("hideimageselection").Value <> "" Then
            ImagesPanel.Visible = False
        End If

        If imageObj.Properties("hidedescription").Value <> "" Then
            DescriptionBox.Visible = False
            DescriptionLabel.Visible = False
        End If

        If imageObj.Properties("hidedelete").Value <> "" Then
            DeleteButton.Visible = False
        End If

        ' Category controls on all three tabs are hidden when the ImageCategories setting is "0"
        ' or empty, or when the image's own ImageCategories property is "false" in any letter
        ' case.
        If Utility.GetSettingValue("ImageCategories") = "0" Or Utility.GetSettingValue("ImageCategories") = "" Or imageObj.Properties("ImageCategories").Value.ToLower = "false" Then
            MussTagsListAll.Visible = False
            TagsListAll.Visible = False
            TagsDDL.Visible = False
            lblCTCategory.Visible = False
            newTag.Visible = False
            'search
            lblDelCategory.Visible = False
            drpDelCategory.Visible = False
            lblDisCategory.Visible = False
            drpDisCategory.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Fills every caption from CULabelling in the language chosen in Page_Load; called only on the
    ''' first request, so captions persist through ViewState afterwards.
    ''' </summary>
    Private Sub Labelling()



        ChangeTabLink.Text = CULabelling.getString("ChangeLabel")
        ChooseTabLink.Text = CULabelling.getString("ChooseLabel")
        DeleteTabLink.Text = CULabelling.getString("UnusedImagesLabel")
        DisableTabLink.Text = CULabelling.getString("DisableLabel")
        ShowImages.Text = CULabelling.getString("ShowImagesButton")
        ShowImagesList.Text = CULabelling.getString("ShowImageNamesButton")

        UploadButton.Value = CULabelling.getString("UploadButton")
        UploadLegend.InnerText = CULabelling.getString("ImageUploadLabel")
        OverwriteLabel.InnerText = CULabelling.getString("ExistingImageNameLabel")

        OverwriteImageLabel.Text = CULabelling.getString("OverwriteImageMessage")

        PreviewChooseButton.Text = CULabelling.getString("ChooseLabel")
        PreviewDeleteButton.Text = CULabelling.getString("DeleteButton")
        PreviewDownloadButton.Text = CULabelling.getString("DownloadLabel")

        OverwriteQuestionLabel.InnerText = CULabelling.getString("ImageDeleteMessage")

        OKDeleteButton.Text = CULabelling.getString("OKButton")
        CancelDeleteButton.Text = CULabelling.getString("CancelButton")

        OverwriteButton.Value = CULabelling.getString("OverwriteButton")
        NewNameButton.Value = CULabelling.getString("NewNameButton")
        CancelOverwriteButton.Value = CULabelling.getString("CancelButton")

        ' The hidden upload button stays in the page but is kept out of sight with an inline style
        ' rather than Visible = False.
        HiddenUploadButton.Attributes.Add("style", "display:none")

        DescriptionLabel.Text = CULabelling.getString("DescriptionLabel")

        btnSaveClose.Text = String.Format("{0} / {1}", CULabelling.getString("SaveButton"), CULabelling.getString("Close2Button"))

        SaveButton.Text = CULabelling.getString("SaveButton")
        DeleteButton.Text = CULabelling.getString("DeleteButton")

        NewTagButton.Text = CULabelling.getString("OKButton")

        LastTagQuestion.InnerText = CULabelling.getString("LastTagRemoveMessage")
        LastTagOKButton.Text = CULabelling.getString("OKButton")

        MussTagsTitle.Text = CULabelling.getString("MussTagsLabel")
        TagsTitle.Text = CULabelling.getString("TagsLabel")

        DeleteConfirmed.Text = CULabelling.getString("DeleteButton")
        btnDeleteCancel.Text = CULabelling.getString("CancelButton")
        MyDeleteConfirmQuestion.InnerText = CULabelling.getString("ImageDeleteMessage")
        btnDisableCancel.Text = CULabelling.getString("CancelButton")

        DisableTabLink.Text = CULabelling.getString("DisableLabel")

        'search
        lblCTCategory.Text = CULabelling.getString("CategoryLabel")
        ' The search captions of the choose tab are set first because the delete and disable tab
        ' captions below copy them; moving these lines after the copies would leave those captions
        ' empty.
        TagsDDL.ToolTip = lblCTCategory.Text
        lblCTFileName.Text = CULabelling.getString("FilenameLabel")
        txtCTFileName.ToolTip = CULabelling.getString("FilenameLabel")
        drpCTType.ToolTip = CULabelling.getString("TypeLabel")
        lblCTSize.Text = CULabelling.getString("SizeLabel")
        drpCTSize.ToolTip = CULabelling.getString("SizeLabel")
        lblCTDate.Text = CULabelling.getString("DateLabel")
        drpCTDateFrom.ToolTip = lblCTDate.Text + " " + CULabelling.getString("FromLabel")
        drpCTDateTo.ToolTip = lblCTDate.Text + " " + CULabelling.getString("ToLabel")
        btnCTSearch.Text = CULabelling.getString("SearchButton")
        btnCTSearch.ToolTip = CULabelling.getString("SearchButton")

        lblDelCategory.Text = lblCTCategory.Text
        drpDelCategory.ToolTip = lblCTCategory.Text
        lblDelFileName.Text = lblCTFileName.Text
        txtDelFileName.ToolTip = lblCTFileName.Text
        drpDelFileType.ToolTip = drpCTType.ToolTip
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
        drpDisFileType.ToolTip = drpCTType.ToolTip
        lblDisSize.Text = lblCTSize.Text
        drpDisSize.ToolTip = lblCTSize.Text
        lblDisDate.Text = lblCTDate.Text
        drpDisFromDate.ToolTip = drpCTDateFrom.ToolTip
        drpDisToDate.ToolTip = drpCTDateTo.ToolTip
        btnDisSearch.Text = btnCTSearch.Text
        btnDisSearch.ToolTip = btnCTSearch.ToolTip

        btnRetrieveInformation.Text = CULabelling.getString("RetrieveInformationLabel")

        lblUploadError.Text = CULabelling.getString("PhysicalFileErrorLabel")

    End Sub

    ''' <summary>
    ''' One handler serves both tab links: a click on ChangeTabLink shows the change view, a click
    ''' from any other sender shows the choose view.
    ''' </summary>
    Protected Sub ChooseTabLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChooseTabLink.Click, ChangeTabLink.Click
        If sender.Equals(ChangeTabLink) Then SetView(1) Else SetView(0)
    End Sub

    Protected Sub DeleteTabLink_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SetView(2)
    End Sub

    Protected Sub DisableTabLink_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SetView(3)
    End Sub

    ''' <summary>
    ''' Index 0 shows the choose view, 1 the change view, 3 the disable view, and any other value, 2
    ''' included, falls through to the delete view at index 2.
    ''' </summary>
    Private Sub SetView(ByVal index As Integer)

        ' The change tab can be clicked only when the loaded image has a file, whatever view is
        ' being shown.
        If imageObj.FileName = "" Then
            ChangeTabLink.Enabled = False
        Else
            ChangeTabLink.Enabled = True
        End If

        If index = 0 Then
            Views.ActiveViewIndex = 0

            ' The CSS class on each tab marks exactly one tab "activetab" and the other three
            ' "passivetab".
            ChangeTab.Attributes("class") = "passivetab"
            DeleteTab.Attributes("class") = "passivetab"
            ChooseTab.Attributes("class") = "activetab"
            DisableTab.Attributes("class") = "passivetab"

            BindSearchConditions(ImagesStatus.Present)
        ElseIf index = 1 Then
            ' The preview pop-up is hidden and its panel asked to re-render, so a preview left
            ' open on another tab does not remain showing.
            PreviewPopUp.Visible = False
            PreviewPanel.Update()

            Views.ActiveViewIndex = 1

            ChangeTab.Attributes("class") = "activetab"
            ChooseTab.Attributes("class") = "passivetab"
            DeleteTab.Attributes("class") = "passivetab"
            DisableTab.Attributes("class") = "passivetab"

            ' The CubImage ID is looked up each time the change view opens and kept in ViewState
            ' for later postbacks.
            CurrentCubImageID = LoadCubImageID()

            InitChangeView()
        ElseIf index = 3 Then
            PagingControl1.Visible = False
            PreviewPopUp.Visible = False
            PreviewPanel.Update()

            Views.ActiveViewIndex = 3

            ChangeTab.Attributes("class") = "passivetab"
            ChooseTab.Attributes("class") = "passivetab"
            DeleteTab.Attributes("class") = "passivetab"
            DisableTab.Attributes("class") = "activetab"

            BindSearchConditions(ImagesStatus.Disable)

            ' The disable and delete views both open at page index 0, sorted by file name
            ' ascending, with their own pager's current page size.
            InitDisableView(pagDisable._PageSize, 0, "filename", "ASC")
        Else
            PagingControl1.Visible = False
            PreviewPopUp.Visible = False
            PreviewPanel.Update()

            Views.ActiveViewIndex = 2

            ChangeTab.Attributes("class") = "passivetab"
            ChooseTab.Attributes("class") = "passivetab"
            DeleteTab.Attributes("class") = "activetab"
            DisableTab.Attributes("class") = "passivetab"

            BindSearchConditions(ImagesStatus.Unused)

            BindDeleteView(pagDelete._PageSize, 0, "filename", "ASC")

        End If

        ' The view panel is asked to re-render after every switch, whichever branch ran.
        ViewPanel.Update()
    End Sub

    ''' <summary>
    ''' Setting ImageCategories to "2" restricts the list to mandatory categories; only categories
    ''' actually in use are loaded.
    ''' </summary>
    Private Sub InitTagDropdown()
        Dim fc As New FileCategories
        If Utility.GetSettingValue("ImageCategories") = "2" Then fc.Mandatory = "1"
        fc.OnlyUsedCategories = True
        fc.Load()
        ' Items are cleared first and AppendDataBoundItems is on, so the placeholder added next
        ' with value "-1" stays above the bound categories and repeated calls do not pile up
        ' items.
        TagsDDL.Items.Clear()
        TagsDDL.AppendDataBoundItems = True
        TagsDDL.Items.Add(New ListItem("  --" + CULabelling.getString("ImageCagegoriesLabel") + "-- ", "-1"))
        TagsDDL.DataSource = fc
        TagsDDL.DataTextField = "Bezeichnung"
        TagsDDL.DataValueField = "ID"
        TagsDDL.DataBind()
    End Sub

    Protected Sub ShowImages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowImages.Click

        ' The search controls are rebound before the grid, so the listing uses their fresh values,
        ' and it starts at page index 0 in thumbnail mode.
        BindSearchConditions(0)

        BindImages(PagingControl1._PageSize, 0, "filename", "ASC", False)

    End Sub
    ''' <summary>
    ''' Lists image files straight from the template folder, paged 15 at a time with a 1-based page
    ''' index; pageindex and the list flag are saved to ViewState for later postbacks.
    ''' </summary>
    Private Sub InitImages(ByVal pageindex As Integer, ByVal list As Boolean)
        ViewState("pageid") = pageindex
        ViewState("list") = list

        Dim infos As IO.FileInfo()

        ' A category is loaded only for values above -1; the placeholder "-1" means no category
        ' filter.
        Dim catID As Integer = Convert.ToInt32(TagsDDL.SelectedValue)
        Dim fc As FileCategory = Nothing
        If catID > -1 Then
            fc = New FileCategory
            fc.ID = catID
            fc.Load()
        End If

        Dim rowcount As Integer = 15


        infos = folder.GetFiles
        ' files is a page field cleared on each call, so only files found in this pass are paged.
        files.Clear()
        For Each info As IO.FileInfo In infos
            ' The extension test ignores case, so ".JPG" and ".jpg" both pass; other file types
            ' are skipped.
            If info.Extension.ToLower = ".jpg" Or info.Extension.ToLower = ".gif" Or info.Extension.ToLower = ".bmp" Or info.Extension.ToLower = ".jpeg" Or info.Extension.ToLower = ".png" Then
                If fc IsNot Nothing Then
                    ' Category assignment is checked against the template path joined with the
                    ' bare file name, and disabled images are dropped in either branch.
                    Dim path As String = imageObj.Properties("templatepath").Value + info.Name
                    If fc.IsAssignedToFile(path) Then
                        If Not Me.IsDisabledImage(info.Name) Then
                            files.Add(info)
                        End If
                    End If
                Else
                    If Not Me.IsDisabledImage(info.Name) Then
                        files.Add(info)
                    End If
                End If
            End If
        Next


        ' For 37 matching files and page 3, 2 * 15 + 15 = 45 is more than 37, so rowcount becomes
        ' 37 - 30 = 7 and files 30 to 36 are copied; with no files on page 1, rowcount is 0 and an
        ' empty array is bound.
        If (((((pageindex - 1) * 15) + 15) > files.Count)) Then rowcount = files.Count - ((pageindex - 1) * 15)
        Dim toShow(rowcount - 1) As IO.FileInfo

        files.CopyTo(((pageindex - 1) * 15), toShow, 0, rowcount)

        ' The 90 by 70 size is set on imageObj before the repeaters bind.
        imageObj.Width = 90
        imageObj.Height = 70

        If list Then
            ImageListRepeater.Visible = True
            ImageRepeater.Visible = False
            ImageListRepeater.DataSource = toShow
            ImageListRepeater.DataBind()
        Else
            ImageListRepeater.Visible = False
            ImageRepeater.Visible = True
            ImageRepeater.DataSource = toShow
            ImageRepeater.DataBind()
        End If

        PreviewPopUp.Visible = False
        PreviewPanel.Update()
    End Sub

    ''' <summary>
    ''' Writes paging and sort values to PagingControl1 first, so later search clicks reuse that
    ''' page size; totalRows is reset to 0 and then filled by GetGrid through ByRef.
    ''' </summary>
    Private Function GetCubImages(ByVal inused As Boolean?, ByVal disabled As Boolean?, ByVal hide As Boolean?, ByVal pageSize As Integer, ByVal pageindex As Integer, ByVal sortField As String, ByVal sortDirection As String, ByRef totalRows As Integer) As List(Of CubImage)
        PagingControl1._PageSize = pageSize
        PagingControl1._CurrentPage = pageindex
        PagingControl1._SortField = sortField
        PagingControl1._SortDirection = sortDirection

        totalRows = 0

        Dim catID As Integer = -1
        ' Integer.TryParse writes 0 when the selection is not a number, so only the placeholder
        ' item yields -1.
        Integer.TryParse(TagsDDL.SelectedValue, catID)
        Dim filename As String = txtCTFileName.Text.Trim
        Dim fileType As String = drpCTType.SelectedValue.Trim
        Dim minSize, maxSize As Decimal?
        ' GetSizes fills minSize and maxSize by reference from the size dropdown's selection.
        GetSizes(drpCTSize, minSize, maxSize)
        Dim fromDate, toDate As Date?
        ' An empty date selection leaves that bound as Nothing; any other value is parsed with
        ' Date.Parse under the current culture.
        If Not String.IsNullOrEmpty(drpCTDateFrom.SelectedValue) Then fromDate = Date.Parse(drpCTDateFrom.SelectedValue)
        If Not String.IsNullOrEmpty(drpCTDateTo.SelectedValue) Then toDate = Date.Parse(drpCTDateTo.SelectedValue)

        Dim templatePath As String = imageObj.Properties("templatePath").Value

        Dim cubImg As New CubImage
        ' The search fields above, the template path and the paging arguments are all passed to
        ' CubImage.GetGrid, which returns one page of rows and the total count.
        Dim listResult As List(Of CubImage) = cubImg.GetGrid(templatePath, inused, disabled, hide, catID, filename, fileType, minSize, maxSize, fromDate, toDate, pageindex, pageSize, sortField, sortDirection, totalRows)

        Return listResult
    End Function

    Private Sub BindImages(ByVal pageSize As Integer, ByVal pageindex As Integer, ByVal sortField As String, ByVal sortDirection As String, ByVal list As Boolean)
        ' The list-or-thumbnail mode is saved so btnCTSearch_Click can rebind in the same mode.
        CurrentList = list

        Dim totalRow As Integer
        ' Passes Nothing for in-use status and False for the disabled and hide arguments.
        Dim listResult As List(Of CubImage) = GetCubImages(Nothing, False, False, pageSize, pageindex, sortField, sortDirection, totalRow)

        imageObj.Width = 90
        imageObj.Height = 70

        ' The search panel is shown only once a database-backed listing has been bound.
        pnlCTSearch.Visible = True

        If list Then
            ImageListRepeater.Visible = True
            ImageRepeater.Visible = False
            ImageListRepeater.DataSource = listResult
            ImageListRepeater.DataBind()
        Else
            ImageListRepeater.Visible = False
            ImageRepeater.Visible = True
            ImageRepeater.DataSource = listResult
            ImageRepeater.DataBind()
        End If

        PagingControl1.Visible = True
        ' The pager is given the total from GetGrid, not the page's row count, so it can work out
        ' how many pages exist.
        PagingControl1._TotalRecord = totalRow
        PagingControl1.Refresh(pageindex)

        PreviewPopUp.Visible = False
        ImagesPanel.Update()
        PreviewPanel.Update()
    End Sub

    Protected Sub btnCTSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A new search always restarts at page index 0 sorted by file name ascending, keeping the
        ' current page size and display mode.
        BindImages(PagingControl1._PageSize, 0, "filename", "ASC", CurrentList)
    End Sub

    ''' <summary>
    ''' Lists every image file in the folder whose CheckInusedStatus result is False, on one fixed
    ''' page of up to 1000 rows; with 1200 such files only the first 1000 are shown.
    ''' </summary>
    Private Sub InitDeleteView()
        Dim pageIndex As Integer = 1
        ViewState("pageid") = pageIndex

        Dim infos As IO.FileInfo()

        Dim rowcount As Integer = 1000

        infos = folder.GetFiles
        files.Clear()
        For Each info As IO.FileInfo In infos
            If info.Extension.ToLower = ".jpg" Or info.Extension.ToLower = ".gif" Or info.Extension.ToLower = ".bmp" Or info.Extension.ToLower = ".jpeg" Or info.Extension.ToLower = ".png" Then
                ' In-use status is checked per file with the folder's name and the file's full
                ' path, so this costs one check per matching file.
                If Not CheckInusedStatus(folder.Name, info.FullName) Then files.Add(info)
            End If
        Next

        If (((((pageIndex - 1) * rowcount) + rowcount) > files.Count)) Then rowcount = files.Count - ((pageIndex - 1) * rowcount)
        Dim toShow(rowcount - 1) As IO.FileInfo

        files.CopyTo(((pageIndex - 1) * rowcount), toShow, 0, rowcount)

        DeleteableImageRepeater.Visible = True
        DeleteableImageRepeater.DataSource = toShow
        DeleteableImageRepeater.DataBind()

        ' Only the deletable-images repeater stays visible; both choose-view repeaters are hidden.
        ImageListRepeater.Visible = False
        ImageRepeater.Visible = False
    End Sub

    ''' <summary>
    ''' Same search flow as GetCubImages but reads the delete tab's own fields and pager, so its
    ''' filters and paging are independent of the choose tab.
    ''' </summary>
    Private Sub BindDeleteView(ByVal pageSize As Integer, ByVal pageIndex As Integer, ByVal sortField As String, ByVal sortDirection As String)
        pagDelete._PageSize = pageSize
        pagDelete._CurrentPage = pageIndex
        pagDelete._SortField = sortField
        pagDelete._SortDirection = sortDirection

        Dim totalRow As Integer = 0
        Dim catID As Integer = -1
        ' As above, a non-numeric category value becomes 0 and the placeholder gives -1.
        Integer.TryParse(drpDelCategory.SelectedValue, catID)
        Dim filename As String = txtDelFileName.Text.Trim
        Dim fileType As String = drpDelFileType.SelectedValue.Trim
        Dim minSize, maxSize As Decimal?
        GetSizes(drpDelSize, minSize, maxSize)
        Dim fromDate, toDate As Date?
        If Not String.IsNullOrEmpty(drpDelFromDate.SelectedValue) Then fromDate = Date.Parse(drpDelFromDate.SelectedValue)
        If Not String.IsNullOrEmpty(drpDelToDate.SelectedValue) Then toDate = Date.Parse(drpDelToDate.SelectedValue)

        Dim templatePath As String = imageObj.Properties("templatePath").Value

        Dim cubImg As New CubImage
        ' Passes False for in-use status, Nothing for disabled and False for hide to GetGrid.
        Dim listResult As List(Of CubImage) = cubImg.GetGrid(templatePath, False, Nothing, False, catID, filename, fileType, minSize, maxSize, fromDate, toDate, pageIndex, pageSize, sortField, sortDirection, totalRow)

        DeleteableImageRepeater.Visible = True
        DeleteableImageRepeater.DataSource = listResult
        DeleteableImageRepeater.DataBind()

        pagDelete._TotalRecord = totalRow
        pagDelete.Refresh(pageIndex)

        ImageListRepeater.Visible = False
        ImageRepeater.Visible = False
        ' The choose tab's search panel is hidden here so it does not show with the delete grid.
        pnlCTSearch.Visible = False

        ' Only the delete update panel is asked to re-render; the choose-view panels are not.
        updDelete.Update()
    End Sub

    Protected Sub btnDelSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Restarts the delete search at page index 0 by file name ascending, keeping pagDelete's
        ' current page size.
        BindDeleteView(pagDelete._PageSize, 0, "filename", "ASC")
    End Sub
End Class
