Imports System.Text
Imports System.Web.HttpContext
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports Renmenex.MessageHandler

Partial Public Class PageSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Label lookup built in Page_Load from the UI language id, then used by Labelling and the
    ''' event handlers for every visible string; it exists only after Page_Load has run.
    ''' </summary>
    Public CULabelling As Renmenex.Labelling.Labelling
    Private MaskLanguage As String
    ''' <summary>
    ''' Column key of the active sort, kept in ViewState so the sort survives postbacks; BindGrid
    ''' writes it and MakeSortItem and Search read it. It returns Nothing until the first BindGrid
    ''' call.
    ''' </summary>
    Private Property CurrentSortExpression() As String
        Get
            Return ViewState("_CurrentSortExpression_")
        End Get
        Set(ByVal Value As String)
            ViewState("_CurrentSortExpression_") = Value
        End Set
    End Property

    ''' <summary>
    ''' Direction flag, "0" or "1", for the active sort, stored beside CurrentSortExpression;
    ''' MakeSortItem offers the other value when the same column header is clicked again.
    ''' </summary>
    Private Property CurrentSortDirection() As String
        Get
            Return ViewState("_CurrentSortDirection_")
        End Get
        Set(ByVal Value As String)
            ViewState("_CurrentSortDirection_") = Value
        End Set
    End Property

    ''' <summary>
    ''' Object id of the directory page the search is rooted at; Page_Load copies it from the rootId
    ''' query value when one is given, otherwise the ViewState value from the earlier request is
    ''' kept.
    ''' </summary>
    Private Property RootID() As String
        Get
            Return ViewState("_RootID_")
        End Get
        Set(ByVal value As String)
            ViewState("_RootID_") = value
        End Set
    End Property

    ''' <summary>
    ''' Id of the directory page that add-file and add-directory actions write into; the handlers
    ''' that open those panels set it and btnAddFile_Click and btnSave_Click read it.
    ''' </summary>
    Private Property PageId() As String
        Get
            Return ViewState("_PageId_")
        End Get
        Set(ByVal value As String)
            ViewState("_PageId_") = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the search pattern from the text box: text containing % or * is used as given with
    ''' each * turned into %, so "ab*c" becomes "ab%c"; other text is wrapped, so "abc" becomes
    ''' "%abc%" and empty text becomes "%%".
    ''' </summary>
    Private ReadOnly Property KeyWord() As String
        Get
            If txtDirectory.Text.Contains("%") Or txtDirectory.Text.Contains("*") Then
                Return txtDirectory.Text.Replace("*", "%")
            Else
                Return "%" & txtDirectory.Text & "%"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Picks the procedure run by LoadPageSearch from the radio buttons: the directory search when
    ''' radDir is checked, the file search otherwise. The padding spaces keep the name separated
    ''' inside the exec text.
    ''' </summary>
    Private ReadOnly Property SPName() As String
        Get
            Return IIf(radDir.Checked, " udsp_PageSearch ", " udsp_SearchFileOnDirectoryPage ")
        End Get
    End Property
    ''' <summary>
    ''' Holds the message of the last caught exception or a labelled error text set by the handlers.
    ''' </summary>
    Public ErrorID As String
    Public ErrorKey As String
    Public ErrorValue As String
    Public execScript As String = ""

    ''' <summary>
    ''' Runs before the button handlers on every request; the order matters because Labelling loads
    ''' the root page by RootID, so RootID must be filled and CULabelling created before Labelling
    ''' runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MaskLanguage = "0"
        ' Identity.UILanguageId may throw; the fallback keeps the label lookup and search working
        ' with language "0".
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
            MaskLanguage = "0"
        End Try
        If Not (Request("rootId") Is Nothing) Then
            RootID = Request("rootId").ToString()
        End If

        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        Labelling()

        ErrorKey = String.Empty
        ErrorValue = String.Empty

        lblMessage.Text = String.Empty

        '------------------------
        'Add Tab'
        '------------------------

        MaskTabbar1.AddTab("Search", "#")

        '------------------------

        MaskTabbar1.SelectedTab = 0

        ' Only the first request binds, with sort field obj_id and direction "0"; postbacks rebind
        ' through the handlers, which reuse the stored sort.
        If Not Page.IsPostBack Then
            BindGrid("obj_id", "0")
        End If

        'Show hide checkbox
        Dim currentUser As User = New User(Identity.ContactId)
        ' The first two grid columns and the search button are shown only to users who are both
        ' administrators and internal; this is reapplied on each request.
        If currentUser.Role.IsAdministrator And currentUser.Internal Then
            grdPageSearch.Columns(0).Visible = True
            grdPageSearch.Columns(1).Visible = True
            btnSearchDirectory.Visible = True
        Else
            grdPageSearch.Columns(0).Visible = False
            grdPageSearch.Columns(1).Visible = False
            btnSearchDirectory.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Sets every caption from CULabelling and wires the page-level upload button. Because it runs
    ''' from Page_Load, on postbacks radDir.Checked already holds the posted choice when the
    ''' new-item button text is chosen.
    ''' </summary>
    Private Sub Labelling()
        btnSearchDirectory.Text = CULabelling.getString("mr_SearchLabel")
        lblNewDirectory.InnerText = CULabelling.getString("CreateNewObjectLabel")
        lblID.Text = CULabelling.getString("DirectoryNameLabel")
        btnSave.Text = CULabelling.getString("SaveButton")
        btnCancel.Text = CULabelling.getString("CancelButton")

        lblSubDirectory.Text = CULabelling.getString("SubDirectory")
        lblSameLevel.Text = CULabelling.getString("SameLevelDirectory")
        lblParentDirectory.Text = CULabelling.getString("ParentDirectory")

        radFileLabel.Text = CULabelling.getString("FileLabel")
        radDirLabel.Text = CULabelling.getString("public_Directory")

        lblDeleteSetting.InnerText = CULabelling.getString("ConfirmDeleteLabel")
        lblIDLabel.Text = CULabelling.getString("IDLabel")
        lblValueLabel.Text = CULabelling.getString("CaptionLabel")
        butDeleteDelete.Text = CULabelling.getString("DeleteButton")
        butDeleteCancel.Text = CULabelling.getString("CancelButton")
        btnDeleteDirectory.Text = CULabelling.getString("DeleteDirectoryButton")
        If radDir.Checked Then
            btnNewDirectory.Text = CULabelling.getString("NewDirectoryLabel")
        Else
            btnNewDirectory.Text = CULabelling.getString("AddFileButton")
        End If
        btnReplace.Value = CULabelling.getString("DirectoryReplaceButton")

        lblReplaceSetting.InnerText = CULabelling.getString("ConfirmReplaceFileLabel")
        lblReplaceIDLabel.Text = CULabelling.getString("IDLabel")
        lblReplaceValueLabel.Text = CULabelling.getString("CaptionLabel")
        lblReplaceUploadFileLabel.Text = CULabelling.getString("FileUploadLabel")
        butReplaceReplace.Text = CULabelling.getString("FileReplaceButton")
        butReplaceCancel.Text = CULabelling.getString("CancelButton")

        btnAddFileCancel.Text = CULabelling.getString("CancelButton")
        btnAddFile.Text = CULabelling.getString("SaveButton")
        lblAddNewFileLabel.Text = CULabelling.getString("FileUploadLabel")

        RadNewFileLabel.Text = CULabelling.getString("FileLabel")
        RadNewDirLabel.Text = CULabelling.getString("public_Directory")

        ' Loads the root directory page to build the argument for the client upload dialog.
        Dim rootPage As New Page
        rootPage.Load(CInt(RootID))
        Dim partDefault As Obj = Nothing
        Dim pageDefault As Obj = Nothing
        Dim partId As String = ""
        Dim pageIdValue As String = ""
        UtilDirectory.GetDefaultPageAndPart(rootPage, pageDefault, partDefault)
        If (Not (pageDefault Is Nothing)) Then
            partId = pageDefault.Id
        End If
        If (Not (partDefault Is Nothing)) Then
            pageIdValue = partDefault.Id
        End If
        ' Pipe-separated argument: "Upload", the root id, the default page's Id, the default
        ' part's Id, the language code and the web id; an empty string stands in for either Id
        ' when no default was found.
        Dim parameter = "Upload" & "|" & RootID & "|" & partId & "|" & pageIdValue & "|" & rootPage.LanguageCode & "|" & rootPage.WebId

        ' The click opens the client upload dialog with this argument.
        btnReplace.Attributes("onclick") = "openMultiUpload('" + parameter + "')"

    End Sub

    ''' <summary>
    ''' Header rows get sortable captions; in directory mode, data rows also get the full directory
    ''' path and a per-row upload link.
    ''' </summary>
    Private Sub grdPageSearch_ItemDataBound(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdPageSearch.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            Dim headerLink As LinkButton = CType(e.Row.FindControl("lnkID"), LinkButton)
            MakeSortItem(headerLink, "obj_id", CurrentSortExpression, CurrentSortDirection, "ID")

            headerLink = CType(e.Row.FindControl("lnkCaption"), LinkButton)
            MakeSortItem(headerLink, "caption", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("namelabel"))

            headerLink = CType(e.Row.FindControl("lnktemplatepath"), LinkButton)
            MakeSortItem(headerLink, "templatepath", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("filetemplatepath"))
            ' The path column is only sortable in file mode.
            If radFile.Checked Then
                headerLink = CType(e.Row.FindControl("lnkpath"), LinkButton)
                MakeSortItem(headerLink, "path", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("pathlabel"))
            End If

        ElseIf e.Row.RowType = DataControlRowType.DataRow Then
            ' Stays -1 in file mode and when the ID label is not numeric.
            Dim currrentObjectId As Integer = -1
            Dim templatepath = CType(e.Row.FindControl("templatepath"), Label)
            If radDir.Checked Then
                Dim DirectoryPath = CType(e.Row.FindControl("DirectoryPath"), Label)
                Integer.TryParse(CType(e.Row.FindControl("ID"), Label).Text, currrentObjectId)
                DirectoryPath.Text = UtilDirectory.GetFullDirectoryPath(currrentObjectId)
            End If

            ' Inserts one space after the first 100 characters of a long template path: a
            ' 130-character path becomes 100 characters, a space, then the remaining 30. Shorter
            ' paths are left as they are.
            Dim LimitComment As Object = 100

            If templatepath.Text.Length > LimitComment Then
                templatepath.Text = templatepath.Text.Substring(0, LimitComment) + " " + templatepath.Text.Substring(LimitComment)
            End If

            ' Builds the same upload argument as Labelling, but for the row's own directory page,
            ' and puts it in the row's butReplace link as a javascript href.
            If radDir.Checked Then
                Dim rowPage As New Page
                rowPage.Load(currrentObjectId)
                Dim partDefault As Obj = Nothing
                Dim pageDefault As Obj = Nothing
                Dim partId As String = ""
                Dim pageIdValue As String = ""
                UtilDirectory.GetDefaultPageAndPart(rowPage, pageDefault, partDefault)
                If (Not (pageDefault Is Nothing)) Then
                    partId = pageDefault.Id
                End If
                If (Not (partDefault Is Nothing)) Then
                    pageIdValue = partDefault.Id
                End If
                Dim parameter = "Upload" & "|" & currrentObjectId & "|" & partId & "|" & pageIdValue & "|" & rowPage.LanguageCode & "|" & rowPage.WebId
                Dim btnEdit As LinkButton = CType(e.Row.FindControl("butReplace"), LinkButton)
                btnEdit.Attributes("href") = "javascript:openMultiUpload('" + parameter + "')"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes nothing here; it copies the row's id and caption into the confirmation panel, and
    ''' butDeleteDelete_Click later reads lblIDValue to do the deletion.
    ''' </summary>
    Private Sub grdPageSearch_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdPageSearch.RowDeleting
        Dim selectedRow As GridViewRow = grdPageSearch.Rows.Item(e.RowIndex)
        Dim objectId = CType(selectedRow.FindControl("ID"), Label).Text
        Dim key = CType(selectedRow.FindControl("caption"), Label).Text

        pnlDelete.Visible = True
        lblIDValue.Text = objectId
        lblValueValue.Text = key
    End Sub

    ''' <summary>
    ''' Only commands whose argument parses as an integer are handled; the "replace" command, in any
    ''' letter case, loads that file and opens the replace panel with its id and file name, which
    ''' butReplaceReplace_Click reads back.
    ''' </summary>
    Private Sub grdPageSearch_RowCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdPageSearch.RowCommand
        Dim result As Integer = 0
        If Integer.TryParse(e.CommandArgument.ToString(), result) Then
            If e.CommandName.Equals("replace", StringComparison.OrdinalIgnoreCase) Then
                Dim selectedFile As New File
                selectedFile.Load(result)
                pnlReplace.Visible = True
                lblReplaceIDValue.Text = result
                lblReplaceValueValue.Text = selectedFile.FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the grid's edit event as an add action for the clicked row.
    ''' </summary>
    Private Sub grdPageSearch_AddCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grdPageSearch.RowEditing
        Dim selectedRow As GridViewRow = grdPageSearch.Rows.Item(e.NewEditIndex)
        Dim objectId = CType(selectedRow.FindControl("ID"), Label).Text
        Dim key = CType(selectedRow.FindControl("caption"), Label).Text
        ' In directory mode the new directory is placed relative to the clicked page; in file mode
        ' PageId becomes the parent directory page of the clicked file, so the new file lands
        ' beside it.
        If radDir.Checked Then
            pnlAddDirectory.Visible = True
            lblIDValue.Text = objectId
            lblValueValue.Text = key
            PageId = objectId
        Else
            pnlAddFile.Visible = True
            Dim selectedFile As New File
            selectedFile.Load(CInt(objectId))
            PageId = UtilDirectory.GetParentDirectoryPage(selectedFile).Id
        End If
    End Sub

    ''' <summary>
    ''' Sets a header link's caption and sort argument. Clicking the active column with direction
    ''' "0" requests "1" and shows the down arrow; the active column with any other direction
    ''' requests "0" with the up arrow; any other column requests "0" and shows no arrow.
    ''' currSortField must be non-null, which the first-load BindGrid ensures.
    ''' </summary>
    Private Sub MakeSortItem(ByVal link As LinkButton, ByVal sortField As String, ByVal currSortField As String, ByVal currSortDirection As String, ByVal label As String)
        Dim sortDirection As String = "0"
        Dim sortLabel As String = label
        If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            If currSortDirection.Equals("0", StringComparison.CurrentCultureIgnoreCase) Then
                sortDirection = "1"
                sortLabel = sortLabel & "<span sortdir=""down"" id=""0"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            Else
                sortLabel = sortLabel & "<span sortdir=""up"" id=""1"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            End If
        End If
        link.Text = sortLabel
        ' The argument is the Base64-encoded field and direction joined by "|", which Sort_Click
        ' splits and decodes.
        link.CommandArgument = String.Format("{0}|{1}", Utility.Base64Encode(sortField), Utility.Base64Encode(sortDirection))
    End Sub

    ''' <summary>
    ''' Decodes the field and direction that MakeSortItem wrote and rebinds, which stores them as
    ''' the new current sort.
    ''' </summary>
    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim link As LinkButton = CType(sender, LinkButton)
        Dim commandArgs As String() = link.CommandArgument.Split("|"c)
        Dim sortField As String = Utility.Base64Decode2(commandArgs(0))
        Dim sortDirection As String = Utility.Base64Decode2(commandArgs(1))
        BindGrid(sortField, sortDirection)
    End Sub

    Private Sub btnSearchDirectory_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearchDirectory.Click
        Search()
    End Sub

    ''' <summary>
    ''' Search reads the stored sort, so a page change keeps the current ordering and applies the
    ''' new page index.
    ''' </summary>
    Protected Sub grdPageSearch_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles grdPageSearch.PageIndexChanging
        grdPageSearch.PageIndex = e.NewPageIndex
        Search()
    End Sub

    ''' <summary>
    ''' Closes the add-directory panel and re-enables the toolbar buttons that btnNewDirectory_Click
    ''' disabled.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        pnlAddDirectory.Visible = False
        btnNewDirectory.Enabled = True
        btnDeleteDirectory.Enabled = True
        btnReplace.Disabled = False
    End Sub

    ''' <summary>
    ''' Runs the selected procedure with the current keyword and stored sort; if LoadPageSearch
    ''' fails it returns Nothing and the grid is bound to that.
    ''' </summary>
    Private Sub Search()
        grdPageSearch.DataSource = LoadPageSearch(KeyWord, CurrentSortExpression, CurrentSortDirection)
        grdPageSearch.DataBind()
    End Sub

    ''' <summary>
    ''' Targets the root directory: in directory mode it opens the add-directory panel with the root
    ''' id and name and locks the other toolbar buttons until save or cancel; in file mode it opens
    ''' the add-file panel.
    ''' </summary>
    Private Sub btnNewDirectory_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNewDirectory.Click
        If radDir.Checked Then
            pnlAddDirectory.Visible = True
            lblIDValue.Text = RootID
            PageId = RootID
            lblValueValue.Text = New Obj(CInt(RootID)).ObjName
            btnNewDirectory.Enabled = False
            btnDeleteDirectory.Enabled = False
            btnReplace.Disabled = True
        Else
            PageId = RootID
            pnlAddFile.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Uploads into the page held in PageId; on failure the message goes to ErrorID and the panel
    ''' stays open.
    ''' </summary>
    Private Sub btnAddFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddFile.Click
        Dim newFilePost = NewFileUpload.PostedFile
        Try
            UtilDirectory.AddFileToDirectoryPage(newFilePost, New Obj(CInt(PageId)))
            pnlAddFile.Visible = False
            BindGrid(CurrentSortExpression, CurrentSortDirection)
        Catch ex As Exception
            ErrorID = ex.Message
        End Try
    End Sub

    Private Sub btnAddFileCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddFileCancel.Click
        pnlAddFile.Visible = False
        btnDeleteDirectory.Enabled = True
        btnNewDirectory.Enabled = True
        btnReplace.Disabled = False
    End Sub

    ''' <summary>
    ''' Opens the delete confirmation for the root directory itself, using the same lblIDValue that
    ''' butDeleteDelete_Click reads.
    ''' </summary>
    Private Sub btnDeleteDirectory_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteDirectory.Click
        pnlDelete.Visible = True
        lblIDValue.Text = RootID
        lblValueValue.Text = (New Obj(CInt(RootID))).ObjName
        btnNewDirectory.Enabled = False
        btnDeleteDirectory.Enabled = False
    End Sub

    ''' <summary>
    ''' Either uploads a file into PageId or creates a directory, depending on the panel's radio
    ''' buttons; both paths end in UpdateAddPannel on success.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        If (RadNewFile.Checked) Then
            Dim newFilePost = FileUpload_AddDirPannel.PostedFile
            Try
                UtilDirectory.AddFileToDirectoryPage(newFilePost, New Obj(CInt(PageId)))
                ' Switches the page back to directory mode after the upload.
                radDir.Checked = True
                UpdateAddPannel()
            Catch ex As Exception
                ErrorID = ex.Message
            End Try

        Else
            ' Target page id from the panel label set when the panel opened; it stays -1 if the
            ' label is not numeric.
            Dim id = -1
            Integer.TryParse(lblIDValue.Text, id)
            Dim partDefault As Obj = Nothing
            Dim pageDefault As Obj = Nothing
            Dim newPage As New Page()
            Dim parentPage As New Page()
            Dim newDirectory As Obj = Nothing

            ' The name is passed through ReplaceCharacter and trimmed before it is compared and
            ' used.
            Dim newName As String = UtilDirectory.ReplaceCharacter(txtNewDirectory.Text, False).Trim()

            newPage.Load(id)
            ' rdo1 creates the directory under the target, rdo2 beside it, and the third option
            ' moves the target into a directory of the given name at its current level.
            If rdo1.Checked Then
                ' sub directory

                For Each child As Obj In newPage.GetDirectChildObjects(CUClass.Page)
                    ' The name comparison is exact and case-sensitive; a duplicate closes the
                    ' panel and returns without creating anything.
                    If (child.ObjName.Equals(newName)) Then
                        UpdateAddPannel()
                        Return
                    End If
                Next
                UtilDirectory.GetDefaultPageAndPart(newPage, pageDefault, partDefault)
                newDirectory = UtilDirectory.CreateDirectoryPage(id, newName, pageDefault)
            ElseIf rdo2.Checked Then
                'Same level
                For Each child As Obj In newPage.Parent.GetDirectChildObjects(CUClass.Page)
                    If (child.ObjName.Equals(newName)) Then
                        UpdateAddPannel()
                        Return
                    End If
                Next
                UtilDirectory.GetDefaultPageAndPart(newPage, pageDefault, partDefault)
                newDirectory = UtilDirectory.CreateDirectoryPage(newPage.ParentId, newName, pageDefault)
            Else
                ' change Directory
                ' get default
                UtilDirectory.GetDefaultPageAndPart(newPage, pageDefault, partDefault)
                Dim isFound As Boolean = False
                ' If a sibling with the name already exists it is only selected as newDirectory;
                ' the target page is not moved in that case.
                For Each child As Obj In newPage.Parent.GetDirectChildObjects(CUClass.Page)
                    If (child.ObjName.Equals(newName)) Then
                        newDirectory = child
                        Exit For
                    End If
                Next

                ' Example: target A under parent P with name "B" and no sibling B: B is created
                ' under P, then A's relation row is changed from P to B and
                ' ChangeParentDirectoryPage records the same move.
                If (newDirectory Is Nothing) Then
                    newDirectory = UtilDirectory.CreateDirectoryPage(newPage.ParentId, newName, pageDefault)
                    Dim oldDirectoryId = newPage.ParentId
                    ' Only the relation row linking this child to its old parent is changed.
                    Dim sqlStatement = "UPDATE obj_relations SET parent_obj_id = @new_id WHERE child_obj_id = @child_id  AND parent_obj_id = @old_id"

                    Dim pnew_id As New SqlClient.SqlParameter("@new_id", newDirectory.Id)
                    Dim pold_id As New SqlClient.SqlParameter("@old_id", oldDirectoryId)
                    Dim pchild_id As New SqlClient.SqlParameter("@child_id", newPage.Id)

                    Dim result = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlStatement, pnew_id, pold_id, pchild_id)
                    UtilDirectory.ChangeParentDirectoryPage(newPage.Id, oldDirectoryId, newDirectory.Id)
                End If

            End If

            ' Runs for every directory option, including an existing sibling found by the third
            ' option.
            UtilDirectory.RepairDirectoryPage(newDirectory, partDefault)

            ' Ensures the folder named by the directory's FileTemplatePath exists on disk; any
            ' error here is caught and ignored, so the panel still closes.
            Try
                If (Not (newDirectory Is Nothing)) Then
                    Dim FileUploadFolder As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Server.MapPath(newDirectory.Properties("FileTemplatePath").Value))
                    If (Not FileUploadFolder.Exists) Then
                        FileUploadFolder.Create()
                    End If
                End If
            Catch ex As Exception

            End Try


            UpdateAddPannel()
        End If


    End Sub

    ''' <summary>
    ''' Shared close step after a save: hides the panel, rebinds with the stored sort, re-enables
    ''' the toolbar buttons and resets the new-item choice to directory.
    ''' </summary>
    Private Sub UpdateAddPannel()
        pnlAddDirectory.Visible = False
        BindGrid(CurrentSortExpression, CurrentSortDirection)
        btnDeleteDirectory.Enabled = True
        btnNewDirectory.Enabled = True
        btnReplace.Disabled = False
        RadNewDir.Checked = True
    End Sub
    Private Sub SetDefault()
        txtNewDirectory.Text = ""
        txtNewDirectory.Focus()
    End Sub

    ''' <summary>
    ''' Stores the sort in ViewState before searching, because Search and the header binding read
    ''' the stored values rather than these arguments.
    ''' </summary>
    Private Sub BindGrid(ByVal sortExpression As String, ByVal sortDirection As String)
        CurrentSortExpression = sortExpression
        CurrentSortDirection = sortDirection
        Search()
    End Sub

    ''' <summary>
    ''' Calls udsp_CU_Insert_CU_Settings with the id, key and value, then removes the "PageSearch"
    ''' application entry; any exception ends the method quietly, and the connection is closed in
    ''' Finally.
    ''' </summary>
    Private Sub InsertPageSearch(ByVal id As Integer, ByVal key As String, ByVal value As String)
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Try
            sqlConnection = New SqlClient.SqlConnection(Utility.ConnString)
            sqlConnection.Open()

            Dim insertCommand As SqlClient.SqlCommand = Utility.CreateCommand(sqlConnection, "udsp_CU_Insert_CU_Settings")
            Utility.AddInputParameter(insertCommand, "@cu_settings_id", id)
            Utility.AddInputParameter(insertCommand, "@cu_key", key)
            Utility.AddInputParameter(insertCommand, "@cu_value", value)

            insertCommand.ExecuteNonQuery()
            ClearCurrentCUSetting()

        Catch ex As Exception
            Exit Sub
        Finally
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the procedure named by SPName with the root id, pattern, language and sort, and returns
    ''' all rows in a DataTable; on error it records the message in ErrorID and returns Nothing.
    ''' </summary>
    Private Function LoadPageSearch(ByVal directoryCaption As String, ByVal sortExpression As String, ByVal sortDirection As String) As DataTable
        'Load Search by SearchString

        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim reader As SqlClient.SqlDataReader = Nothing
        Dim mySb As New StringBuilder

        Try
            sqlConnection = New SqlClient.SqlConnection(Utility.ConnString)
            sqlConnection.Open()

            Dim loadCommand As New SqlClient.SqlCommand
            loadCommand.CommandType = CommandType.Text
            ' Only the procedure name is formatted into the text; all values travel as parameters.
            loadCommand.CommandText = String.Format(" exec {0} @rootId,@directoryCaption,@language,@sortExpression,@sortDirection ", SPName)
            loadCommand.Parameters.AddWithValue("@rootId", RootID)
            loadCommand.Parameters.AddWithValue("@directoryCaption", directoryCaption)
            loadCommand.Parameters.AddWithValue("@language", MaskLanguage)
            loadCommand.Parameters.AddWithValue("@sortExpression", sortExpression)
            loadCommand.Parameters.AddWithValue("@sortDirection", sortDirection)

            loadCommand.Connection = sqlConnection

            reader = loadCommand.ExecuteReader()
            Dim dt As DataTable = New DataTable
            ' dt.Load reads every row before the Finally block closes the reader and then the
            ' connection.
            dt.Load(reader)
            Return dt

        Catch ex As Exception
            ErrorID = ex.Message
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
            End If
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Deletes the object shown in lblIDValue: a directory page in directory mode, otherwise the
    ''' file object and then its parent object.
    ''' </summary>
    Private Sub butDeleteDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDeleteDelete.Click
        Try
            If (radDir.Checked) Then
                Dim childDirectory As New Page
                childDirectory.Load(CInt(lblIDValue.Text))
                UtilDirectory.DeleteDirectoryPage(childDirectory)
            Else
                Dim childFile As Obj = New Obj(CInt(lblIDValue.Text))
                ' The parent is read before the file is deleted so it can be deleted afterward.
                Dim parentObj As Obj = childFile.Parent
                UtilDirectory.DeleteFileObject(childFile)
                parentObj.Delete()
            End If
            lblMessage.Text = CULabelling.getString("MessageDeleteLabel")
            BindGrid(CurrentSortExpression, CurrentSortDirection)
        Catch ex As Exception
            ErrorID = ex.Message
        End Try
        ' The panel closes and the buttons are re-enabled whether or not the deletion succeeded.
        pnlDelete.Visible = False
        btnDeleteDirectory.Enabled = True
        btnNewDirectory.Enabled = True
    End Sub

    Private Sub butDeleteCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDeleteCancel.Click
        pnlDelete.Visible = False
        btnNewDirectory.Enabled = True
        btnDeleteDirectory.Enabled = True
    End Sub

    ''' <summary>
    ''' Replaces the content of the file chosen through the replace panel; each rejected case sets
    ''' ErrorID and leaves the panel open.
    ''' </summary>
    Private Sub butReplaceReplace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butReplaceReplace.Click
        Try
            Dim uploadFile = FileUpload.PostedFile
            If (Not (uploadFile Is Nothing) AndAlso Not (uploadFile.FileName = String.Empty)) Then
                Dim selectedFileId As Integer = 0
                If Integer.TryParse(lblReplaceIDValue.Text, selectedFileId) Then
                    Dim selectedFile As New File
                    selectedFile.Load(selectedFileId)
                    ' Keeps only the name part of the posted file name, dropping any client path.
                    Dim FileName = System.IO.Path.GetFileName(uploadFile.FileName)

                    ' A file of the same name already present for the selected file blocks the
                    ' replace.
                    If (UtilFile.CheckExistCubFile(selectedFile, FileName)) Then
                        ErrorID = CULabelling.getString("ExistingFileNameLabel")
                        Return
                    End If

                    ' Size limit in bytes, 1024000 by default; a numeric MaxFileSizeInBytes
                    ' setting overrides it, so "2048000" lets a 1,500,000-byte upload through,
                    ' while a non-numeric setting falls back to 1024000.
                    Dim allowedSize As Integer = 1024000
                    If (Not (Utility.GetSettingValue("MaxFileSizeInBytes") = "")) Then
                        If Not (Integer.TryParse(Utility.GetSettingValue("MaxFileSizeInBytes"), allowedSize)) Then
                            allowedSize = 1024000
                        End If
                    End If
                    If (Not (uploadFile.ContentLength <= allowedSize)) Then
                        ErrorID = CULabelling.getString("FileTooBig")
                        Return
                    End If
                    ' Passing the selected file as the third argument makes the upload replace it
                    ' in its parent directory page.
                    UtilDirectory.AddFileToDirectoryPage(uploadFile, UtilDirectory.GetParentDirectoryPage(selectedFile), selectedFile)
                    lblMessage.Text = CULabelling.getString("MessageReplaceFileLabel")
                    BindGrid(CurrentSortExpression, CurrentSortDirection)

                    pnlReplace.Visible = False
                    btnNewDirectory.Enabled = True

                End If
            End If
        Catch ex As Exception
            ErrorID = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Closes the replace panel without changes.
    ''' </summary>
    Private Sub butReplaceCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butReplaceCancel.Click
        pnlReplace.Visible = False
        btnNewDirectory.Enabled = True

    End Sub

    ''' <summary>
    ''' Locks application state so the removal of the "PageSearch" entry is not interleaved with
    ''' writes from other requests.
    ''' </summary>
    Private Sub ClearCurrentCUSetting()
        Current.Application.Lock()
        Current.Application.Remove("PageSearch")
        Current.Application.UnLock()
    End Sub

End Class
