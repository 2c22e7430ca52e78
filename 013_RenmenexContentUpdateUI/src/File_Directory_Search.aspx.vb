Imports System.IO
Imports System.Text
Imports System.Collections.Generic
Imports System.Linq
Imports CMS.TemplateWizzard.Layer3.BusinessLayer
Imports Renmenex.ContentUpdate.UICU
Imports Renmenex.ContentUpdate.CU
Imports System.Web
Imports System.Web.UI.WebControls
Imports Renmenex.Labelling
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.ContentUpdate.XMLExchange
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate.Utilities


''' <summary>
''' Page where an administrator searches file or directory page objects under a root, ticks rows,
''' then adds, replaces, renames or deletes them in one batch. File mode or directory mode is
''' decided again on every request by whether the file-name box holds text, so search, labels,
''' dropdown items and the apply path all follow that box. Progress, errors and confirmation prompts
''' are collected in the public StringBuilders during one request.
''' </summary>
Public Class FileDirectorySearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Values read from the posted "isReplace" parameter. A missing parameter keeps UNKNOWN (-1),
    ''' but a present, unparsable one becomes 0 (SKIP_IF_EXIST), because Int32.TryParse writes 0 on
    ''' failure.
    ''' </summary>
    Private Enum ActionIfExist
        REPLACE_IF_EXIST = 1
        SKIP_IF_EXIST = 0
        UNKNOWN = -1
    End Enum
    ''' <summary>
    ''' Each number is the index of an item in actionDropdown, posted back as "actionSelectedIndex".
    ''' It must stay in step with the order SetActionDropdownSource adds items: add, replace,
    ''' rename, delete, and, in directory mode only, an add-file item at index 4.
    ''' </summary>
    Private Enum ActionType
        [ADD] = 0
        [REPLACE] = 1
        [RENAME] = 2
        [DELETE] = 3
        [ADD_FILE] = 4
    End Enum
    ''' <summary>
    ''' Each number is the index of an item in targetDropdown, posted back as "targetSelectedIndex".
    ''' The order must match SetTargetDropdownSource: same, parent, sub.
    ''' </summary>
    Private Enum TargetType
        SAME_LEVEL = 0
        PARENT_LEVEL = 1
        SUB_LEVEL = 2
    End Enum
    ''' <summary>
    ''' Sort column and direction live in ViewState so they survive postbacks. They start as
    ''' "obj_id" and "0" on first load; "0" means ascending in Sort_Path, and MakeSortItem flips it
    ''' for the next click.
    ''' </summary>
    Private Property CurrentSortExpression() As String
        Get
            Return ViewState("_CurrentSortExpression_")
        End Get
        Set(ByVal value As String)
            ViewState("_CurrentSortExpression_") = value
        End Set
    End Property
    Private Property CurrentSortDirection() As String
        Get
            Return ViewState("_CurrentSortDirection_")
        End Get
        Set(ByVal value As String)
            ViewState("_CurrentSortDirection_") = value
        End Set
    End Property

    ''' <summary>
    ''' Set again from the "rootId" query item on every load when it is present. Otherwise the
    ''' ViewState copy is used. It serves as the search root, the page behind the browse link and
    ''' temp path, and one of the stop points in FullParentsCaption.
    ''' </summary>
    Private Property RootID() As String
        Get
            Return ViewState("_RootID_")
        End Get
        Set(ByVal value As String)
            ViewState("_RootID_") = value
        End Set
    End Property
    Private Property PageId() As String
        Get
            Return ViewState("_PageId_")
        End Get
        Set(ByVal value As String)
            ViewState("_PageId_") = value
        End Set
    End Property
    ''' <summary>
    ''' Passed to the file-search procedure as typed; unlike KeyWordDir, no "*" is turned into "%".
    ''' </summary>
    Private ReadOnly Property KeyWordFile() As String
        Get
            Return txtFileNameSearch.Text
        End Get
    End Property
    ''' <summary>
    ''' Builds the wildcard pattern for the directory box. In file mode, a blank box wraps the raw
    ''' text in "%", so it matches any path. A value such as "img*" becomes "%/img%/", which must
    ''' match a whole slash-delimited segment. In directory mode only "*" is replaced, so "news*"
    ''' becomes "news%".
    ''' </summary>
    Private ReadOnly Property KeyWordDir() As [String]
        Get
            If IsSearchFile Then
                If txtDirNameSearch.Text.Trim().Length = 0 Then
                    Return "%" + txtDirNameSearch.Text + "%"
                Else
                    Return "%/" + txtDirNameSearch.Text.Replace("*", "%") + "/"
                End If
            Else
                Return txtDirNameSearch.Text.Replace("*", "%")
            End If
        End Get
    End Property
    ''' <summary>
    ''' Picks the stored procedure by mode; search() formats this name into an exec statement, so
    ''' the extra spaces around it are harmless.
    ''' </summary>
    Private ReadOnly Property SPName() As String
        Get
            Return IIf(IsSearchFile, " udsp_SearchFileOnDirectoryPage ", "  udsp_PageSearch ")
        End Get
    End Property

    ''' <summary>
    ''' Created per request in Page_Load from MaskLanguage. Every caption, message and dropdown text
    ''' goes through it, so it must exist before Labelling, the dropdown builders or search run.
    ''' </summary>
    Public CULabelling As Labelling.Labelling
    Private MaskLanguage As String
    ''' <summary>
    ''' Recomputed in Page_Load on each request, which runs before postback click handlers.
    ''' btnApply_Click relies on it to refuse non-administrators.
    ''' </summary>
    Private isAdminUser As Boolean = False

    ''' <summary>
    ''' Read from the text currently posted, not from the state of the last search. Changing the
    ''' file box between searching and applying therefore switches which apply path runs.
    ''' </summary>
    Public ReadOnly Property IsSearchFile() As Boolean
        Get
            If txtFileNameSearch.Text.Trim.Length > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Holds the value of the retreivePath hidden field, which buildRetreivePath fills with a new
    ''' ticks-based temp folder. Because the field round-trips through the browser, DoDirectory
    ''' checks it with IsInsideTempArea before using it.
    ''' </summary>
    Public ReadOnly Property TempUploadedPath() As String
        Get
            Return retreivePath.Value
        End Get

    End Property
    ''' <summary>
    ''' Returns the name of the first subdirectory GetDirectories yields inside the temp upload
    ''' folder. It returns "" when the path is empty, missing or has no subfolders. It is re-read
    ''' from disk on every access and is used both in result messages and as the new name in
    ''' replaceDirectory.
    ''' </summary>
    Public ReadOnly Property RootUploadFolder() As String
        Get
            If TempUploadedPath.Length = 0 Then Return ""
            If Not Directory.Exists(TempUploadedPath) Then Return ""

            Dim di As New DirectoryInfo(TempUploadedPath)
            Dim listDirectories = di.GetDirectories
            For Each dir As DirectoryInfo In listDirectories
                Return dir.Name
            Next
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Reads the raw posted "chkoption" value because Labelling forces chkOption.Checked to True
    ''' during Load, after posted data is applied. The control property would therefore always say
    ''' checked. A checkbox without a value attribute posts "on" when ticked and nothing when not.
    ''' </summary>
    Public ReadOnly Property IsOptionChecked() As Boolean
        Get
            If Request.Params("chkoption") Is Nothing Then Return False
            If Request.Params("chkoption").ToString.ToLower.Equals("on") Then Return True Else Return False
        End Get
    End Property

    ''' <summary>
    ''' Kept in session so a file posted with the first apply is still available on the postback
    ''' that answers the skip-or-replace prompt. Assigning Nothing removes it. Assigning a posted
    ''' file with a blank name is ignored, so an empty upload control on the second post keeps the
    ''' earlier file.
    ''' </summary>
    Public Property UploadedFile() As HttpPostedFile
        Get
            Return Session("PostedFile")
        End Get
        Set(ByVal value As HttpPostedFile)
            If value Is Nothing Then Session.Remove("PostedFile") : Return
            If value.FileName.Trim.Length > 0 Then
                Session("PostedFile") = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Session list of file ids already handled in the current apply cycle. After checkExistFile
    ''' pauses a batch, the confirming postback skips ids that were already done. btnApply_Click
    ''' clears the list once a run finishes without waiting.
    ''' </summary>
    Public ReadOnly Property ExcutedFile() As List(Of String)
        Get
            If Session("ExcutedFile") Is Nothing Then
                Session("ExcutedFile") = New List(Of String)
            End If
            Return Session("ExcutedFile")
        End Get
    End Property

    ''' <summary>
    ''' Runs on every request before any click handler. Language comes first because the label
    ''' object needs it, and labels and tabs are rebuilt each time. The dropdowns and browse link
    ''' are built only on first load; btnSearch_Click rebuilds them because their content depends on
    ''' the mode.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MaskLanguage = "0"
        Try
            ' If reading the identity's language throws, MaskLanguage stays "0" and labels are
            ' fetched for that value.
            MaskLanguage = Identity.UILanguageId
        Catch ex As Exception
            MaskLanguage = "0"
        End Try
        If Not Request.Item("rootId") Is Nothing Then RootID = Request.Item("rootId").ToString

        CULabelling = New Labelling.Labelling(MaskLanguage)
        Labelling()
        lblMessage.Text = String.Empty

        MaskTabbar1.AddTab(CULabelling.getString("FileNDirectorySearchTitle") & "&nbsp;", "#")
        MaskTabbar1.SelectedTab = 0

        ' Sort state is only initialised here, so later postbacks keep whatever Sort_Click or
        ' Sort_Path stored.
        If Not Page.IsPostBack Then
            SetActionDropdownSource()
            SetTargetDropdownSource()
            buildLink4BrowseButton()


            CurrentSortExpression = "obj_id"
            CurrentSortDirection = "0"
        End If

        ' The administrator check needs both the administrator role and the Internal flag.
        ' Non-administrators have the first two grid columns and the search button hidden on every
        ' request.
        Dim UserIdInt As Integer = 0 'default for visitor
        UserIdInt = Identity.ContactId
        Dim currentUser As New User(UserIdInt)
        isAdminUser = currentUser.Role.IsAdministrator And currentUser.Internal
        If isAdminUser Then
            grdFileDirectorySearch.Columns(0).Visible = True
            grdFileDirectorySearch.Columns(1).Visible = True
            btnSearch.Visible = True
        Else
            grdFileDirectorySearch.Columns(0).Visible = False
            grdFileDirectorySearch.Columns(1).Visible = False
            btnSearch.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Texts for the apply section depend on IsSearchFile, so they switch when the user changes
    ''' mode. The headings appended to resultScript and errorScript go in first, so later messages
    ''' in the same request follow them.
    ''' </summary>
    Private Sub Labelling()

        FileNDirectorySearchLabel.InnerText = CULabelling.getString("FileNDirectorySearchTitle")
        lblFileName.Text = CULabelling.getString("FileNameLabel")
        lblDirName.Text = CULabelling.getString("DirectoryNameLabel")
        btnSearch.Text = CULabelling.getString("SearchButton")

        actionTitle.InnerText = IIf(IsSearchFile(), CULabelling.getString("FileActionTitle"), CULabelling.getString("DirectoryActionTitle"))

        lblChooseAction.Text = CULabelling.getString("ChooseActionLabel")
        lblNewName.Text = CULabelling.getString("NewNameLabel")
        lblSource.Text = CULabelling.getString("SourceLabel")
        btnBrowse.Value = CULabelling.getString("BrowseDirectoryButton")
        lblTargetLevel.Text = CULabelling.getString("TargetLevelLabel")
        btnApply.Value = IIf(IsSearchFile(), CULabelling.getString("ApplySelectedFileButton"), CULabelling.getString("ApplySelectedDirectoryButton"))

        searchResultTitle.InnerText = CULabelling.getString("SearchResultTitle") & ": "
        selectAllTitle.InnerText = CULabelling.getString("SelectAllLabel")
        selectOneTitle.InnerText = CULabelling.getString("SelectOneLabel")

        ' Reset to ticked on every request. The same box means different things by mode: in file
        ' mode it sets full deletion in deleteFile and is inverted into replaceFile; in directory
        ' mode it drives child deletion in replaceDirectory, the delete type in deleteDirectory
        ' and the replace flag in addDirectory.
        chkOption.Checked = True
        If IsSearchFile() Then
            lblChkOption.Text = CULabelling.getString("LblDeleteCheckboxOption")
        Else
            lblChkOption.Text = CULabelling.getString("LblReplaceCheckboxOption")
        End If

        resultScript.AppendFormat("<b>{0}</b><br/><br/><br/>", CULabelling.getString("LblResultModification"))
        errorScript.AppendFormat("<b>{0}</b><br/><br/>", CULabelling.getString("LblRequireCorrectInput"))
    End Sub
    ''' <summary>
    ''' Header rows get sort links. Data rows get their path label from the page that holds the
    ''' item. In directory mode the row's ID label is that page. In file mode it is a file, so its
    ''' parent page is looked up and that page's caption plus "/" is appended. Example: a file in
    ''' page "images" under "assets" and root "site" shows "/site/assets/images/".
    ''' </summary>
    Private Sub grdFileDirectorySearch_ItemDataBound(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdFileDirectorySearch.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            Dim link As LinkButton = CType(e.Row.FindControl("lnkID"), LinkButton)
            MakeSortItem(link, "obj_id", CurrentSortExpression, CurrentSortDirection, "ID")

            link = CType(e.Row.FindControl("lnkCaption"), LinkButton)
            MakeSortItem(link, "caption", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("namelabel"))

            link = CType(e.Row.FindControl("lnkpath"), LinkButton)
            MakeSortItem(link, "DirectoryPath", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("pathlabel"))
        Else
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim directoryPageId As Integer = -1
                Dim lblDirPath As Label = e.Row.FindControl("DirectoryPath")
                If IsSearchFile = False Then
                    Integer.TryParse(CType(e.Row.FindControl("ID"), Label).Text, directoryPageId)
                Else
                    Dim fileId As Integer = -1
                    Integer.TryParse(CType(e.Row.FindControl("ID"), Label).Text, fileId)
                    directoryPageId = Utility.ParentClassObjectId(CUClass.Page, fileId)
                End If

                lblDirPath.Text = FullParentsCaption(directoryPageId)

                If IsSearchFile Then lblDirPath.Text = String.Concat(lblDirPath.Text, New Obj(directoryPageId).Caption, ("/"))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the column currently sorted gets an arrow span and a next direction opposite to the
    ''' current one; other columns always ask for "0". Example: while sorting by obj_id with "0",
    ''' the ID link shows the down arrow and carries "1", and the caption link carries "0". Both
    ''' parts are Base64-encoded and joined with "|" for the sort handlers to split.
    ''' </summary>
    Private Sub MakeSortItem(ByVal link As LinkButton, ByVal sortField As String, ByVal currSortField As String, _
         ByVal currSortDirection As String, ByVal labelText As String)
        Dim sortdir As String = "0"
        Dim selectedSort As String = labelText
        If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            If currSortDirection.Equals("0", StringComparison.CurrentCultureIgnoreCase) Then
                sortdir = "1"
                selectedSort += "<span sortdir=""down"" id=""0"" class=""sortarrow"">" & "&nbsp;&nbsp;&nbsp;&nbsp;" & "</span>"
            Else
                selectedSort += "<span sortdir=""up"" id=""1"" class=""sortarrow"">" & "&nbsp;&nbsp;&nbsp;&nbsp;" & "</span>"
            End If
        End If
        link.Text = selectedSort
        link.CommandArgument = String.Format("{0}|{1}", Utility.Base64Encode(sortField), Utility.Base64Encode(sortdir))
    End Sub
    ''' <summary>
    ''' Decodes the field and direction written by MakeSortItem. A malformed argument falls into the
    ''' empty catch and leaves the previous sort, and search() re-queries so the stored procedure
    ''' applies the order.
    ''' </summary>
    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim link As LinkButton = CType(sender, LinkButton)
        Dim infoComponent = link.CommandArgument.Split("|")
        Try
            CurrentSortDirection = Utility.Base64Decode2(infoComponent(1))
            CurrentSortExpression = Utility.Base64Decode2(infoComponent(0))
        Catch
        End Try
        search()
    End Sub
    ''' <summary>
    ''' Decodes like Sort_Click, then also asks the grid to sort on " DirectoryPath " using
    ''' ascending for "0" and descending otherwise. The rows shown still come from the search() call
    ''' that follows.
    ''' </summary>
    Protected Sub Sort_Path(ByVal sender As Object, ByVal e As EventArgs)
        Dim sortExpression As String = ""
        Dim gridSortDirection As SortDirection
        Dim link As LinkButton = CType(sender, LinkButton)
        Dim infoComponent = link.CommandArgument.Split("|")
        Try
            CurrentSortDirection = Utility.Base64Decode2(infoComponent(1))
            CurrentSortExpression = Utility.Base64Decode2(infoComponent(0))
        Catch
        End Try
        sortExpression = " DirectoryPath "
        If CurrentSortDirection.Equals("0") Then
            gridSortDirection = SortDirection.Ascending
        Else
            gridSortDirection = SortDirection.Descending
        End If
        grdFileDirectorySearch.Sort(sortExpression, gridSortDirection)
        search()
    End Sub
    ''' <summary>
    ''' A GridView bound directly to a DataTable throws when Sorting is raised with no handler, so
    ''' this empty handler is what lets Sort_Path call Sort.
    ''' </summary>
    Protected Sub grdFileDirectorySearch_Sorting(ByVal sender As Object, ByVal e As EventArgs) Handles grdFileDirectorySearch.Sorting
    End Sub

    ''' <summary>
    ''' Rebuilds the browse link, which also creates a new temp path, and both dropdowns, because
    ''' their content follows the mode the user has just chosen. The extension is taken from the
    ''' last dot, e.g. "report.v2.pdf" gives ".pdf", and isValidName adds it to the new name when
    ''' checking for clashes.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        buildLink4BrowseButton()
        SetActionDropdownSource()
        SetTargetDropdownSource()
        search()

        If IsSearchFile Then
            If txtFileNameSearch.Text.IndexOf(".") > -1 Then
                lblExtension.Text = txtFileNameSearch.Text.Substring(txtFileNameSearch.Text.LastIndexOf("."))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Per-request state, since ASP.NET creates a new page instance on each post.
    ''' isWaitProcessComplete is set only by checkExistFile and isValidateInputFailed by the
    ''' validation steps; btnApply_Click reads both after the work to decide what to show.
    ''' </summary>
    Public isWaitProcessComplete As Boolean = False
    Public isValidateInputFailed As Boolean = False
    Public resultScript As New StringBuilder
    Public errorScript As New StringBuilder
    Public confirmScript As New StringBuilder("")

    ''' <summary>
    ''' Dispatches by mode. A validation failure only reveals the error panel. When a
    ''' skip-or-replace prompt is pending, nothing is cleared, so the session file and executed-id
    ''' list carry over to the answering post. Otherwise the grid is refreshed, session state is
    ''' cleared and the success and failure counts are reported.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.ServerClick
        If Not isAdminUser Then Return
        If IsSearchFile Then
            DoFiles()
        Else
            DoDirectory()
        End If

        If isValidateInputFailed Then
            errorScript.AppendFormat("<script>document.getElementById('ErrorPannel').style.display='block';</script>")
            Return
        ElseIf isWaitProcessComplete = False Then
            search()
            UploadedFile = Nothing
            ExcutedFile.Clear()
            resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblNumberSuccessfullProcessedObjects"), successObjectAmmount)
            resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblNumberUnSuccessfullProcessedObjects"), unSuccessObjectAmmount)
            resultScript.AppendFormat("<script>document.getElementById('ProcessInfoPannel').style.display='block';</script>")

        End If

    End Sub
    ''' <summary>
    ''' Each non-blank id adds one success before it is processed, and every worker's catch block
    ''' moves one from success to failure. Example: three ids where one throws gives 2 and 1. In
    ''' DoFiles, ids skipped as already executed still add a success.
    ''' </summary>
    Private successObjectAmmount As Integer = 0
    Private unSuccessObjectAmmount As Integer = 0
    Private isDisplaySummaryInfo As Boolean = True
    Dim listExcutedId As List(Of String)

    ''' <summary>
    ''' The grid keeps no data between posts, so changing page re-runs the query for the new index.
    ''' </summary>
    Protected Sub grdFileDirectorySearch_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdFileDirectorySearch.PageIndexChanging
        grdFileDirectorySearch.PageIndex = e.NewPageIndex

        search()
    End Sub
    ''' <summary>
    ''' Runs the mode's stored procedure and binds its rows. The exec text names the parameters in
    ''' the order the procedure receives them, and the values are bound by name, so the order they
    ''' are added does not matter. Any error shows a generic message and binds an empty table,
    ''' giving a count of 0. The finally block closes the reader and connection on both paths.
    ''' </summary>
    Private Sub search()
        Dim cn As SqlConnection = Nothing
        Dim dr As SqlDataReader = Nothing
        Dim sql As New StringBuilder
        Dim seachResult As New DataTable
        Try
            cn = New SqlConnection(Utility.ConnString)
            cn.Open()

            Dim cmd As New SqlCommand
            cmd.CommandType = CommandType.Text
            If IsSearchFile Then
                ' Only the procedure name is formatted into the text; the search values all travel
                ' as SQL parameters. File mode adds @KeyWordFile between the root and directory
                ' pattern.
                cmd.CommandText = String.Format(" exec {0} @RootID,@KeyWordFile,@KeyWordDir,@MaskLanguage,@SortExpression,@SortDirection ", SPName)
                cmd.Parameters.AddWithValue("@KeyWordFile", KeyWordFile)
            Else
                cmd.CommandText = String.Format(" exec {0} @RootID,@KeyWordDir,@MaskLanguage,@SortExpression,@SortDirection ", SPName)
            End If
            cmd.Parameters.AddWithValue("@RootID", RootID)
            cmd.Parameters.AddWithValue("@KeyWordDir", KeyWordDir)
            cmd.Parameters.AddWithValue("@MaskLanguage", MaskLanguage)
            cmd.Parameters.AddWithValue("@SortExpression", CurrentSortExpression)
            cmd.Parameters.AddWithValue("@SortDirection", CurrentSortDirection)

            cmd.Connection = cn
            dr = cmd.ExecuteReader
            seachResult.Load(dr)
        Catch ex As Exception
            lblMessage.Text = CULabelling.getString("LblUnknownError")
        Finally
            If dr Is Nothing = False Then dr.Close()
            If cn Is Nothing = False Then cn.Close()
        End Try

        grdFileDirectorySearch.DataSource = seachResult
        grdFileDirectorySearch.DataBind()
        countTitle.InnerText = seachResult.Rows.Count() & " " & IIf(IsSearchFile, CULabelling.getString("FileFoundLabel"), CULabelling.getString("DirectoryFoundLabel"))
    End Sub
    ''' <summary>
    ''' Items must be added in ActionType order because the posted selected index is compared with
    ''' those enum values. Directory mode appends the file-add label as index 4 (ADD_FILE), which
    ''' DoDirectory hands to DoFiles.
    ''' </summary>
    Private Sub SetActionDropdownSource()
        Dim ls As New System.Collections.Generic.List(Of String)
        Dim addOption As String = IIf(IsSearchFile, CULabelling.getString("AddFileOption"), CULabelling.getString("AddDirectoryOption"))
        Dim replaceOption As String = IIf(IsSearchFile, CULabelling.getString("ReplaceFileOption"), CULabelling.getString("ReplaceDirectoryOption"))
        Dim renameOption As String = IIf(IsSearchFile, CULabelling.getString("RenameFileOption"), CULabelling.getString("RenameDirectoryOption"))
        Dim deleteOption As String = IIf(IsSearchFile, CULabelling.getString("DeleteFileOption"), CULabelling.getString("DeleteDirectoryOption"))
        Dim uploadFileOption As String = CULabelling.getString("AddFileOption")

        ls.Add(addOption)
        ls.Add(replaceOption)
        ls.Add(renameOption)
        ls.Add(deleteOption)
        If Not IsSearchFile Then ls.Add(uploadFileOption)

        actionDropdown.DataSource = ls
        actionDropdown.DataBind()

    End Sub
    ''' <summary>
    ''' Item order gives the indices compared with TargetType in addDirectory.
    ''' </summary>
    Private Sub SetTargetDropdownSource()

        Dim ls As New System.Collections.Generic.List(Of String)
        Dim targetSameOption As String = CULabelling.getString("TargetSameOption")
        Dim targetParentOption As String = CULabelling.getString("TargetParentOption")
        Dim targetSubOption As String = CULabelling.getString("TargetSubOption")

        ls.Add(targetSameOption)
        ls.Add(targetParentOption)
        ls.Add(targetSubOption)

        targetDropdown.DataSource = ls
        targetDropdown.DataBind()

    End Sub

    ''' <summary>
    ''' Missing or unparsable indices become 0, meaning ADD and SAME_LEVEL. The posted "idColection"
    ''' is split on "|" with an empty first part. For example, "|12|15" yields three parts, a queue
    ''' count of 2, and idArray(1) = "12", the first id, which is used to write each action heading
    ''' once.
    ''' </summary>
    Private Sub DoDirectory()
        Dim fileAction As Integer = 0
        Dim targetDirectoryLevel As Integer = 0
        Int32.TryParse(Request.Params("actionSelectedIndex"), fileAction)
        Int32.TryParse(Request.Params("targetSelectedIndex"), targetDirectoryLevel)
        If Request.Params("idColection") Is Nothing Then Me.errorScript.AppendFormat(" Please choose a directory ") : isValidateInputFailed = True : Return
        ' File upload from directory mode needs no uploaded folder, so it leaves before the
        ' temp-path check that every other directory action must pass.
        If fileAction = ActionType.ADD_FILE Then DoFiles() : Return

        ' Every remaining action, including rename and delete, needs a non-empty temp path that
        ' resolves inside this web's temp area.
        If TempUploadedPath.Length = 0 OrElse Not IsInsideTempArea(TempUploadedPath) Then
            errorScript.AppendFormat("</br><span style='color:red;'>{0}</span>", CULabelling.getString("LblUnknownError"))
            isValidateInputFailed = True
            Return
        End If

        Dim idArray = Request.Params("idColection").Split("|")
        If idArray.Length < 2 Then Me.errorScript.AppendFormat(" Please choose a directory ") : isValidateInputFailed = True : Return
        ' Rename and replace are validated for the whole batch before any item is changed, so a
        ' bad selection leaves everything untouched.
        If fileAction = ActionType.RENAME AndAlso Not isValidName(idArray) Then Return
        If fileAction = ActionType.REPLACE AndAlso Not isValidReplacement(idArray) Then Return
        resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblNumberObjectsInQueue"), idArray.Length - 1)
        ' For add and replace, a missing upload is caught on the first id and returns before any
        ' directory is touched; that return also skips the temp-folder cleanup below.
        For Each Id As String In idArray
            If Id.Trim().Length = 0 Then Continue For
            successObjectAmmount += 1
            If fileAction = ActionType.ADD Then
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    If RootUploadFolder.Length = 0 Or TempUploadedPath.Length = 0 Then
                        Me.errorScript.AppendFormat("</br><b>{0} </b>", CULabelling.getString("LblRequireUpload"))
                        isValidateInputFailed = True
                        Return
                    End If

                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_AddDir"), RootUploadFolder)
                End If
                addDirectory(Id, TempUploadedPath, targetDirectoryLevel)
            End If
            If fileAction = ActionType.REPLACE Then
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    If RootUploadFolder.Length = 0 Or TempUploadedPath.Length = 0 Then
                        Me.errorScript.AppendFormat("</br><b>{0} </b>", CULabelling.getString("LblRequireUpload"))
                        isValidateInputFailed = True
                        Return
                    End If
                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_ReplaceDir"), RootUploadFolder)
                End If
                replaceDirectory(Id, TempUploadedPath)
            End If
            If fileAction = ActionType.RENAME Then
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_RenameDir"), txtNewName.Text)
                End If
                renameDirectory(Id, txtNewName.Text)
            End If
            If fileAction = ActionType.DELETE Then
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    resultScript.AppendFormat("</br>{0} ", CULabelling.getString("LblResultModification_DeleteDir"))
                End If
                deleteDirectory(Id)
            End If
        Next
        ' After the batch the temp upload folder is deleted, and any failure to delete is ignored
        ' so the results are still reported.
        txtNewName.Text = ""
        Try
            UtilDirectory.DeleteFolder(TempUploadedPath)
        Catch ex As Exception

        End Try
        Session.Remove("RootUploadFolder")
    End Sub

    ''' <summary>
    ''' The posted file is stored first. A blank upload on a confirming post therefore keeps the
    ''' file from the earlier post. Unlike DoDirectory, a missing selection returns without an error
    ''' message.
    ''' </summary>
    Private Sub DoFiles()
        UploadedFile = FileUpload.PostedFile
        Dim fileAction As Integer = 0
        Int32.TryParse(Request.Params("actionSelectedIndex"), fileAction)
        If Request.Params("idColection") Is Nothing Then Return
        Dim idArray = Request.Params("idColection").Split("|")
        If idArray.Length < 2 Then Me.errorScript.AppendFormat("</br> {0} ", CULabelling.getString("LblRequireChooseFile")) : isValidateInputFailed = True : Return
        If fileAction = ActionType.RENAME AndAlso Not isValidName(idArray) Then Return

        resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblNumberObjectsInQueue"), idArray.Length - 1)
        For Each Id As String In idArray
            If Id.Trim().Length = 0 Then Continue For
            successObjectAmmount += 1
            ' Ids finished before a skip-or-replace prompt are still in the session list, so the
            ' confirming post resumes with the rest. An id is recorded before its work and removed
            ' again only where that work is abandoned.
            If ExcutedFile.Contains(Id) Then Continue For
            ExcutedFile.Add(Id)
            Dim pageObj As New Obj(Utility.ParentClassObjectId(CUClass.Page, Id))
            ' Index 0 in file mode and index 4 from directory mode both add the uploaded file to
            ' the item's parent page.
            If fileAction = ActionType.ADD Or fileAction = ActionType.ADD_FILE Then
                If UploadedFile Is Nothing Then Me.errorScript.AppendFormat("</br> {0} ", CULabelling.getString("LblRequireSelectFile2Upload")) : ExcutedFile.Remove(Id) : isValidateInputFailed = True : Return
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_AddFile"), UploadedFile.FileName)
                End If

                ' When a same-named file exists and no choice has been posted yet, the whole loop
                ' stops here. This id is removed so the confirming post handles it, while ids
                ' already done stay recorded.
                If Me.checkExistFile(UploadedFile.FileName, pageObj) = True Then
                    ExcutedFile.Remove(Id)
                    Return
                End If
                addFile(UploadedFile, pageObj)
            End If
            If fileAction = ActionType.REPLACE Then
                If UploadedFile Is Nothing Then Me.errorScript.AppendFormat("</br> {0} ", CULabelling.getString("LblRequireSelectFile2Upload")) : ExcutedFile.Remove(Id) : isValidateInputFailed = True : Return
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_ReplaceFile"), UploadedFile.FileName)
                End If

                If Not Request.Params("idColection") Is Nothing AndAlso Not UploadedFile Is Nothing Then replaceFile(UploadedFile, pageObj, Id)
            End If
            If fileAction = ActionType.RENAME Then
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_RenameFile"), txtNewName.Text)
                End If
                renameFile(Id, txtNewName.Text)
            End If
            If fileAction = ActionType.DELETE Then
                If Id.Equals(idArray.GetValue(1).ToString) Then
                    resultScript.AppendFormat("</br>{0} {1}", CULabelling.getString("LblResultModification_DeleteFile"), New Obj(Id).Caption)
                End If
                deleteFile(Id)
            End If
        Next
        txtNewName.Text = ""
    End Sub
    ''' <summary>
    ''' A posted choice of 0 with an existing same-named file leaves it untouched; the item still
    ''' counts as a success. Any other value, or no value, passes the existing file (or Nothing) on
    ''' to AddFileToDirectoryPage.
    ''' </summary>
    Private Sub addFile(ByVal postedFile As HttpPostedFile, ByVal pageObj As Obj)
        Try
            Dim isReplaceFileIfExist As Integer = ActionIfExist.UNKNOWN
            If Not Request.Params("isReplace") Is Nothing Then Int32.TryParse(Request.Params("isReplace").ToString, isReplaceFileIfExist)
            Dim existFileObj As File = UtilDirectory.getExistingFile(postedFile.FileName, pageObj)
            If isReplaceFileIfExist = ActionIfExist.SKIP_IF_EXIST AndAlso Not existFileObj Is Nothing Then Return
            UtilDirectory.AddFileToDirectoryPage(postedFile, pageObj, existFileObj)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try
    End Sub
    ''' <summary>
    ''' The selected file's own id is loaded as the existing file, and the inverted checkbox is
    ''' passed as the final argument of AddFileToDirectoryPage.
    ''' </summary>
    Private Sub replaceFile(ByVal postedFile As HttpPostedFile, ByVal pageObj As Obj, ByVal existingFileId As Integer)
        Try

            Dim existingFileObj As New File
            existingFileObj.Load(existingFileId)
            UtilDirectory.AddFileToDirectoryPage(postedFile, pageObj, existingFileObj, Not IsOptionChecked)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try
    End Sub
    ''' <summary>
    ''' Any exception from the rename is reported with its message and moves one count from success
    ''' to failure.
    ''' </summary>
    Private Sub renameFile(ByVal fileObjId As Integer, ByVal newName As String)
        Try

            UtilFile.RenameFileObject(fileObjId, newName, Nothing)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try

    End Sub
    ''' <summary>
    ''' With the option ticked, the file's FileDeleteCompletely property is set to "1" before
    ''' deletion. The parent page is read before the file is deleted.
    ''' </summary>
    Private Sub deleteFile(ByVal fileObjId As Integer)
        Try
            Dim FileObject As Obj = New Obj(fileObjId)
            If IsOptionChecked Then FileObject.Properties.Item("FileDeleteCompletely").Value = "1"
            Dim pageObj As Obj = FileObject.Parent
            UtilDirectory.DeleteFileObject(FileObject)
            pageObj.Delete()
            UtilDirectory.DeleteFileObject(FileObject)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try

    End Sub


    Private Function IsSameName(ByVal pageObj As Page, ByVal retreivePath As String) As Boolean
        Try
            If String.IsNullOrEmpty(retreivePath) Or retreivePath.Contains("\") = False Then Return False
            Dim diParent As New System.IO.DirectoryInfo(retreivePath)
            Dim diSub As System.IO.DirectoryInfo = diParent.GetDirectories().GetValue(0)
            Dim realName As String = diSub.Name
            Dim pageObjName As String = pageObj.Properties.Item("FileTemplatePath").Value
            If String.IsNullOrEmpty(pageObjName) Or pageObjName.Contains("/") = False Then Return False
            Dim pathParts() As String = pageObjName.Split("/")
            pageObjName = pathParts.GetValue(pathParts.Length - 2)
            If realName = String.Empty Or pageObjName = String.Empty Then Return True
            If realName.Trim.ToLower.Equals(pageObjName.Trim.ToLower) Then Return True
            Return False
        Catch ex As Exception
            Return True
        End Try

    End Function
    ''' <summary>
    ''' Looks among the direct page children of rootObjId for another page whose caption equals
    ''' realName, trimmed and case-insensitive, excluding pageObj itself, and returns False if there
    ''' is none. Otherwise it retrieves that page's physical folder into pageObj without replacing
    ''' existing files, deletes the other page and renames pageObj to realName. Errors are rethrown
    ''' so addDirectory counts the failure.
    ''' </summary>
    Private Function CheckAnotherDuplicatedDirectoryAndMerge(ByVal pageObj As Page, ByVal realName As String, ByVal rootObjId As Integer) As Boolean

        Try
            'find any folder existing with the same name
            'if there are duplicate page folders, assume they are duplicated by retrieving from web
            '1) merge the 2 folders: retrieve the existing folder into the retrieved page
            '2) delete the existing folder and rename the retrieved page
            Dim existingOtherPath As String = Server.MapPath(pageObj.Properties.Item("FileTemplatePath").Value)
            Dim otherPage As Obj = Nothing

            Dim pageRoot As New Obj
            pageRoot.Load(rootObjId)
            For Each child As Obj In pageRoot.GetDirectChildObjects(CUClass.Page)
                If realName.Trim.ToLower.Equals(child.Caption.Trim.ToLower) And Not child.Id.Equals(pageObj.Id) Then
                    otherPage = child
                    Exit For
                End If
            Next
            If otherPage Is Nothing Then Return False

            Dim orginalOtherPath As String = Server.MapPath(otherPage.Properties.Item("FileTemplatePath").Value)

            '1
            Dim retrievedPage As New Page
            retrievedPage = pageObj

            startRetreiveProcess(retrievedPage, orginalOtherPath, False)

            '2
            Dim otherPageTobdeleted As New Page
            otherPageTobdeleted.Load(otherPage.Id)
            UtilDirectory.DeleteDirectoryPage(otherPageTobdeleted)

            Dim originalRealName As String = String.Empty
            UtilDirectory.ChangePageDirectoryName(pageObj, realName, originalRealName)

            Return True
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Chooses where the uploaded tree lands. Example: selected page "b" under "a", upload folder
    ''' "x". SUB_LEVEL retrieves into "b" itself. SAME_LEVEL retrieves into "a", next to "b".
    ''' PARENT_LEVEL also retrieves into "a", then moves "b" under the returned root, giving a/x/b.
    ''' </summary>
    Private Sub addDirectory(ByVal pageObjId As Integer, ByVal retreivePath As String, ByVal targetLevel As Integer)
        Try

            Dim RootPageForProcessing As New Obj, pageObj As New Page
            pageObj.Load(pageObjId)

            If targetLevel = TargetType.SUB_LEVEL Then
                RootPageForProcessing = pageObj
            Else
                Dim parentPageObj As New Page
                parentPageObj.Load(pageObj.ParentId)
                RootPageForProcessing = parentPageObj
            End If


            Dim currentName As String = pageObj.Properties("DirectoryName").Value
            ' The temporary name is the first 13 characters of a new GUID string in upper case: 8
            ' hex digits, a hyphen and 4 hex digits. It keeps "b" from clashing with same-named
            ' folders retrieved into the parent.
            If targetLevel = TargetType.PARENT_LEVEL Then
                'change name of current pages that is to be added to other retrieved pages
                Dim tempRealName As String = System.Guid.NewGuid.ToString.Substring(0, 13).ToUpper
                Dim oriRealName As String = String.Empty
                UtilDirectory.ChangePageDirectoryName(pageObj, tempRealName, oriRealName)

            End If

            Dim newRootObjId As Integer = -1
            startRetreiveProcess(RootPageForProcessing, retreivePath, newRootObjId, Me.IsOptionChecked)

            ' The relation row is edited directly in obj_relations, moving the selected page from
            ' its old parent to the root returned by the retrieval, and ChangeParentDirectoryPage
            ' is called with the same ids.
            If targetLevel = TargetType.PARENT_LEVEL Then

                Dim sqlUpdatePageParenRelation As String = "UPDATE obj_relations SET parent_obj_id = @new_id WHERE child_obj_id = @child_id  AND parent_obj_id = @old_id"
                Dim prmNewId As New SqlParameter("@new_id", newRootObjId)
                Dim prmOldId As New SqlParameter("@old_id", pageObj.ParentId)
                Dim prmChildId As New SqlParameter("@child_id", pageObjId)

                Dim count As Object = SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlUpdatePageParenRelation, prmNewId, prmOldId, prmChildId)

                UtilDirectory.ChangeParentDirectoryPage(pageObjId, pageObj.ParentId, newRootObjId)
            End If

            If targetLevel = TargetType.PARENT_LEVEL Then
                ' Reloaded because the parent was changed in the database behind the loaded
                ' object, and then the original DirectoryName saved before the temporary rename is
                ' restored.
                pageObj.Load(pageObjId)
                Dim originalRealName As String = String.Empty
                UtilDirectory.ChangePageDirectoryName(pageObj, currentName, originalRealName)
            End If

            'check exist another folder like retrieved folder (with real name in template path as in retrieved folder)
            If targetLevel = TargetType.PARENT_LEVEL Then CheckAnotherDuplicatedDirectoryAndMerge(pageObj, currentName, newRootObjId)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try

    End Sub
    ''' <summary>
    ''' With the option ticked, the page's direct child pages are deleted first using delete type
    ''' "0". The page is then renamed to the uploaded top folder's name before that folder is
    ''' retrieved into the parent without replacing files.
    ''' </summary>
    Private Sub replaceDirectory(ByVal pageObjId As Integer, ByVal retreivePath As String)
        Try

            Dim currentName As String = String.Empty
            Dim pageObj As New Page, parentPageObj As New Page
            pageObj.Load(pageObjId)
            parentPageObj.Load(pageObj.ParentId)

            If Me.IsOptionChecked Then
                For Each subChild As Obj In pageObj.GetDirectChildObjects(CUClass.Page)
                    Dim pageToDeleted As New Page
                    pageToDeleted.Load(subChild.Id)
                    pageToDeleted.Properties.Item("pagedeletetype").Value = "0"
                    UtilDirectory.DeleteDirectoryPage(pageToDeleted)
                Next
            End If

            UtilDirectory.ChangePageDirectoryName(pageObj, Me.RootUploadFolder, True, True, Nothing)
            'We don't move previous page/file object to repository to make sure Id is the same 

            startRetreiveProcess(parentPageObj, retreivePath, False)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try

    End Sub

    ''' <summary>
    ''' This path writes a fixed English error text instead of a labelled one, but counts the
    ''' failure the same way.
    ''' </summary>
    Private Sub renameDirectory(ByVal pageObjId As Integer, ByVal newName As String)
        Try

            Dim pageObj As New Page
            pageObj.Load(pageObjId)
            UtilDirectory.ChangePageDirectoryName(pageObj, newName, True, True, Nothing)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>Error during processing the modification:</br> {0}", ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try
    End Sub
    ''' <summary>
    ''' The checkbox maps to PageDeleteType "0" when ticked and "1" otherwise, and that value is
    ''' stored before DeleteDirectoryPage runs.
    ''' </summary>
    Private Sub deleteDirectory(ByVal pageObjId As Integer)
        Try
            Dim pageObj As New Page
            pageObj.Load(pageObjId)
            If Me.IsOptionChecked Then
                pageObj.Properties.Item("PageDeleteType").Value = "0"
            Else
                pageObj.Properties.Item("PageDeleteType").Value = "1"
            End If
            UtilDirectory.DeleteDirectoryPage(pageObj)
        Catch ex As Exception
            Me.resultScript.AppendFormat("</br></br>{0}</br> {1}", CULabelling.getString("LblErrorDuringModification"), ex.Message)
            unSuccessObjectAmmount += 1
            successObjectAmmount -= 1
        End Try
    End Sub
    ''' <summary>
    ''' Each call creates a new temp path and embeds it in the client-side upload call as
    ''' "Upload|root|path|language|web". The Base64 "=" padding is swapped for "-_-", so whatever
    ''' reads it must reverse that before decoding.
    ''' </summary>
    Private Sub buildLink4BrowseButton()
        Dim pageObj As New Page
        pageObj.Load(RootID)
        buildRetreivePath()
        Dim prm As Object = "Upload" _
        & "|" & RootID _
        & "|" & Utility.Base64Encode(retreivePath.Value).Replace("=", "-_-") _
        & "|" & pageObj.LanguageCode _
        & "|" & pageObj.WebId

        btnBrowse.Attributes("onclick") = "javascript:openMultiUpload('" & prm & "');"
    End Sub
    ''' <summary>
    ''' Ticks make each folder name unique per build, under "Temp4FileDirectorySearch" in the root
    ''' web's template path. The Replace collapses a doubled backslash from the joined path.
    ''' </summary>
    Private Sub buildRetreivePath()
        Dim temporaryPath As String = "/Temp4FileDirectorySearch/" & System.DateTime.Now.Ticks.ToString() & "/"
        Dim webObj As New Obj(RootID)
        Dim targetPath As String = Server.MapPath(String.Format("{0}{1}", webObj.Web.TemplatePath, temporaryPath).Replace("\\", "\"))
        retreivePath.Value = targetPath
    End Sub
    ''' <summary>
    ''' Both paths are made absolute, so ".." parts are resolved before comparing. A trailing
    ''' separator stops a sibling such as "Temp4FileDirectorySearchX" from matching, and the length
    ''' test rejects the temp root itself. Example: "...\Temp4FileDirectorySearch\..\bin" resolves
    ''' outside the root and fails. Any exception counts as outside.
    ''' </summary>
    Private Function IsInsideTempArea(ByVal folderPath As String) As Boolean
        Try
            Dim webObj As New Obj(RootID)
            Dim tempRoot As String = Path.GetFullPath(Server.MapPath(String.Format("{0}{1}", webObj.Web.TemplatePath, "/Temp4FileDirectorySearch/").Replace("\\", "\")))
            If Not tempRoot.EndsWith(Path.DirectorySeparatorChar) Then tempRoot &= Path.DirectorySeparatorChar
            Dim fullPath As String = Path.GetFullPath(folderPath)
            Return fullPath.Length > tempRoot.Length AndAlso fullPath.StartsWith(tempRoot, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Overload for callers that do not need the new root id; the id is discarded.
    ''' </summary>
    Private Sub startRetreiveProcess(ByVal pageObj As Page, ByVal retreivePath As String, ByVal isReplaceFileIfExist As Boolean)
        startRetreiveProcess(pageObj, retreivePath, -1, isReplaceFileIfExist)
    End Sub
    ''' <summary>
    ''' Default page and part ids are set only when both lookups succeed; otherwise the retriever
    ''' keeps its own defaults. IsThrowException makes retrieval failures surface as exceptions,
    ''' which reach the calling worker's catch block and are counted there.
    ''' </summary>
    Private Sub startRetreiveProcess(ByVal pageObj As Page, ByVal retreivePath As String, ByRef newRootId As Integer, ByVal isReplaceFileIfExist As Boolean)
        Try

            Dim retriever As Renmenex.ContentUpdate.RetrieveFileExtended = New Renmenex.ContentUpdate.RetrieveFileExtended()
            Try
                Dim defaultPageId As Integer = UtilDirectory.GetDefaultPage(pageObj).Id
                Dim defaultPartId As Integer = UtilDirectory.GetDefaultPart(pageObj).Id
                retriever.DefaultPageId = defaultPageId
                retriever.DefaultPartId = defaultPartId
            Catch
            End Try
            retriever.IncludeSubDirectory = True
            retriever.SetWebPath(Utility.GetSettingValue("webpath"))
            retriever.IsThrowException = True
            retriever.RetrieveDirectory(retreivePath, pageObj, newRootId, isReplaceFileIfExist)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Walks upward, prepending each non-empty caption, and stops after adding the root page,
    ''' object 1 or an object of class 0. Example: parents "assets" then root "site" give
    ''' "site/assets/", which is wrapped to "/site/assets//" and collapsed to "/site/assets/". The
    ''' object passed in is not included.
    ''' </summary>
    Private Function FullParentsCaption(ByVal childObj As Obj)
        Dim CurrentDirectoryFullPath As String = ""

        Do
            childObj = childObj.Parent
            Dim parentdir As String = childObj.Caption
            If parentdir <> "" Then
                CurrentDirectoryFullPath = parentdir & "/" & CurrentDirectoryFullPath
            End If
        Loop While Not (childObj Is Nothing Or childObj.Id = CInt(RootID) Or childObj.Id = 1 Or childObj.ClassId = 0)
        CurrentDirectoryFullPath = "/" & CurrentDirectoryFullPath & "/"
        Return CurrentDirectoryFullPath.Replace("//", "/")

    End Function
    ''' <summary>
    ''' Loads the page by id and builds its ancestor path; callers add the page's own caption
    ''' themselves when needed.
    ''' </summary>
    Private Function FullParentsCaption(ByVal directoryPageId As Integer) As String
        Dim pageObj As New Page
        pageObj.Load(directoryPageId)
        Return FullParentsCaption(pageObj)
    End Function

    ''' <summary>
    ''' Returns False, meaning proceed, once the user has posted any parseable "isReplace" value or
    ''' "isApplyAll" is "1". Otherwise, if a same-named file already exists on the page, it writes
    ''' the prompt text, shows the replace panel and sets isWaitProcessComplete so btnApply_Click
    ''' leaves the session state in place.
    ''' </summary>
    Private Function checkExistFile(ByVal fileName As String, ByVal pageObj As Obj) As Boolean
        Dim isReplaceFileIfExist As Integer = ActionIfExist.UNKNOWN
        If Not Request.Params("isReplace") Is Nothing Then Int32.TryParse(Request.Params("isReplace").ToString, isReplaceFileIfExist)
        If isReplaceFileIfExist <> ActionIfExist.UNKNOWN Then Return False
        If Request.Params("isApplyAll").Equals("1") Then Return False
        Dim parentObject As Obj = pageObj
        Dim fileObj As File = UtilDirectory.getExistingFile(fileName, parentObject)
        If Not fileObj Is Nothing Then
            confirmScript.Append("</br> ").AppendFormat(CULabelling.getString("LblResultCheckExistingFile"), fileName, pageObj.Caption)
            confirmScript.AppendFormat("</br></br>{0}", CULabelling.getString("LblAskingSkipOrReplace"))
            confirmScript.Append("<script>document.getElementById('ReplaceExistingPannel').style.display='block';</script>")
            isWaitProcessComplete = True
            Return True
        End If

        Return False
    End Function
    Private Function isChildObject(ByVal childId As Integer, ByVal parentId As Integer, ByVal classId As Integer) As Boolean
        Dim ParentObject As New Obj(parentId)
        For Each ChildObject As Obj In ParentObject.GetChildObjects(classId)
            If childId = ChildObject.Id Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' An empty new name fails at once. In file mode, name plus extension must not already exist on
    ''' each file's page. In directory mode the name must not equal any sibling caption, trimmed and
    ''' case-insensitive. Two selected directories sharing a parent are also refused, because both
    ''' would end up with the same name there.
    ''' </summary>
    Private Function isValidName(ByVal IdArray() As String) As Boolean
        If txtNewName.Text.Trim.Length = 0 Then Me.errorScript.AppendFormat("</br> {0} ", CULabelling.getString("LblRequireInputNewName")) : isValidateInputFailed = True : Return False
        Dim fileAction As Boolean = IsSearchFile
        Dim currentObj As New Obj, parentObj As New Obj, listParentId As New System.Collections.Generic.List(Of String)

        For Each Id As String In IdArray
            If Id.Trim().Length = 0 Then Continue For
            If fileAction = True Then
                currentObj.Load(Utility.ParentClassObjectId(CUClass.Page, Id))
                If Not UtilDirectory.getExistingFile(txtNewName.Text.Trim & lblExtension.Text, currentObj) Is Nothing Then
                    Me.errorScript.AppendFormat("</br> {0} </br>", CULabelling.getString("LblResultModification_NameExisting"))
                    isValidateInputFailed = True
                    Return False
                End If
            Else
                currentObj.Load(Id)
                parentObj.Load(currentObj.ParentId)
                For Each child As Obj In parentObj.GetDirectChildObjects(CUClass.Page)
                    If child.Caption.Trim.ToLower.Equals(txtNewName.Text.Trim.ToLower) Then
                        Me.errorScript.AppendFormat("</br> {0} </br>", CULabelling.getString("LblResultModification_NameExisting"))
                        isValidateInputFailed = True
                        Return False
                    End If
                Next

                If listParentId.Contains(currentObj.ParentId) Then
                    Me.errorScript.AppendFormat("</br> {0} </br>", CULabelling.getString("LblValidateInput_RenameSameParent"))
                    isValidateInputFailed = True
                    Return False
                End If

                listParentId.Add(currentObj.ParentId)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Refuses a batch where two items share a positive parent id; for files that parent is the
    ''' containing page. Each id's parent is recorded as it goes, so the second item with a repeated
    ''' parent triggers the error.
    ''' </summary>
    Private Function isValidReplacement(ByVal IdArray() As String) As Boolean
        Dim fileAction As Boolean = IsSearchFile
        Dim currentObj As Obj, listParentId As New System.Collections.Generic.List(Of String)
        Dim parentId As Integer
        For Each Id As String In IdArray
            If Id.Trim().Length = 0 Then Continue For
            If fileAction = True Then
                parentId = Utility.ParentClassObjectId(CUClass.Page, Id)
            Else
                currentObj = New Obj(Id)
                parentId = currentObj.ParentId
            End If
            If listParentId.Contains(parentId) And parentId > 0 Then
                Me.errorScript.AppendFormat("</br> {0} </br>", CULabelling.getString("LblValidateInput_ReplacementSameParent"))
                isValidateInputFailed = True
                Return False
            End If

            listParentId.Add(parentId)
        Next
        Return True
    End Function

End Class
