Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Renmenex.ContentUpdate.CUBusinessLogic

Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.ContentUpdate.UI.CUControls
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class ImageDialog
    Inherits System.Web.UI.Page

#Region "Methods (Private)"
    Private Sub InitDisableView(ByVal pageSize As Integer, ByVal pageindex As Integer, ByVal sortField As String, ByVal SortDirection As String)
        pagDisable._PageSize = pageSize
        pagDisable._CurrentPage = pageindex
        pagDisable._SortField = sortField
        pagDisable._SortDirection = SortDirection
        Dim total As Integer = 0

        ' Integer.TryParse sets categoryId to 0 when the selected value is empty or not a whole
        ' number, so the -1 start value only survives a successful parse of "-1".
        Dim categoryId As Integer = -1
        Integer.TryParse(drpDisCategory.SelectedValue, categoryId)
        Dim filename As String = txtDisFileName.Text.Trim()


        Dim filetype As String = drpDisFileType.SelectedValue.Trim()
        ' Both size bounds start as Nothing, which means no bound, and are handed to GetSizes
        ' together with the size dropdown.
        Dim fromSize As Nullable(Of Decimal)
        Dim toSize As Nullable(Of Decimal)
        GetSizes(drpDisSize, fromSize, toSize)
        Dim fromDate As Nullable(Of Date)
        ' An empty selection leaves the date bound as Nothing. Any other value must parse with
        ' Date.Parse under the current culture, or a FormatException leaves this method.
        If Not String.IsNullOrEmpty(drpDisFromDate.SelectedValue) Then
            fromDate = Date.Parse(drpDisFromDate.SelectedValue)
        End If
        Dim toDate As Nullable(Of Date)
        If Not String.IsNullOrEmpty(drpDisToDate.SelectedValue) Then
            toDate = Date.Parse(drpDisToDate.SelectedValue)
        End If
        Dim templatepath As String = imageObj.Properties("templatePath").Value


        Dim disabledImageList As New CubImage
        ' total is still 0 here and is what the pager receives afterwards, so the pager's record
        ' count depends on GetGrid filling it. The returned list holds only the requested page.
        Dim list As List(Of CubImage) = disabledImageList.GetGrid(templatepath, Nothing, Nothing, False, categoryId, filename, filetype, fromSize, toSize, _
                                                fromDate, toDate, pageindex, pageSize, sortField, SortDirection, total)

        repDisableImage.Visible = True
        repDisableImage.DataSource = list
        repDisableImage.DataBind()

        ' The total is set before Refresh so the pager can work out its page count for the current
        ' page index.
        pagDisable._TotalRecord = total
        pagDisable.Refresh(pageindex)
        ImageListRepeater.Visible = False
        ImageRepeater.Visible = False
        pnlCTSearch.Visible = False
        updDisable.Update()
    End Sub
    ''' <summary>
    ''' Shows DeleteTab only when the imageadmin column of the current contact's CU_CONTACT row
    ''' converts to True. No row gives Nothing, which CBool turns into False. A NULL column makes
    ''' CBool throw, and the Catch then hides the tab too, so any failure ends with no delete tab.
    ''' </summary>
    Private Sub CheckDeletePermission()
        Dim contactId As Integer = 0
        contactId = Identity.ContactId
        ' The contact id goes in as a parameter rather than being joined into the SQL text.
        Dim cmd As New SqlCommand("select imageadmin from CU_CONTACT WHERE contact_id=@contact_id", conn)
        Dim oParam As SqlParameter
        oParam = New SqlParameter()
        oParam.ParameterName = "@contact_id"
        oParam.Value = contactId
        cmd.Parameters.Add(oParam)
        Try
            ' The connection is opened only when it is not already open, so this works whether or
            ' not an earlier step in the request opened it.
            If Not conn.State = ConnectionState.Open Then
                conn.Open()
            End If

            Dim canDeleteImgFile As Boolean = CBool(cmd.ExecuteScalar())
            If (canDeleteImgFile) Then
                DeleteTab.Visible = True
            Else
                DeleteTab.Visible = False
            End If
        Catch ex As Exception
            DeleteTab.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Performance issue: Without it the system will check the usage of the image on database in every step
    ''' </summary>
    Private Function CheckInusedStatus(ByVal checkFolder As String, ByVal filename As String)
        ' The in-use list is filled from the database only while inusedImages is Nothing. Later
        ' calls just do the Contains lookup and ignore their checkFolder argument, so the folder
        ' passed on the first call decides the list.
        If inusedImages Is Nothing Then
            ' Trims one leading and one trailing slash. For example, "/images/" becomes "images/"
            ' and then "images". A bare "/" stays as it is because of the Length > 1 tests.
            If checkFolder.StartsWith("/") And checkFolder.Length > 1 Then
                checkFolder = checkFolder.Substring(1)
            End If
            If checkFolder.EndsWith("/") And checkFolder.Length > 1 Then
                checkFolder = checkFolder.Substring(0, checkFolder.Length - 1)
            End If
            inusedImages = New List(Of String)

            ' SqlDataAdapter.Fill opens the connection itself when it is closed and closes it
            ' again afterwards.
            Dim da As New SqlDataAdapter("udsp_CU_Get_Inused_Images", conn)
            da.SelectCommand.CommandType = CommandType.StoredProcedure

            Dim oparam As New SqlParameter
            oparam.ParameterName = "@folder"
            oparam.Value = checkFolder
            da.SelectCommand.Parameters.Add(oparam)
            Dim ds As New DataSet
            da.Fill(ds)

            For Each row As DataRow In ds.Tables(0).Rows
                ' Each entry is folder.FullName followed directly by the stored filename, with no
                ' separator added. For example, "C:\site\images\" and "a.jpg" give
                ' "C:\site\images\a.jpg". The filename argument must be built the same way,
                ' because Contains compares exact, case-sensitive strings.
                inusedImages.Add(folder.FullName + row("filename").ToString())
            Next
        End If

        If inusedImages.Contains(filename) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Performance issue: Without it the system will check the usage of the image on database in every step
    ''' </summary>
    Private Function GetInusedImages(ByVal checkFolder As String) As List(Of String)
        ' Runs the same stored procedure as CheckInusedStatus, but passes checkFolder unchanged,
        ' returns bare filenames without a folder prefix and caches nothing, so every call queries
        ' again.
        Dim usedImages As New List(Of String)


        Dim da As New SqlDataAdapter("udsp_CU_Get_Inused_Images", conn)
        da.SelectCommand.CommandType = CommandType.StoredProcedure

        Dim oparam As New SqlParameter
        oparam.ParameterName = "@folder"
        oparam.Value = checkFolder
        da.SelectCommand.Parameters.Add(oparam)
        Dim ds As New DataSet
        da.Fill(ds)

        For Each row As DataRow In ds.Tables(0).Rows
            usedImages.Add(row("filename").ToString())
        Next
        Return usedImages
    End Function
    ''' <summary>
    ''' Returns True only when udsp_CU_Get_Image_Status yields a first value that converts to 1. No
    ''' row, NULL or any other number gives False. The connection is closed in Finally in every
    ''' case, and errors are rethrown with Throw, which keeps the original stack trace.
    ''' </summary>
    Private Function IsDisabledImage(ByVal imageName As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim cmd As New SqlCommand("udsp_CU_Get_Image_Status", conn)
            If conn.State = ConnectionState.Closed Then
                conn.Open()
            End If
            cmd.CommandType = CommandType.StoredProcedure

            Dim in_folder As New SqlParameter()
            in_folder.ParameterName = "@folder"
            ' Sends only folder.Name, the last segment of the folder path, not a full or trimmed
            ' path.
            in_folder.Value = folder.Name

            cmd.Parameters.Add(in_folder)

            in_folder = New SqlParameter()
            in_folder.ParameterName = "@filename"
            in_folder.Value = imageName

            cmd.Parameters.Add(in_folder)

            Dim oResult As Object = cmd.ExecuteScalar()
            ' No row gives Nothing and a NULL column gives DBNull. Both skip the Int32 conversion
            ' and leave result False.
            If Not Convert.IsDBNull(oResult) And oResult IsNot Nothing Then
                If Convert.ToInt32(oResult) = 1 Then
                    result = True
                End If
            End If

        Catch ex As Exception
            Throw
        Finally
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The pager links and the sort links (Sort_Click) both hand the clicked LinkButton to
    ''' RepeaterItemCommand, so paging and sorting share one path.
    ''' </summary>
    Protected Sub lnkPager_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedButton As LinkButton = CType(sender, LinkButton)
        RepeaterItemCommand(clickedButton)
    End Sub

    ''' <summary>
    ''' For each data row, sets a 90x70 thumbnail and the tooltip data that the page reads from the
    ''' t* attributes. Header and footer rows are skipped.
    ''' </summary>
    Protected Sub ImageRepeater_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles ImageRepeater.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim oImage As CubImage = e.Item.DataItem

            Dim temFilename As String = oImage.FileName
            Dim referFilename As String = UtilCommon.DisplayReferFilename(temFilename, oImage.ReferFileName)
            Dim ImgButton As ImageButton = e.Item.FindControl("ImgButton")
            ImgButton.ImageUrl = imageObj.ProcessImage(temFilename, 90, 70)

            ' CommandArgument has six pipe-separated fields: the Base64 filename, the current page
            ' as plain text, then the Base64 sort field, sort direction, CurrentList and refer
            ' name. Base64 never contains "|", so Split in Image_Preview cannot be thrown off by
            ' the values.
            ImgButton.CommandArgument = String.Format("{0}|{1}|{2}|{3}|{4}|{5}", Utility.Base64Encode(temFilename), PagingControl1._CurrentPage, Utility.Base64Encode(PagingControl1._SortField), Utility.Base64Encode(PagingControl1._SortDirection), Utility.Base64Encode(CurrentList.ToString()), Utility.Base64Encode(referFilename))
            Dim iTargetExtraInfo As String
            ' Resolution, dpi and size are added only when the file exists and opens as a Bitmap.
            ' Otherwise they are left out silently, and only tsrc and tname are set. The size is
            ' bytes divided by 1000, e.g. 153600 bytes gives "153.6 kb".
            If (System.IO.File.Exists(filepath + temFilename)) Then
                Try
                    Dim myImage As New Bitmap(filepath + temFilename)
                    Dim myFile As New FileInfo(filepath & temFilename)
                    ImgButton.Attributes.Add("tresolution", myImage.Size.Width & " x " & myImage.Size.Height)
                    ImgButton.Attributes.Add("tdpi", myImage.HorizontalResolution.ToString() + " dpi")
                    ImgButton.Attributes.Add("tsize", (myFile.Length / 1000).ToString() + " kb")
                    ' Disposing the Bitmap releases the lock it holds on the file, which would
                    ' otherwise block deleting or replacing the image.
                    myImage.Dispose()
                    myFile = Nothing
                    myImage = Nothing
                Catch ex As Exception

                End Try
            End If
            iTargetExtraInfo = imageObj.ProcessImage(temFilename, TooltipImageWidth, TooltipImageHeight)
            ImgButton.Attributes.Add("tsrc", iTargetExtraInfo)
            ImgButton.Attributes.Add("tname", temFilename & referFilename)
        End If
    End Sub
    ''' <summary>
    ''' List-view counterpart of ImageRepeater_ItemDataBound. Data rows get text cells, a clickable
    ''' row and tooltip attributes, and the header row gets the sort links.
    ''' </summary>
    Protected Sub ImageListRepeater_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles ImageListRepeater.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim oImage As CubImage = e.Item.DataItem


            Dim ImagenameLiteral As Literal = e.Item.FindControl("ImagenameLiteral")
            Dim DateLiteral As Literal = e.Item.FindControl("DateLiteral")
            Dim SizeLiteral As Literal = e.Item.FindControl("SizeLiteral")
            Dim temFilename As String = oImage.FileName
            Dim referFilename As String = UtilCommon.DisplayReferFilename(temFilename, oImage.ReferFileName)
            ImagenameLiteral.Text = temFilename & referFilename
            DateLiteral.Text = oImage.Modified.ToString("dd.MM.yyyy HH:mm:ss")
            ' N2 always shows two decimals, e.g. 153.6 gives "153.60 kb", with the separator of
            ' the current culture.
            SizeLiteral.Text = oImage.FileSize.ToString("N2") + " kb"

            Dim SelectButton As ImageButton = e.Item.FindControl("SelectButton")
            SelectButton.CommandArgument = String.Format("{0}|{1}|{2}|{3}|{4}|{5}", Utility.Base64Encode(temFilename), PagingControl1._CurrentPage, Utility.Base64Encode(PagingControl1._SortField), Utility.Base64Encode(PagingControl1._SortDirection), Utility.Base64Encode(CurrentList.ToString()), Utility.Base64Encode(referFilename))

            Dim imagerow As HtmlTableRow = e.Item.FindControl("imagerow")
            ' The whole table row posts back as if SelectButton had been clicked, so clicking
            ' anywhere on the row selects the image.
            Dim cscript As String = ClientScript.GetPostBackClientHyperlink(SelectButton, "click")
            imagerow.Attributes.Add("onclick", cscript)

            Dim tdImageCol As HtmlTableCell = e.Item.FindControl("tdImageCol")
            Dim iTargetExtraInfo As String
            If System.IO.File.Exists(filepath + temFilename) Then

                Try
                    Dim myImage As New Bitmap(filepath + temFilename)
                    tdImageCol.Attributes.Add("tresolution", myImage.Size.Width & " x " & myImage.Size.Height)
                    tdImageCol.Attributes.Add("tdpi", myImage.HorizontalResolution.ToString() + " dpi")
                    myImage.Dispose()
                    myImage = Nothing
                Catch ex As Exception

                End Try
            End If
            iTargetExtraInfo = imageObj.ProcessImage(temFilename, TooltipImageWidth, TooltipImageHeight)
            tdImageCol.Attributes.Add("tsrc", iTargetExtraInfo)
            tdImageCol.Attributes.Add("tname", temFilename & referFilename)
            ' Here tsize reuses the list's size text, which comes from oImage.FileSize, not from
            ' the file's length on disk as in the grid view.
            tdImageCol.Attributes.Add("tsize", SizeLiteral.Text)

        End If

        ' Each header link gets its database sort field ("filename", "modified", "filesize") and a
        ' label key from MakeSortItem, along with the current page and sort state.
        If e.Item.ItemType = ListItemType.Header Then
            Dim currentPageIndex As Integer = PagingControl1._CurrentPage
            Dim sortField As String = PagingControl1._SortField
            Dim sortDirection As String = PagingControl1._SortDirection
            Dim SortItem As LinkButton = e.Item.FindControl("ImagenameHeader")
            MakeSortItem(SortItem, currentPageIndex, "filename", sortField, sortDirection, "DocumentLabel")
            SortItem = e.Item.FindControl("DateHeader")
            MakeSortItem(SortItem, currentPageIndex, "modified", sortField, sortDirection, "DateLabel")
            SortItem = e.Item.FindControl("SizeHeader")
            MakeSortItem(SortItem, currentPageIndex, "filesize", sortField, sortDirection, "SizeLabel")
        End If


    End Sub

    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim clickedButton As LinkButton = CType(sender, LinkButton)
        RepeaterItemCommand(clickedButton)
    End Sub

#End Region

#Region "Methods (Public)"
    Public Sub Page_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Fills the preview popup from the clicked image's six-field CommandArgument. Field 5 (the
    ''' refer name) is read only when present, so shorter arguments still work.
    ''' </summary>
    Public Sub Image_Preview(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim PreviewButton As ImageButton = sender

        Dim ButtonProperties As String() = PreviewButton.CommandArgument.Split("|")
        Dim filename As String = Utility.Base64Decode2(ButtonProperties(0))
        Dim referFilename As String = String.Empty
        If ButtonProperties.Length > 5 Then
            referFilename = Utility.Base64Decode2(ButtonProperties(5))
        End If
        PreviewImage.ImageUrl = imageObj.ProcessImage(filename, TooltipImageWidth, TooltipImageHeight)
        If (System.IO.File.Exists(filepath + filename)) Then
            Try
                Dim myImage As New Bitmap(filepath + filename)
                Dim myFile As New IO.FileInfo(filepath & filename)
                PreviewSize.Text = (myFile.Length / 1000).ToString() + " kb"
                PreviewResolution.Text = myImage.Size.Width & " x " & myImage.Size.Height
                PreviewDPI.Text = myImage.HorizontalResolution.ToString() + " dpi"
                ' The full server path is URL-encoded into the download link's query string so
                ' that spaces and backslashes survive.
                PreviewDownloadButton.NavigateUrl = "filedownload.ashx?file=" & HttpUtility.UrlEncode(myFile.FullName)
                myImage.Dispose()
            Catch ex As Exception
            End Try
        End If

        PreviewFilename.Text = filename & referFilename

        ' Offers deletion only when Image.Exists is False for this filename under the template
        ' path. Otherwise the delete button is hidden.
        If Image.Exists(filename, imageObj.Properties("templatepath").Value) Then
            PreviewDeleteButton.Visible = False
        Else
            PreviewDeleteButton.Visible = True
            ' The delete argument has five fields: the Base64 full path (filepath plus filename)
            ' and then fields 1 to 4 of the incoming argument, still encoded. OKDeleteButton_Click
            ' reads this layout back, with field 4 as the view flag.
            PreviewDeleteButton.CommandArgument = String.Format("{0}|{1}|{2}|{3}|{4}", Utility.Base64Encode(filepath + filename), ButtonProperties(1), ButtonProperties(2), ButtonProperties(3), ButtonProperties(4))
        End If
        ' The choose button carries the plain, unencoded filename, which PreviewChooseButton_Click
        ' assigns directly to imageObj.FileName.
        PreviewChooseButton.CommandArgument = filename
        PreviewPopUp.Visible = True
        PreviewPanel.Update()
    End Sub

    ''' <summary>
    ''' Fills the delete-confirm preview from the clicked button's argument. Field 4, when present,
    ''' is decoded and shown after the filename.
    ''' </summary>
    Public Sub DeleteImage_Preview(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim PreviewButton As ImageButton = sender
        Dim ButtonProperties As String() = PreviewButton.CommandArgument.Split("|")
        Dim filename As String = Utility.Base64Decode2(ButtonProperties(0))
        Dim pageindex As Integer
        Integer.TryParse(ButtonProperties(1), pageindex)
        Dim sortfield As String = Utility.Base64Decode2(ButtonProperties(2))
        Dim sortdirection As String = Utility.Base64Decode2(ButtonProperties(3))
        Dim referFilename As String = String.Empty
        If ButtonProperties.Length > 4 Then
            referFilename = Utility.Base64Decode2(ButtonProperties(4))
        End If

        If (System.IO.File.Exists(filepath + filename)) Then
            Try
                Dim myImage As New Bitmap(filepath + filename)
                Dim myFile As New IO.FileInfo(filepath & filename)
                DeletePreviewSize.Text = (myFile.Length / 1000).ToString() + " kb"
                DeletePreviewResolution.Text = myImage.Size.Width & " x " & myImage.Size.Height
                DeletePreviewDPI.Text = myImage.HorizontalResolution.ToString() + " dpi"
                myImage.Dispose()
                myFile = Nothing
                myImage = Nothing
            Catch ex As Exception

            End Try
        End If

        DeletePreviewImg.ImageUrl = imageObj.ProcessImage(filename, TooltipImageWidth, TooltipImageHeight)
        DeletePreviewFilename.Text = filename & referFilename


        ' The argument is passed on unchanged so that the confirm button sees exactly the fields
        ' this preview was opened with.
        DeleteConfirmed.CommandArgument = PreviewButton.CommandArgument
        MyPreviewPopuppanel.Visible = True
    End Sub

    ''' <summary>
    ''' Resets to the first page sorted by filename ascending, passing True as the view flag.
    ''' </summary>
    Protected Sub ShowImagesList_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        BindSearchConditions(0)
        BindImages(PagingControl1._PageSize, 0, "filename", "ASC", True)
    End Sub

    ''' <summary>
    ''' After RetrieveFileInfo runs on imageObj, the list is rebound from page 0 by filename,
    ''' keeping the current CurrentList view.
    ''' </summary>
    Protected Sub btnRetrieveInformation_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim objRetrieveFileInformation As New RetrieveFileInformation()
        objRetrieveFileInformation.RetrieveFileInfo(imageObj)
        BindSearchConditions(0)
        BindImages(PagingControl1._PageSize, 0, "filename", "ASC", CurrentList)
    End Sub

    Protected Sub ClosePreviewPanel(ByVal sender As Object, ByVal e As EventArgs)
        PreviewPopUp.Visible = False
        PreviewPanel.Update()
    End Sub
    Protected Sub PreviewChooseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The previous filename and the PhysicalFileDto are taken from imageObj before FileName
        ' changes. UpdateStatus_CubImage and ChangePublishedImagesToDeleteStatus then act on what
        ' they captured, while the in-use flag and the copies are made for the new name.
        Dim previousFilename As String = imageObj.Properties("filename").Value
        Dim daoPhysicalFile As New PhysicalFileDto(imageObj)
        imageObj.FileName = PreviewChooseButton.CommandArgument
        SetInuseCubImage(imageObj.FileName)
        CreateCopiesImage(imageObj.FileName)
        UpdateStatus_CubImage(previousFilename)
        PreviewPopUp.Visible = False
        DeletePopUp.Visible = False
        SetView(1)

        UtilCommon.ChangePublishedImagesToDeleteStatus(daoPhysicalFile, imageObj.LanguageCode)

        RefreshCloseWindow(False, False)
    End Sub

    Protected Sub PreviewDeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        DeletePopUp.Visible = True
        DeletePanel.Update()
    End Sub

    ''' <summary>
    ''' Reads the argument from PreviewDeleteButton, not from the sender. Field 0 is the full path,
    ''' and fields 1 to 4 restore the page, sort and view so the list is rebound where the user was.
    ''' </summary>
    Protected Sub OKDeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ButtonProperties As String() = PreviewDeleteButton.CommandArgument.Split("|")
        Dim filename As String = Utility.Base64Decode2(ButtonProperties(0))
        Dim pageindex As Integer
        Integer.TryParse(ButtonProperties(1), pageindex)
        Dim sortfield = Utility.Base64Decode2(ButtonProperties(2))
        Dim sortdirection = Utility.Base64Decode2(ButtonProperties(3))
        Dim grid_show As Boolean = True
        ' Boolean.TryParse sets grid_show to False when the decoded text is not "True" or "False",
        ' so the True start value only matters for a successful parse.
        Boolean.TryParse(Utility.Base64Decode2(ButtonProperties(4)), grid_show)
        Dim img_info As New FileInfo(filename)
        'Delete Category

        FileCategory.RemoveCategories(imageObj.Properties("templatepath").Value + img_info.Name)
        img_info.Delete()

        HideCubImage(img_info.Name)

        BindImages(PagingControl1._PageSize, pageindex, sortfield, sortdirection, grid_show)
        DeletePopUp.Visible = False
        PreviewPopUp.Visible = False
        ImagesPanel.Update()

    End Sub

    Protected Sub CancelDeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        DeletePopUp.Visible = False
        DeletePanel.Update()
    End Sub
    Protected Sub DeleteCloseImage_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        DeletePopUp.Visible = False
        DeletePanel.Update()
    End Sub

    ''' <summary>
    ''' Fills the panel for the image chosen now. The 90x70 preview size and Preview flag are set
    ''' before Src is read, so the URL reflects them.
    ''' </summary>
    Private Sub InitChangeView()
        Dim changePath As String = Server.MapPath(imageObj.Properties("templatePath").Value) & imageObj.FileName

        imageObj.Width = 90
        imageObj.Height = 70
        imageObj.Preview = True
        CurrentImage.ImageUrl = imageObj.Src

        If System.IO.File.Exists(changePath) Then
            Try
                Dim myImage As New Bitmap(changePath)
                Dim myFile As New FileInfo(changePath)
                ChosenFilename.Text = imageObj.FileName & UtilCommon.DisplayReferFilename(imageObj.FileName, ReferFileName)
                ChosenSize.Text = (myFile.Length / 1000).ToString() + " kb"
                ChosenResolution.Text = myImage.Size.Width & " x " & myImage.Size.Height
                ChosenDPI.Text = myImage.HorizontalResolution.ToString() + " dpi"
                myImage.Dispose()
            Catch ex As Exception
                ' If the file cannot be opened as a Bitmap, only the filename is shown, and the
                ' size, resolution and dpi labels keep their earlier text.
                ChosenFilename.Text = imageObj.FileName & UtilCommon.DisplayReferFilename(imageObj.FileName, ReferFileName)
            End Try
        End If


        ' EditorReplaceUmlaut is called with True here and with False when saving in
        ' SaveButton_Click, so the legend passes through both directions.
        DescriptionBox.Text = Utility.EditorReplaceUmlaut(imageObj.Legend, True)

        ' Categories are bound unless the ImageCategories setting is "0" or empty, or the image's
        ' ImageCategories property is "false" in any letter case.
        If Not (Utility.GetSettingValue("ImageCategories") = "0" Or Utility.GetSettingValue("ImageCategories") = "" Or imageObj.Properties("ImageCategories").Value.ToLower = "false") Then
            BindMajorMinorCategories()
        End If


    End Sub

    ''' <summary>
    ''' With setting "2", loads the mandatory categories into MussRepeater and sets currentFilename.
    ''' Otherwise it hides that list and passes whatever currentFilename already holds to
    ''' InitSecondTaglist.
    ''' </summary>
    Private Sub InitMussTags()
        Dim catg As New FileCategories
        If Utility.GetSettingValue("ImageCategories") = "2" Then
            catg.Mandatory = "1"
            catg.Load()
            currentFilename = imageObj.Properties("templatepath").Value + imageObj.FileName
            MussRepeater.DataSource = catg
            MussRepeater.DataBind()
        Else
            MussTagsListAll.Visible = False
        End If

        InitSecondTaglist(currentFilename)
    End Sub

    ''' <summary>
    ''' Joins the hidden ids of checked rows with commas, e.g. "3,7,12". It returns an empty string
    ''' when none are checked.
    ''' </summary>
    Private Function GetSelectedMajorIDs() As String
        Dim result As String = String.Empty
        For Each item As RepeaterItem In MussRepeater.Items
            Dim checkbox As CheckBox = item.FindControl("CatBox")
            Dim hiddenId As HiddenField = item.FindControl("hiddenId")
            If checkbox.Checked Then
                If String.IsNullOrEmpty(result) Then
                    result = hiddenId.Value
                Else
                    result = result & "," & hiddenId.Value
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Binds the mandatory (major) categories and then always rebinds the minor list, which reads
    ''' the majors' checkboxes, so that the minor list follows the majors.
    ''' </summary>
    Private Sub BindMajorMinorCategories()
        If Utility.GetSettingValue("ImageCategories") = "2" Then
            Dim dao As New CubImageCategory
            Dim majors As List(Of CubImageCategory) = dao.GetActiveMajors()
            currentFilename = imageObj.Properties("templatepath").Value + imageObj.FileName
            MussRepeater.DataSource = majors
            MussRepeater.DataBind()
        Else
            MussTagsListAll.Visible = False
        End If

        BindMinorCategory()

    End Sub

    Protected Sub MussRepeater_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim lb As Label = e.Item.FindControl("CatLabel")
            Dim chkbox As CheckBox = e.Item.FindControl("CatBox")
            Dim hiddenFieldId As HiddenField = e.Item.FindControl("hiddenId")
            Dim cat As CubImageCategory = e.Item.DataItem

            lb.Text = cat.CategoryName
            ' Each checkbox shows whether the category is already assigned to the current image in
            ' the database.
            chkbox.Checked = cat.IsAssignedToCubImage(CurrentCubImageID)
            hiddenFieldId.Value = cat.ImageCategoryID.ToString

        End If
    End Sub

    ''' <summary>
    ''' The category id comes from the hidden field in the same repeater item. CInt throws if that
    ''' value is empty or not numeric.
    ''' </summary>
    Protected Sub CategoryChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chkbox As CheckBox = DirectCast(sender, CheckBox)
        Dim hiddenFielId As HiddenField = chkbox.Parent.FindControl("hiddenId")

        Dim iId As Integer = CInt(hiddenFielId.Value)
        AddRemoveMajorCatagory(chkbox, iId)
    End Sub

    Private Sub AddRemoveMajorCatagory(ByVal chkbox As CheckBox, ByVal imageCategoryID As Integer)
        If Utility.GetSettingValue("ImageCategories") = "2" Then 'Muss-Tags
            Dim dao As New CubImageCategory
            Dim alreadySelectecMajor As List(Of CubImageCategory) = dao.GetByCubImage(CurrentCubImageID)
            ' When exactly one major category is assigned and a box is unchecked, the change is
            ' refused: the warning popup shows and the box is checked again, with no database
            ' change. When the setting is not "2", nothing is written at all.
            If alreadySelectecMajor.Count = 1 And Not chkbox.Checked Then
                'First warning when removing the last Muss tag
                LastTagRemovedPopUp.Visible = True
                LastTagRemovedPanel.Update()

                chkbox.Checked = True
            Else
                If chkbox.Checked Then
                    dao.SetCategory(CurrentCubImageID, imageCategoryID)
                Else
                    dao.RemoveCategory(CurrentCubImageID, imageCategoryID)
                End If
                ' The minor list is rebound after every saved change, so it always matches the
                ' checked majors.
                BindMinorCategory()

            End If
        End If
    End Sub

    Private Sub InitSecondTaglist(ByVal filename As String)

        Dim catg As New FileCategories
        Dim count As Integer = 0
        If Utility.GetSettingValue("ImageCategories") = "2" Then
            catg.Filename = filename
            catg.LoadFileCategories()
        Else
            catg.Load()
        End If

        ' Declares an upper bound of catg.Count, so the array has Count+1 elements. For example, 3
        ' categories give indices 0 to 3, and catgList(3) stays 0 when it is passed on.
        Dim catgList(catg.Count) As Integer

        For count = 0 To catg.Count - 1
            catgList(count) = catg.Item(count).ID()
        Next

        If catg.Count > 0 Then
            catg = New FileCategories
            catg.Mandatory = "1"

            ' The filter clause keeps only non-mandatory categories (mandatory not 1, or NULL)
            ' that match the collected ids.
            catg.LoadCategoriesByCategories(catgList, "and (mandatory<>1 or mandatory is null)")

            TagsRepeater.DataSource = catg
            TagsRepeater.DataBind()

            TagsListAll.Visible = True
            newTag.Visible = True
        Else
            TagsListAll.Visible = False
            newTag.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the checkboxes of MussRepeater, so it must run after that repeater is bound. With
    ''' setting "2", it shows the minors of the checked majors and hides the list when none are
    ''' checked. Otherwise it shows all active minors.
    ''' </summary>
    Private Sub BindMinorCategory()
        Dim strMajorCatIds As String = String.Empty
        Dim imageCategoryDAO As New CubImageCategory
        If Utility.GetSettingValue("ImageCategories") = "2" Then
            strMajorCatIds = GetSelectedMajorIDs()
            If Not String.IsNullOrEmpty(strMajorCatIds) Then
                Dim minors As List(Of CubImageCategory) = imageCategoryDAO.GetActiveMinors(strMajorCatIds)
                TagsRepeater.DataSource = minors
                TagsRepeater.DataBind()

                TagsListAll.Visible = True
                newTag.Visible = True
            Else
                TagsListAll.Visible = False
                newTag.Visible = False
            End If
        Else
            Dim minors As List(Of CubImageCategory) = imageCategoryDAO.GetAllActiveMinors()
            TagsRepeater.DataSource = minors
            TagsRepeater.DataBind()

            TagsListAll.Visible = True
            newTag.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Each tag checkbox writes to the database as soon as it changes. Saving is not needed for tag
    ''' assignments.
    ''' </summary>
    Protected Sub TagChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chkbox As CheckBox = sender
        Dim hiddenFielId As HiddenField = chkbox.Parent.FindControl("hiddenId")

        Dim iId As Integer = CInt(hiddenFielId.Value)
        Dim dao As New CubImageCategory
        If chkbox.Checked Then
            dao.SetCategory(CurrentCubImageID, iId)
        Else
            dao.RemoveCategory(CurrentCubImageID, iId)
        End If
    End Sub
    ''' <summary>
    ''' Both branches save the legend, statuses and relations in the same order. The only difference
    ''' is that RefreshCloseWindow gets True when CommandArgument is "SaveClose", in any letter
    ''' case.
    ''' </summary>
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim saveButton As Button = sender
        If saveButton.CommandArgument.Equals("SaveClose", StringComparison.OrdinalIgnoreCase) Then
            imageObj.FileName = imageObj.FileName
            imageObj.Legend = Utility.EditorReplaceUmlaut(DescriptionBox.Text, False)
            ContainerEditor.ChangeAllStatus(imageObj)
            ChangeRelations()
            RefreshCloseWindow(True, False)
        Else
            imageObj.FileName = imageObj.FileName
            imageObj.Legend = Utility.EditorReplaceUmlaut(DescriptionBox.Text, False)
            ContainerEditor.ChangeAllStatus(imageObj)
            ChangeRelations()
            RefreshCloseWindow(False, False)
        End If
    End Sub
#End Region

End Class
