' Lets a user browse the image folders under the web's template path as a tree, list a folder's
' image files, assign categories to them and delete them. On first load it builds the tree from
' settings, binds the category checkboxes and filter list, and sets the labels; later requests
' rely on the controls keeping their own state. Each tree node value holds three ";"-separated
' parts: the template-relative folder path, the absolute disk path, and the part after the
' template path. Handlers split that value, and the image link's CommandArgument (relative folder
' plus file name) is the key used for categories and deletion.
Option Explicit On 
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Renmenex.ContentUpdate.UI.Controls
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.Labelling
Imports Renmenex.Utility

Partial Public Class tool_ImageCategoriesManager
    Inherits System.Web.UI.UserControl

#Region "Declarations"
    ''' <summary>
    ''' Instance fields are rebuilt on every request, so handlers reload pageObj, CUObj and
    ''' selectedCats themselves instead of expecting them to survive a postback.
    ''' </summary>
    Dim pageObj As Obj
    Dim CUObj As Renmenex.ContentUpdate.Image
    Private WithEvents img As WebControls.ImageButton
    ''' <summary>
    ''' Stays 0 when the UI language lookup throws.
    ''' </summary>
    Dim MaskLanguage As Integer
    Dim CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Set only by ImgLink_Click just before InitCategories, so that CategoriesList_ItemDataBound
    ''' can tick the clicked image's categories; otherwise Nothing and every box is left unticked.
    ''' </summary>
    Dim selectedCats As FileCategories

#End Region

#Region "Page Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Tree, lists and labels are built once; CULabelling must exist before InitFilterDropDown
        ' and Labelling use it.
        If Not IsPostBack Then
            Try
                MaskLanguage = Identity.UILanguageId
            Catch
            End Try
            CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

            InitTree()
            InitCategories()
            InitFilterDropDown()
            Labelling()
        End If

    End Sub

    Private Sub InitFilterDropDown()
        ' Other handlers test SelectedIndex, not the item values, so this order fixes the meaning:
        ' 1 hides categorised images, 2 hides integrated ones and enables deleting.
        ShowFilterDropDownList.Items.Add(New ListItem(CULabelling.getString("AllImagesLabel"), "0"))
        ShowFilterDropDownList.Items.Add(New ListItem(CULabelling.getString("NotCategorisedLabel"), "1"))
        ShowFilterDropDownList.Items.Add(New ListItem(CULabelling.getString("NotIntegratedLabel"), "2"))
    End Sub

    Private Sub InitCategories()
        Dim allcats As New FileCategories
        allcats.Load()
        CategoriesList.DataSource = allcats
        CategoriesList.DataBind()
    End Sub

    Private Sub InitTree()
        Dim imgpath As String
        Dim page_id As String
        page_id = Request.QueryString.Item("page_id")
        pageObj = New Obj
        pageObj.Load(page_id)
        ' Convert.ToInt32 turns a missing webid into 0 rather than throwing.
        pageObj.WebId = Convert.ToInt32(Request.QueryString.Item("webid"))

        ' Settings and template path may use "/", so the path is normalised to "\" for Directory
        ' calls.
        imgpath = Utility.GetSettingValue("webpath") & pageObj.Web.TemplatePath & Utility.GetSettingValue("ImageFolder") & "\"
        imgpath = imgpath.Replace("/", "\")
        Dim stringSeparators(1) As String
        stringSeparators(0) = pageObj.Web.TemplatePath.Replace("/", "\")
        Dim rootNode As New TreeNode
        rootNode.Text = Utility.GetSettingValue("ImageFolder")
        ' Splitting on the template path keeps the text after it; e.g. "D:\w\t\images\" split on
        ' "\t\" gives "images\". The template path must have text on both sides, or index 1 is
        ' missing. Unlike child nodes, this third part has no leading "\".
        rootNode.Value = pageObj.Web.TemplatePath & Utility.GetSettingValue("ImageFolder") & "\;" & imgpath & ";" & imgpath.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(1)
        DirectoriesTreeView.Nodes.Add(rootNode)
        FillTree(rootNode, imgpath)
    End Sub

    Private Sub Labelling()
        FolderHeader.InnerText = CULabelling.getString("FolderLabel")
        ImagesHeader.InnerText = CULabelling.getString("ImagesLabel")
        CategoriesHeader.InnerText = CULabelling.getString("CategoriesLabel")

        SaveButton.Text = CULabelling.getString("SaveButton")
        ImageUploadButton.Text = CULabelling.getString("ImagesUploadLabel")

        DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel")
        DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage")
        DeleteDeleteButton.Text = CULabelling.getString("DeleteButton")
        DeleteCancelButton.Text = CULabelling.getString("CancelButton")
        DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton")

        DeleteButton.Text = CULabelling.getString("DeleteButton")
        ShowImagesButton.Text = CULabelling.getString("ShowImagesButton")
    End Sub


    Private Sub FillTree(ByVal parentNode As TreeNode, ByVal path As String)
        Dim sdir As String
        ' Depth-first: each child gets its whole subtree before it is attached to its parent.
        For Each sDir In Directory.GetDirectories(path)

            ' Folders named "cuimgpath" in any case are skipped together with everything below
            ' them.
            If GetDirectoryName(sDir).ToLower <> "cuimgpath" Then

                Dim node As New TreeNode
                node.Text = GetDirectoryName(sDir)
                Dim stringSeparators(1) As String
                stringSeparators(0) = pageObj.Web.TemplatePath.Replace("/", "\")
                ' IndexOf must find the template path in sDir, or Substring gets -1 and throws;
                ' the first part gets a trailing "\" and the third a leading "\".
                node.Value = sDir.Substring(sDir.IndexOf(pageObj.Web.TemplatePath.Replace("/", "\"))) & "\;" & sDir & ";\" & sDir.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(1)

                FillTree(node, sDir)
                parentNode.ChildNodes.Add(node)
            End If
        Next
    End Sub

    Private Function GetDirectoryName(ByVal path As String) As String
        ' Returns text after the last backslash, e.g. "D:\w\images" gives "images"; without a
        ' backslash the whole string comes back.
        Return path.Substring(path.LastIndexOf("\") + 1)
    End Function

    Private Sub InitPictures()
        Dim message As String = ""
        ' Part 1 of the node value is the absolute folder on disk.
        Dim di As New IO.DirectoryInfo(DirectoriesTreeView.SelectedValue.Split(";")(1))
        ' Delete is offered only in the "not integrated" filter.
        If ShowFilterDropDownList.SelectedIndex = 2 Then
            DeleteButton.Visible = True
        Else
            DeleteButton.Visible = False
        End If

        ' Every file is bound; Imagerepeater_ItemDataBound hides non-images and filtered ones.
        Imagerepeater.DataSource = di.GetFiles
        Imagerepeater.DataBind()
    End Sub
    Private Sub ClearPictures()
        If ShowFilterDropDownList.SelectedIndex = 2 Then
            DeleteButton.Visible = True
        Else
            DeleteButton.Visible = False
        End If
        ' Leaves the list empty after a folder change until Show images is pressed.
        Imagerepeater.DataSource = Nothing
        Imagerepeater.DataBind()
    End Sub

#End Region

#Region "Events"
    Protected Sub DirectoriesTreeView_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirectoriesTreeView.SelectedNodeChanged
        IconBar.Visible = True
        Dim dbo As String
        ' The per-user folder name is the DBOwner setting plus the login name, Base64-encoded so
        ' it is usable as a folder name.
        dbo = Utility.GetSettingValue("DBOwner") & Identity.Name
        Dim encodedstring As String = Utility.Base64Encode(dbo)
        Dim currentDirectory As New DirectoryInfo(Utility.GetSettingValue("FileFtpPath") & encodedstring)
        If currentDirectory.Exists = False Then
            Dim myDirectoryInfo As New DirectoryInfo(Utility.GetSettingValue("FileFtpPath") & "_Template")
            ' A missing user folder is created with the access rules copied from the "_Template"
            ' folder.
            currentDirectory.Create(myDirectoryInfo.GetAccessControl)
        End If

        ViewState.Add("directory", currentDirectory.FullName)
        ' targetpath is what DeleteDeleteButton_Click joins with file names later, since the tree
        ' value is split again on each request.
        ViewState.Add("targetpath", DirectoriesTreeView.SelectedValue.Split(";")(1))
        ViewState.Add("relativepath", DirectoriesTreeView.SelectedValue.Split(";")(0).Replace("\", "/"))
        ' Switching folders drops ticked categories and the old image list.
        ResetCategoryList()
        ClearPictures()
    End Sub
    Protected Sub CategoriesList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        ' Header, footer and separator rows carry no category and are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim CategoryOption As HtmlControls.HtmlInputCheckBox = CType(e.Item.FindControl("CategoriesBox"), HtmlControls.HtmlInputCheckBox)
            Dim CategoryLabel As HtmlControls.HtmlGenericControl = CType(e.Item.FindControl("CategoryLabel"), HtmlControls.HtmlGenericControl)

            Dim value As FileCategory = e.Item.DataItem
            CategoryOption.Value = value.ID
            CategoryLabel.InnerText = value.Bezeichnung

            If Not selectedCats Is Nothing Then

                ' The checkbox value holds the category ID that SaveButton_Click reads back with
                ' CInt.
                CategoryOption.Checked = selectedCats.ContainsCategory(value.ID)
            End If
        End If
    End Sub

    Protected Sub Imagerepeater_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        ' The header row binds before any item row, so CUObj is ready when items use it.
        If e.Item.ItemType = ListItemType.Header Then
            pageObj = New Obj
            pageObj.Load(Request.QueryString.Item("page_id"))
            pageObj.WebId = Convert.ToInt32(Request.QueryString.Item("webid"))
            ' Uses the first image of the first container (1-based) only as a template for preview
            ' URLs of the selected folder.
            CUObj = CType(pageObj.Containers(1), Obj).Images(1)
            CUObj.Properties("Templatepath").Value = DirectoriesTreeView.SelectedValue.Split(";")(0).Replace("\", "/")
            ' Part 2 of the node value is the folder below the template path.
            CUObj.Properties("Path").Value = DirectoriesTreeView.SelectedValue.Split(";")(2).Replace("\", "/")
        End If


        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then

            Dim value As IO.FileInfo = e.Item.DataItem

            ' Despite its name this flag means "row stays visible"; the filter clears it for
            ' images it hides.
            Dim IsImage As Boolean = True

            ' Extension checks are case-insensitive; any other file's row is hidden outright.
            If value.Extension.ToLower = ".jpg" Or value.Extension.ToLower = ".gif" Or value.Extension.ToLower = ".bmp" Or value.Extension.ToLower = ".jpeg" Or value.Extension.ToLower = ".png" Then

                Select Case ShowFilterDropDownList.SelectedIndex
                    Case 1
                        'Check If Categorized
                        If CheckIfCategorised(value.Name, CUObj.Properties("Templatepath").Value) Then
                            e.Item.Visible = False
                            IsImage = False
                        End If
                        Exit Select
                    Case 2
                        'Check If Item Is Implemented 
                        If CheckIfIntegrated(value.Name, CUObj.Properties("Templatepath").Value) Then
                            e.Item.Visible = False
                            IsImage = False
                        End If
                        Exit Select
                End Select

                If IsImage Then
                    ' Sets a 90x70 preview before Src is read to build the thumbnail URL.
                    CUObj.Preview = True
                    CUObj.Width = 90
                    CUObj.Height = 70

                    CUObj.PreviewFileName = value.Name
                    Dim imgFile As WebControls.Image = CType(e.Item.FindControl("imgButton"), WebControls.Image)
                    Dim imgLink As WebControls.LinkButton = CType(e.Item.FindControl("linkbutton1"), WebControls.LinkButton)
                    imgFile.ImageUrl = CUObj.Src
                    ' E.g. "/t/images/" plus "a.jpg" gives "/t/images/a.jpg", used as the category
                    ' key and, after the last "/", as the file name to delete.
                    imgLink.CommandArgument = DirectoriesTreeView.SelectedValue.Split(";")(0).Replace("\", "/") & value.Name

                End If
            Else
                e.Item.Visible = False
            End If


        End If

    End Sub

    Private Function CheckIfCategorised(ByVal filename As String, ByVal path As String) As Boolean
        Dim imgCats As New FileCategories
        imgCats.Filename = path & filename
        imgCats.LoadFileCategories()
        ' Any stored category, even one, counts as categorised.
        If imgCats.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function CheckIfIntegrated(ByVal filename As String, ByVal path As String) As Boolean
        Return Renmenex.ContentUpdate.Image.Exists(filename, path)
    End Function

    Protected Sub ImgLink_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim link As WebControls.LinkButton = CType(sender, WebControls.LinkButton)
        ' The link's parent must be the image's div, or this cast fails.
        Dim imgDiv As HtmlControls.HtmlGenericControl = CType(link.Parent, HtmlControls.HtmlGenericControl)
        Dim imgCats As New FileCategories

        ' SelectedImage works as a toggle and mode flag: a different image enters single-image
        ' mode, clicking the same one again leaves it.
        If SelectedImage.Text <> link.CommandArgument Then
            ' Hides every image checkbox so only the clicked image is edited.
            ClearSelection(False)

            imgCats.Filename = link.CommandArgument
            imgCats.LoadFileCategories()
            selectedCats = imgCats
            ' Rebinding lets CategoriesList_ItemDataBound tick this image's stored categories from
            ' selectedCats.
            InitCategories()
            SelectedImage.Text = imgCats.Filename
            imgDiv.Attributes.Item("class") = "imglistCategoriesSelected"
        Else
            ' Back to multi-select: checkboxes shown again, categories unticked.
            ClearSelection(True)
            ResetCategoryList()
            SelectedImage.Text = ""
        End If
    End Sub
    Private Sub ClearSelection(ByVal enableBox As Boolean)
        For Each item As WebControls.RepeaterItem In Imagerepeater.Items
            Dim imgCheckbox As HtmlControls.HtmlInputCheckBox = CType(item.FindControl("ImageBox"), HtmlControls.HtmlInputCheckBox)
            imgCheckbox.Visible = enableBox
            ' Assumes the checkbox sits directly inside the image div.
            Dim imgDiv As HtmlControls.HtmlGenericControl = CType(imgCheckbox.Parent, HtmlControls.HtmlGenericControl)
            imgCheckbox.Checked = False
            imgDiv.Attributes.Item("class") = "imglistCategories"
        Next
    End Sub
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        If SelectedImage.Text <> "" Then
            ' In single-image mode the stored categories are removed first, so the ticked set
            ' replaces them.
            FileCategory.RemoveCategories(SelectedImage.Text)
            For Each item As WebControls.RepeaterItem In CategoriesList.Items
                Dim CategoryOption As HtmlControls.HtmlInputCheckBox = CType(item.FindControl("CategoriesBox"), HtmlControls.HtmlInputCheckBox)

                If CategoryOption.Checked Then
                    Dim cat As New FileCategory
                    cat.ID = CInt(CategoryOption.Value)
                    cat.SetCategory(SelectedImage.Text)
                End If
            Next
            ClearSelection(True)
            SelectedImage.Text = ""
        Else
            ' In multi-select mode the ticked categories are added to each ticked image without
            ' removing existing ones.
            For Each item As WebControls.RepeaterItem In Imagerepeater.Items
                Dim imgCheckbox As HtmlControls.HtmlInputCheckBox = CType(item.FindControl("ImageBox"), HtmlControls.HtmlInputCheckBox)

                If imgCheckbox.Checked Then
                    Dim imgLink As WebControls.LinkButton = CType(item.FindControl("linkbutton1"), WebControls.LinkButton)
                    For Each oitem As WebControls.RepeaterItem In CategoriesList.Items
                        Dim CategoryOption As HtmlControls.HtmlInputCheckBox = CType(oitem.FindControl("CategoriesBox"), HtmlControls.HtmlInputCheckBox)
                        If CategoryOption.Checked Then
                            Dim cat As New FileCategory
                            cat.ID = CInt(CategoryOption.Value)
                            cat.SetCategory(imgLink.CommandArgument)
                        End If
                    Next

                    ' Unticks a processed image so the next save does not apply to it again.
                    imgCheckbox.Checked = False
                End If
            Next
        End If
        ' Only unticks the boxes; the category list is not rebound.
        ResetCategoryList()

    End Sub
    Private Sub ResetCategoryList()
        For Each item As WebControls.RepeaterItem In CategoriesList.Items
            Dim CategoryOption As HtmlControls.HtmlInputCheckBox = CType(item.FindControl("CategoriesBox"), HtmlControls.HtmlInputCheckBox)
            CategoryOption.Checked = False
        Next
    End Sub

    Protected Sub ImageUploadButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Needs a selected tree node; passes its absolute and relative folder paths.
        FtpUpload.InitFtp(DirectoriesTreeView.SelectedValue.Split(";")(1), "", DirectoriesTreeView.SelectedValue.Split(";")(0))
    End Sub

    Protected Sub ShowImagesButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InitPictures()
    End Sub

    Protected Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        DeletePanel.Visible = True
        ' Refreshes the confirmation panel so its visibility change takes effect in the page.
        DeleteConfirmPanel.Update()
    End Sub

    Protected Sub DeleteCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        DeletePanel.Visible = False
        DeleteConfirmPanel.Update()
    End Sub

    Protected Sub DeleteDeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each item As WebControls.RepeaterItem In Imagerepeater.Items
            Dim imgCheckbox As HtmlControls.HtmlInputCheckBox = CType(item.FindControl("ImageBox"), HtmlControls.HtmlInputCheckBox)

            If imgCheckbox.Checked Then
                Dim imgLink As WebControls.LinkButton = CType(item.FindControl("linkbutton1"), WebControls.LinkButton)
                ' The file name after the last "/" of the key is joined with the ViewState folder
                ' path from the last node selection.
                Dim Filename = imgLink.CommandArgument.Substring(imgLink.CommandArgument.LastIndexOf("/") + 1)
                Try
                    Dim filinfo As New FileInfo(ViewState("targetpath") & "\" & Filename)
                    filinfo.Delete()
                Catch
                End Try
            End If
        Next
        DeletePanel.Visible = False
        DeleteConfirmPanel.Update()
        ' Rebinding drops deleted files from the list.
        InitPictures()
    End Sub

    ''' <summary>
    ''' Image-button counterpart of the cancel handler; it only hides the confirmation panel.
    ''' </summary>
    Protected Sub DeleteImageCancelButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        DeletePanel.Visible = False
        DeleteConfirmPanel.Update()
    End Sub
#End Region

End Class
