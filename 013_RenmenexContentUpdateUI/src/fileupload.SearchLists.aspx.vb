Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Web
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.UI.CUControls
Imports System.Web.UI.HtmlControls

Partial Class fileupload
      Inherits System.Web.UI.Page


      ''' <summary>
      ''' Returns True only when the stored procedure's scalar result converts to 1. NULL, no row,
      ''' any other number and any exception all give False, and an exception is logged through
      ''' DevLog first.
      ''' </summary>
      Public Function IsDisabledFile(ByVal fileName As String) As Boolean
          Dim isDisabled As Boolean = False

          Try
              ' Works on the page-wide conn, opening it only when it is closed. The Finally closes
              ' conn whenever it is open, so conn is closed after this call even if the caller had
              ' opened it.
              Dim cmd As New SqlClient.SqlCommand("udsp_CU_Get_File_Status", conn)
              If conn.State = ConnectionState.Closed Then conn.Open()
              cmd.CommandType = CommandType.StoredProcedure
              Dim par As New SqlParameter
              par.ParameterName = "@folder"
              par.Value = folder.Name
              cmd.Parameters.Add(par)

              par = New SqlParameter
              par.ParameterName = "@filename"
              par.Value = fileName
              cmd.Parameters.Add(par)

              Dim result As Object = cmd.ExecuteScalar()
              If Not Convert.IsDBNull(result) And result IsNot Nothing Then
                  If Convert.ToInt32(result) = 1 Then
                      isDisabled = True
                  End If
              End If

          Catch ex As Exception
              DevLog.WriteException(ex, "IsDisabledFile")
          Finally
              If conn.State = ConnectionState.Open Then
                  conn.Close()
              End If
          End Try

          Return isDisabled
       End Function

      ''' <summary>
      ''' Applies a confirmed status change to one file. CommandName holds the row's current state:
      ''' "Enable" means the file is enabled now, so it gets status "1" and Disabled = True. Any
      ''' other name enables it with "0" and Disabled = False. The folder status is written first,
      ''' then the CubFile record.
      ''' </summary>
      Protected Sub EnableDisableOKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableDisableOKButton.Click
          Dim act As String = EnableDisableOKButton.CommandName

          ' The argument is "encoded file name|page index|encoded sort field|encoded sort
          ' direction", as built in repDisList_OnItemDataBound. A page part that is not numeric
          ' leaves the index at 0.
          Dim strs() As String = EnableDisableOKButton.CommandArgument.Split("|")
          Dim selectedFile As String = Utility.Base64Decode2(strs(0))
          Dim selectedPageIndex As Integer = 0
          Integer.TryParse(strs(1), selectedPageIndex)
          Dim selectedSortField As String = Utility.Base64Decode2(strs(2))
          Dim selectedSortDirection As String = Utility.Base64Decode2(strs(3))
          Dim helper As New Obj
          Dim templatePath As String = File.Properties("templatePath").Value
          Dim cubf As New CubFile
          ' The record is looked up by template path and name. Only a match with FileID > 0 is
          ' saved below, while UpdateFileStatus runs either way.
          cubf.LoadByFilePath(templatePath, selectedFile, File.FileStore)
          cubf.LastUser = Utility.UserID(Request)
          If (act.Equals("Enable")) Then
              helper.UpdateFileStatus(folder.Name, selectedFile, "1")
              cubf.Disabled = True
          Else
              helper.UpdateFileStatus(folder.Name, selectedFile, "0")
              cubf.Disabled = False
          End If
          If cubf.FileID > 0 Then
              cubf.Update()
          End If
          ' Rebinding with the page and sort taken from the argument keeps the user on the page
          ' and order they acted from.
          BindFiles(pagDisable, selectedPageIndex, selectedSortField, selectedSortDirection, UploadTypeFileDirectory.Disable)

          ' The confirmation panel is hidden in the same partial update that redraws the list.
          EnableDisableDiv.Visible = False
          updDisableView.Update()
      End Sub

      Protected Sub CancelEnableDisableButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelEnableDisableButton.Click
          EnableDisableDiv.Visible = False
          updDisableView.Update()
      End Sub

      ''' <summary>
      ''' Shows the Delete tab only when CU_CONTACT.fileadmin for the current contact converts to
      ''' True. If CBool gets a NULL or empty result it throws, and the Catch hides the tab, as it
      ''' does for any other failure.
      ''' </summary>
      Private Sub CheckDeletePermission()
          Dim contactID As Integer = 0
          contactID = Identity.ContactId
          Dim command As New SqlCommand("select fileadmin from CU_CONTACT WHERE contact_id=@contact_id", conn)
          Dim param As New SqlParameter
          param.ParameterName = "@contact_id"
          param.Value = contactID
          command.Parameters.Add(param)
          Try
              If Not conn.State = ConnectionState.Open Then conn.Open()
              Dim isAdmin As Boolean = CBool(command.ExecuteScalar())
              If isAdmin Then
                  DeleteTab.Visible = True
              Else
                  DeleteTab.Visible = False
              End If
          Catch ex As Exception
              DeleteTab.Visible = False
          End Try
      End Sub

      ''' <summary>
      ''' Decides the Disable tab from CU_CONTACT.fileDisable, using its own connection from
      ''' Utility.ConnString rather than the shared conn. A contact id of 0 or less skips the query,
      ''' and a NULL column or swallowed error leaves canDisable False, so the tab is hidden.
      ''' </summary>
      Private Sub CheckDisablePermission()
          Dim contactID As Integer = 0
          Dim canDisable As Boolean = False
          contactID = Identity.ContactId
          Dim cn As New SqlConnection
          If contactID > 0 Then
              cn = New SqlConnection(Utility.ConnString)
              Try
                  cn.Open()
                  Dim commandCheck As New SqlCommand("Select fileDisable from CU_CONTACT where contact_id = @contact_id", cn)
                  commandCheck.Parameters.AddWithValue("@contact_id", contactID)
                  Dim result As Object = commandCheck.ExecuteScalar()
                  If Not Convert.IsDBNull(result) And result IsNot Nothing Then
                      canDisable = Convert.ToBoolean(result)
                  End If
              Catch ex As Exception
              Finally
                  If Not cn Is Nothing And cn.State = ConnectionState.Open Then
                      cn.Close()
                  End If
                  cn = Nothing
              End Try
          End If
          DisableTab.Visible = canDisable
      End Sub

      ''' <summary>
      ''' Fills a row's download anchor. For the database store it links to the relative
      ''' GetFile.ashx with the document-store id found from the slash-trimmed template path and
      ''' name, and an id of 0 or less hides the link. Otherwise it joins template server,
      ''' templatepath and file name with no separator added, so the slashes inside templatepath
      ''' shape the URL.
      ''' </summary>
      Private Sub MakeDownloadUrl(ByVal cFile As CubFile, ByVal lnk As HtmlAnchor)
          Dim url As String = ""
          If File.FileStore = FileStoreStatus.Database Then
              Dim oPath As String = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(cFile.TemplatePath))
              Dim fobj As Object = CubFile.GetDocumentStoreID(oPath, cFile.FileName)
              If fobj > 0 Then
                  url = String.Format("GetFile.ashx?fobj={0}", fobj)
              Else
                  lnk.Visible = False
              End If
          Else
              url = File.Web.TemplateServer & File.Properties("Templatepath").Value & cFile.FileName
          End If
          ' Label and href are set even when the link was hidden, in which case href is empty.
          lnk.InnerText = CULabelling.getString("DownloadLabel")
          lnk.HRef = url
      End Sub

      ''' <summary>
      ''' Runs RetrieveFileInfo over the current document's file data, then rebinds the Choose list
      ''' from page 0 sorted by filename ascending. An exception is logged and the rest of the
      ''' handler is skipped.
      ''' </summary>
      Protected Sub btnImportFiles_Click(ByVal sender As Object, ByVal e As EventArgs)
          Try
              Dim hpi As New RetrieveFileInformation
              hpi.RetrieveFileInfo(File)
              BindFiles(pagCTList, 0, "filename", "ASC", 0)
              updChooseView.Update()
          Catch ex As Exception
              DevLog.WriteException(ex, "btnImportFiles_Click")
          End Try
      End Sub

      ''' <summary>
      ''' Same flow as btnImportFiles_Click, but SynchronizeFiles is called before the Choose list
      ''' is rebound from page 0.
      ''' </summary>
      Protected Sub btnRetrieveInformation_Click(ByVal sender As Object, ByVal e As EventArgs)
          Try
              Dim hpi As New RetrieveFileInformation
              hpi.SynchronizeFiles(File)
              BindFiles(pagCTList, 0, "filename", "ASC", 0)
              updChooseView.Update()
          Catch ex As Exception
              DevLog.WriteException(ex, "btnRetrieveInformation_Click")
          End Try
      End Sub

      ''' <summary>
      ''' A new search always restarts at page 0 with filename ascending, discarding the earlier
      ''' page and sort.
      ''' </summary>
      Protected Sub btnCTSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
          BindFiles(pagCTList, 0, "filename", "ASC", 0)
          updChooseView.Update()
      End Sub

      ''' <summary>
      ''' Passes the clicked LinkButton to RepeaterItemCommand with 0, the same tab number the
      ''' Choose tab's search hands to BindFiles.
      ''' </summary>
      Protected Sub lnkCTPager_Click(ByVal sender As Object, ByVal e As EventArgs)
          Dim lnk As LinkButton = sender
          RepeaterItemCommand(lnk, 0)
      End Sub

      Protected Sub CTListSort_Click(ByVal sender As Object, ByVal e As EventArgs)
          Dim lnk As LinkButton = sender
          RepeaterItemCommand(lnk, 0)
      End Sub

      ''' <summary>
      ''' Makes the clicked file the document's file. It first does the usage bookkeeping, then
      ''' copies the file's metadata onto the document, refreshes the properties form and preview
      ''' URL, marks the file statuses, and finally refreshes the opener window.
      ''' </summary>
      Protected Sub SelectFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
          UploadProperties.Visible = True
          Dim currFileName As String = File.Properties("filename").Value
          Dim img As ImageButton = sender
          ' The argument has the same four parts as the row arguments built in
          ' repCTList_OnItemDataBound. Only the file name is used below, and the page and sort
          ' values are parsed but not read.
          Dim strs() As String = img.CommandArgument.Split("|")
          Dim selectedFile As String = Utility.Base64Decode2(strs(0))
          Dim selectedPageIndex As Integer = 0
          Integer.TryParse(strs(1), selectedPageIndex)
          Dim selectedSortField As String = Utility.Base64Decode2(strs(2))
          Dim selectedSortDirection As String = Utility.Base64Decode2(strs(3))

          ' Reselecting the current file skips the bookkeeping. Otherwise, outside the WYSIWYG
          ' case, a CubFileObject link is inserted with the document's id, language, class and web
          ' ids. Then the usage count is updated for the new file and, through
          ' UpdateUsageCountForOldFile, for the previous one.
          If Not currFileName.Equals(selectedFile) Then
              If Not IsFromWysiwyg Then
                  Dim templatePath As String = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(File.Properties("templatepath").Value))
                  Dim _currFile As New CubFile
                  _currFile.LoadByFilePath(templatePath, selectedFile, File.FileStore)
                  Dim _cubFileObject As New CubFileObject
                  _cubFileObject.Insert(_currFile.FileID, File.Id, File.LanguageCode, File.Web.ClassId, File.Web.Id, _currFile.LastUser)
                  _currFile.UpdateUsageCount()
                  UpdateUsageCountForOldFile(currFileName)
              End If
          End If


          ' Database store: metadata comes from a DBFile search on path and name. The size is
          ' divided by 1000 without rounding, so 2500 bytes becomes "2.5". If nothing is found the
          ' document keeps its previous file name, and ChangeAllStatus still runs.
          If File.FileStore = FileStoreStatus.Database Then
              Dim ofile As New DBFile
              ofile.Path = File.Properties("templatepath").Value
              ofile.Filename = selectedFile
              ofile.Search()
              If ofile.ID > 0 Then
                  Me.File.FileName = ofile.Filename
                  File.Properties("size").Value = CStr(ofile.Size / 1000)
                  File.Properties("filetype").Value = ofile.Filetype
                  Me.selectedFileType = ofile.Filetype
                  File.Properties("Date").Value = ofile.CreationDate.ToString()
              End If
              Renmenex.ContentUpdate.UI.EditorControls.ContainerEditor.ChangeAllStatus(File)
          Else

              ' Builds the disk folder from the "webpath" setting and the trimmed template path.
              ' Forward slashes become backslashes, and doubled backslashes are collapsed in one
              ' pass. For example, "C:\web\" with "/docs/" gives "C:\web\docs\".
              Dim oFile As String = Utility.RemoveEndSlash(Utility.GetSettingValue("webpath")) & "\" & Utility.RemoveBeginSlash(Utility.RemoveEndSlash(File.Properties("templatepath").Value)) & "\"
              oFile = oFile.Replace("/", "\").Replace("\\", "\")
              ' If the file is missing on disk nothing here changes, and the form below is filled
              ' from the document's previous file name.
              If IO.File.Exists(oFile & selectedFile) Then
                  Dim finfo As New DetailFileInfo.CFileInfo(oFile & selectedFile)
                  Me.File.FileName = selectedFile
                  ' CInt rounds halves to even, so 2500 bytes gives 2.5, which becomes 2, and 3500
                  ' bytes becomes 4. The database branch keeps the fraction instead.
                  File.Properties("size").Value = CStr(CInt(finfo.FileSize / 1000))
                  ' The extension is the text after the last dot, measured on selectedFile, so
                  ' "report.pdf" gives "pdf".
                  File.Properties("filetype").Value = finfo.FileName.Substring(selectedFile.LastIndexOf(".") + 1, selectedFile.Length - (selectedFile.LastIndexOf(".") + 1))
                  Me.selectedFileType = finfo.FileName.Substring(selectedFile.LastIndexOf(".") + 1, selectedFile.Length - (selectedFile.LastIndexOf(".") + 1))
                  File.Properties("Author").Value = UtilFile.CleanUpFileAuthor(finfo.FileAuthor)
                  File.Properties("Date").Value = CStr(finfo.FileModificationDate)
                  Renmenex.ContentUpdate.UI.EditorControls.ContainerEditor.ChangeAllStatus(File)
                  Dim path1 As String = File.Properties("Path").Value
                  ' Passes the same Path property as both old and new path, together with the old
                  ' and new file names, so published pages of the previous file get the delete
                  ' status.
                  UtilCommon.ChangePublishedPagesToDeleteStatus(File.Id, File.ClassId, currFileName, path1, selectedFile, path1)
              End If
          End If

          ' Fills the form from the CubFile of whatever name the document now holds. The database
          ' store previews through the application-rooted GetFile.ashx with the record's
          ' document-store id. The file store uses the template server URL, built as in
          ' MakeDownloadUrl.
          If Me.File.FileName.Length > 0 Then
              Dim c As New CubFile
              c.LoadByFilePath(File.Properties("templatepath").Value, Me.File.FileName, File.FileStore)
              Legend.Text = UtilCommon.RevertToSpecialCharacter(File.Properties("Legend").Value)
              ' Only the last extension is stripped, so "report.v2.pdf" shows "report.v2", and a
              ' name with no dot is shown whole.
              FilenameBox.Text = If(Me.File.FileName.LastIndexOf(".") >= 0, Me.File.FileName.Substring(0, Me.File.FileName.LastIndexOf(".")), Me.File.FileName)
              FiletypeLiteral.Text = "." & File.Properties("filetype").Value & UtilCommon.DisplayReferFilename(c.FileName, c.ReferFileName)
              Validation.Visible = True
              If File.FileStore = FileStoreStatus.Database Then
                  previewLinkFileUrl = String.Format(Request.ApplicationPath & "/tool/GetFile.ashx?fobj={0}", c.Fk_DocumentStore_id)
              Else
                  previewLinkFileUrl = File.Web.TemplateServer & File.Properties("Templatepath").Value & c.FileName
              End If
          End If
          ShowHidePdfCheckboxes()
          DefaultCheckedPdfCheckboxes()
          ShowHideFlashViewer(selectedFile)

          ' The new file is marked in use before the status of the old name is updated.
          If Not IsFromWysiwyg Then
              'set Inused
              SetInuseCubFile(Me.File.FileName)
              'update file's status
              UpdateStatus_CubFile(currFileName)
          End If


          updChooseView.Update()
          ' Default property values are applied before either refresh. A normal call refreshes the
          ' opener with no arguments. A WYSIWYG call hides the properties panel and passes the
          ' preview URL and the document's live-server link.
          ContentPropertiesUtility.SetDefaultPropertyValuesToDocument(File)
          If Not IsFromWysiwyg Then
              RefreshOpener()
          Else
              UploadProperties.Visible = False
              RefreshOpener(previewLinkFileUrl, File.Web.LiveServer & Me.File.GetLink)
          End If
          MakeRefreshing()
      End Sub

      ''' <summary>
      ''' Fills one Choose-list row from its CubFile, or the header's sort links, depending on the
      ''' item type.
      ''' </summary>
      Protected Sub repCTList_OnItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles repCTList.ItemDataBound
          If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
              Dim finfo As CubFile = e.Item.DataItem

              Dim ltrFileName As Literal = e.Item.FindControl("ltrFileName")
              Dim ltrDate As Literal = e.Item.FindControl("ltrDate")
              Dim ltrSize As Literal = e.Item.FindControl("ltrSize")
              Dim ltrStatus As Literal = e.Item.FindControl("ltrStatus")
              Dim lnkDownLoad As HtmlAnchor = e.Item.FindControl("lnkDownLoad")

              Dim filename As String = finfo.FileName
              ltrFileName.Text = filename & UtilCommon.DisplayReferFilename(filename, finfo.ReferFileName)
              ' This list shows minutes only, while the Delete and Disable lists include seconds.
              ltrDate.Text = finfo.Modified.ToString("dd.MM.yyyy HH:mm")
              ' "N2" uses the current culture's separators, so 1234.5 shows as "1,234.50 kb" under
              ' en-US.
              ltrSize.Text = finfo.FileSize.ToString("N2") & " kb"

              ' The in-use flag is shown as fixed text rather than a CULabelling string.
              If finfo.Inused Then
                  ltrStatus.Text = "Inused"
              Else
                  ltrStatus.Text = "Unused"
              End If

              MakeDownloadUrl(finfo, lnkDownLoad)

              Dim img As ImageButton = e.Item.FindControl("SelectButton")
              ' The argument records the encoded name plus the pager's current page and sort, in
              ' the four-part form SelectFile_Click splits on "|".
              img.CommandArgument = String.Format("{0}|{1}|{2}|{3}", _
                  Utility.Base64Encode(filename), pagCTList._CurrentPage, Utility.Base64Encode(pagCTList._SortField), Utility.Base64Encode(pagCTList._SortDirection))

              ' The file-name cell gets an onclick that raises the same postback as SelectButton
              ' with argument "click", so clicking the cell acts like clicking the image.
              Dim jscript_Click As String = ClientScript.GetPostBackClientHyperlink(img, "click")

              Dim td As HtmlTableCell = e.Item.FindControl("tdFileName")
              td.Attributes.Add("onclick", jscript_Click)

          End If

          ' Header links are built from the pager's state, which BindFiles sets before DataBind.
          ' MakeSortItem uses it to decide each column's next direction and arrow.
          If e.Item.ItemType = ListItemType.Header Then
              Dim currPageIndex As Integer = pagCTList._CurrentPage
              Dim sortField As String = pagCTList._SortField
              Dim sortDirection As String = pagCTList._SortDirection
              Dim link As LinkButton = e.Item.FindControl("lnkFileName")
              MakeSortItem(link, currPageIndex, "filename", sortField, sortDirection, "FileLabel")

              link = e.Item.FindControl("lnkDate")
              MakeSortItem(link, currPageIndex, "modified", sortField, sortDirection, "DateLabel")

              link = e.Item.FindControl("lnkSize")
              MakeSortItem(link, currPageIndex, "filesize", sortField, sortDirection, "SizeLabel")

              link = e.Item.FindControl("lnkStatus")
              MakeSortItem(link, currPageIndex, "inused", sortField, sortDirection, "StatusLabel")
          End If
      End Sub

      ''' <summary>
      ''' The Delete tab's search restarts at page 0, filename ascending, using tab number 1.
      ''' </summary>
      Protected Sub btnDelSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
          BindFiles(pagDelete, 0, "filename", "ASC", 1)
          updDeleteView.Update()
      End Sub

      Protected Sub DelListSort_Click(ByVal sender As Object, ByVal e As EventArgs)
          Dim lnk As LinkButton = sender
          RepeaterItemCommand(lnk, 1)
      End Sub

      ''' <summary>
      ''' Same row layout as the Choose list, without a status column. The row's action is a delete
      ''' link carrying the four-part argument.
      ''' </summary>
      Protected Sub repDelList_OnItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles repDelList.ItemDataBound
          If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
              Dim finfo As CubFile = e.Item.DataItem
              Dim ltrFileName As Literal = e.Item.FindControl("ltrFileName")
              Dim ltrDate As Literal = e.Item.FindControl("ltrDate")
              Dim ltrSize As Literal = e.Item.FindControl("ltrSize")
              Dim lnkDownLoad As HtmlAnchor = e.Item.FindControl("lnkDownLoad")

              Dim filename As String = finfo.FileName
              ltrFileName.Text = filename & UtilCommon.DisplayReferFilename(filename, finfo.ReferFileName)
              ltrDate.Text = finfo.Modified.ToString("dd.MM.yyyy HH:mm:ss")
              ltrSize.Text = finfo.FileSize.ToString("N2") & " kb"
              MakeDownloadUrl(finfo, lnkDownLoad)

              Dim lnk As LinkButton = e.Item.FindControl("lnkDeleteFile")
              lnk.Text = CULabelling.getString("DeleteLabel")
              lnk.CommandArgument = String.Format("{0}|{1}|{2}|{3}", _
                  Utility.Base64Encode(filename), pagDelete._CurrentPage, Utility.Base64Encode(pagDelete._SortField), Utility.Base64Encode(pagDelete._SortDirection))
          End If

          If e.Item.ItemType = ListItemType.Header Then
              Dim currPageIndex As Integer = pagDelete._CurrentPage
              Dim sortField As String = pagDelete._SortField
              Dim sortDirection As String = pagDelete._SortDirection
              Dim link As LinkButton = e.Item.FindControl("lnkFileName")
              MakeSortItem(link, currPageIndex, "filename", sortField, sortDirection, "FileLabel")

              link = e.Item.FindControl("lnkDate")
              MakeSortItem(link, currPageIndex, "modified", sortField, sortDirection, "DateLabel")

              link = e.Item.FindControl("lnkSize")
              MakeSortItem(link, currPageIndex, "filesize", sortField, sortDirection, "SizeLabel")
          End If
      End Sub

      ''' <summary>
      ''' Only copies the row's argument onto DeleteOKButton and shows the confirmation panel;
      ''' nothing is deleted in this handler.
      ''' </summary>
      Protected Sub lnkDeleteFile_Click(ByVal sender As Object, ByVal e As EventArgs)
          Dim lnk As LinkButton = sender
          DeleteDiv.Visible = True
          DeleteOKButton.CommandArgument = lnk.CommandArgument
          updDeleteView.Update()
      End Sub

      Protected Sub DeletePopUpClose_Click(ByVal sender As Object, ByVal e As EventArgs)
          DeleteDiv.Visible = False
          updDeleteView.Update()
      End Sub

      ''' <summary>
      ''' The Disable tab's search restarts at page 0, filename ascending, using tab number 2.
      ''' </summary>
      Protected Sub btnDisSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
          BindFiles(pagDisable, 0, "filename", "ASC", 2)
          updDisableView.Update()
      End Sub

      Protected Sub DisListSort_Click(ByVal sender As Object, ByVal e As EventArgs)
          Dim lnk As LinkButton = sender
          RepeaterItemCommand(lnk, 2)
      End Sub

      ''' <summary>
      ''' Prepares the confirmation. The CommandName is the row's current state, so "Enable" asks to
      ''' disable and labels the button "Disable", while "Disabled" asks to enable. Name and
      ''' argument are copied onto EnableDisableOKButton, which its click handler reads.
      ''' </summary>
      Protected Sub lnkStatus_Click(ByVal sender As Object, ByVal e As EventArgs)
          Dim lnk As LinkButton = sender
          EnableDisableOKButton.CommandName = lnk.CommandName
          EnableDisableOKButton.CommandArgument = lnk.CommandArgument
          If lnk.CommandName.Equals("Enable") Then
              EnableDisableQuestionLabel.Text = CULabelling.getString("ConfirmDisableFile")
              EnableDisableOKButton.Text = CULabelling.getString("Disable")
          Else
              EnableDisableQuestionLabel.Text = CULabelling.getString("ConfirmEnableFile")
              EnableDisableOKButton.Text = CULabelling.getString("Enable")
          End If
          EnableDisableDiv.Visible = True
          updDisableView.Update()
      End Sub

      Protected Sub EnableDisablePopUpClose_Click(ByVal sender As Object, ByVal e As EventArgs)
          EnableDisableDiv.Visible = False
          updDisableView.Update()
      End Sub

      ''' <summary>
      ''' Fills a Disable-list row with a status toggle link and a details link, or builds the
      ''' header sort links.
      ''' </summary>
      Protected Sub repDisList_OnItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles repDisList.ItemDataBound
          If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
              Dim finfo As CubFile = e.Item.DataItem
              Dim ltrFileName As Literal = e.Item.FindControl("ltrFileName")
              Dim ltrDate As Literal = e.Item.FindControl("ltrDate")
              Dim ltrSize As Literal = e.Item.FindControl("ltrSize")
              Dim lnkDownLoad As HtmlAnchor = e.Item.FindControl("lnkDownLoad")

              Dim filename As String = finfo.FileName
              Dim ref As String = UtilCommon.DisplayReferFilename(filename, finfo.ReferFileName)
              ltrFileName.Text = filename & ref
              ltrDate.Text = finfo.Modified.ToString("dd.MM.yyyy HH:mm:ss")
              ltrSize.Text = finfo.FileSize.ToString("N2") & " kb"

              MakeDownloadUrl(finfo, lnkDownLoad)

              Dim lnkStatus As LinkButton = e.Item.FindControl("lnkStatus")
              ' Disabled files get CommandName "Disabled" and others get "Enable". Both the
              ' confirmation and the OK handler test only for "Enable".
              If finfo.Disabled Then
                  lnkStatus.CommandName = "Disabled"
                  lnkStatus.Text = CULabelling.getString("Disabled")
              Else
                  lnkStatus.CommandName = "Enable"
                  lnkStatus.Text = CULabelling.getString("EnabledLabel")
              End If
              lnkStatus.CommandArgument = String.Format("{0}|{1}|{2}|{3}", _
                          Utility.Base64Encode(filename), pagDisable._CurrentPage, Utility.Base64Encode(pagDisable._SortField), Utility.Base64Encode(pagDisable._SortDirection))

              ' The lnkDownLoad variable is reused for the details anchor once the download link
              ' is done. Its onclick calls showFileDetail with the page's lang, the encoded
              ' template path, name and reference suffix, and 'true'.
              lnkDownLoad = e.Item.FindControl("lnkDetail")
              lnkDownLoad.InnerText = CULabelling.getString("DetailsLabel")
              lnkDownLoad.HRef = "#"
              lnkDownLoad.Attributes.Add("onclick", String.Format("javascript:showFileDetail('{0}', '{1}', '{2}', '{3}', 'true');", _
                                                                  lang, Utility.Base64Encode(finfo.TemplatePath), _
                                                                  Utility.Base64Encode(filename), Utility.Base64Encode(ref)))
          End If

          If e.Item.ItemType = ListItemType.Header Then
              Dim currPageIndex As Integer = pagDisable._CurrentPage
              Dim sortField As String = pagDisable._SortField
              Dim sortDirection As String = pagDisable._SortDirection
              Dim link As LinkButton = e.Item.FindControl("lnkFileName")
              MakeSortItem(link, currPageIndex, "filename", sortField, sortDirection, "FileLabel")

              link = e.Item.FindControl("lnkDate")
              MakeSortItem(link, currPageIndex, "modified", sortField, sortDirection, "DateLabel")

              link = e.Item.FindControl("lnkSize")
              MakeSortItem(link, currPageIndex, "filesize", sortField, sortDirection, "SizeLabel")

              link = e.Item.FindControl("lnkStatus")
              ' The status column sorts on "disabled" and takes its label from the key "Status",
              ' not "StatusLabel".
              MakeSortItem(link, currPageIndex, "disabled", sortField, sortDirection, "Status")
          End If
      End Sub

      ''' <summary>
      ''' Only the column matching the current sort field, compared without case, gets an arrow and
      ''' a toggled direction. Ascending now makes the next click DESC with a "down" span, and
      ''' descending makes it ASC with an "up" span. Every other column always offers ASC.
      ''' </summary>
      Private Sub MakeSortItem(ByVal link As LinkButton, ByVal pageIndex As Integer, ByVal sortField As String, ByVal currSortField As String, ByVal currSortDirection As String, ByVal label As String)
          Dim sf As String = "ASC"
          Dim linktext As String = CULabelling.getString(label)
          If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
              If currSortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                  sf = "DESC"
                  linktext = linktext & "<span sortdir=""down"" id=""asc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
              Else
                  linktext = linktext & "<span sortdir=""up"" id=""desc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
              End If
          End If
          link.Text = linktext
          ' Three parts with an unencoded page. For example, on page 3 sorted by filename
          ' ascending, the filename link gets "3|encoded filename|encoded DESC" and the date link
          ' gets "3|encoded modified|encoded ASC".
          link.CommandArgument = String.Format("{0}|{1}|{2}", pageIndex, Utility.Base64Encode(sortField), Utility.Base64Encode(sf))
      End Sub

      ''' <summary>
      ''' Stores page and sort on the pager first, because the row and header binding read them back
      ''' from the pager. Then it gathers the selected tab's filters, fetches one page through
      ''' GetGrid, binds that tab's repeater, sets the pager total, and updates the tab's panel.
      ''' </summary>
      Private Sub BindFiles(ByVal pager As FilePaginator, ByVal pageindex As Integer, ByVal sortField As String, ByVal sortDirection As String, ByVal tabIndex As Integer)
          pager._CurrentPage = pageindex
          pager._SortField = sortField
          pager._SortDirection = sortDirection
          Dim totalRecord As Integer = 0
          ' Integer.TryParse writes 0 when it fails, so an empty or non-numeric category gives 0.
          ' catID stays -1 only when tabIndex matches no tab.
          Dim catID As Integer = -1

          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              Integer.TryParse(drpCTCategory.SelectedValue, catID)
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              Integer.TryParse(drpDelCategory.SelectedValue, catID)
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              Integer.TryParse(drpDisCategory.SelectedValue, catID)
          End If

          ' Each filter is read from the controls of the tab chosen by tabIndex. A tabIndex
          ' matching none leaves them empty or Nothing.
          Dim filename As String = String.Empty
          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              filename = txtCTFileName.Text.Trim()
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              filename = txtDelFileName.Text.Trim()
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              filename = txtDisFileName.Text.Trim()
          End If

          Dim filetype As String = String.Empty
          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              filetype = drpCTType.SelectedValue.Trim()
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              filetype = drpDelType.SelectedValue.Trim()
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              filetype = drpDisType.SelectedValue.Trim()
          End If

          ' Both sizes stay Nothing when the size dropdown has no value.
          Dim fromSize As Decimal?
          Dim toSize As Decimal?
          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              GetSizes(drpCTSize, fromSize, toSize)
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              GetSizes(drpDelSize, fromSize, toSize)
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              GetSizes(drpDisSize, fromSize, toSize)
          End If

          ' DateTime.Parse uses the current culture and throws out of BindFiles if the selected
          ' value is not a date.
          Dim fromDate As DateTime?
          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              If Not String.IsNullOrEmpty(drpCTDateFrom.SelectedValue) Then
                  fromDate = DateTime.Parse(drpCTDateFrom.SelectedValue)
              End If
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              If Not String.IsNullOrEmpty(drpDelFromDate.SelectedValue) Then
                  fromDate = DateTime.Parse(drpDelFromDate.SelectedValue)
              End If
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              If Not String.IsNullOrEmpty(drpDisFromDate.SelectedValue) Then
                  fromDate = DateTime.Parse(drpDisFromDate.SelectedValue)
              End If
          End If

          Dim toDate As DateTime?
          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              If Not String.IsNullOrEmpty(drpCTDateTo.SelectedValue) Then
                  toDate = DateTime.Parse(drpCTDateTo.SelectedValue)
              End If
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              If Not String.IsNullOrEmpty(drpDelToDate.SelectedValue) Then
                  toDate = DateTime.Parse(drpDelToDate.SelectedValue)
              End If
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              If Not String.IsNullOrEmpty(drpDisToDate.SelectedValue) Then
                  toDate = DateTime.Parse(drpDisToDate.SelectedValue)
              End If
          End If

          Dim templatePath As String = File.Properties("templatepath").Value
          Dim cubf As New CubFile
          Dim fileList As List(Of CubFile) = Nothing
          'Get uploaded files(not in file directory)
          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              ' The three GetGrid calls differ only in the two flags after templatePath. Filters,
              ' page index, page size, sort field and sort direction are passed the same way in
              ' each.
              fileList = cubf.GetGrid(File.FileStore, templatePath, Nothing, False, False, catID, filename, filetype, fromSize, _
                                          toSize, fromDate, toDate, pageindex, pager._PageSize, sortField, sortDirection, totalRecord)
              'Get deleted files
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              fileList = cubf.GetGrid(File.FileStore, templatePath, False, Nothing, False, catID, filename, filetype, fromSize, _
                                          toSize, fromDate, toDate, pageindex, pager._PageSize, sortField, sortDirection, totalRecord)
              'Get disabled files
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              fileList = cubf.GetGrid(File.FileStore, templatePath, Nothing, Nothing, False, catID, filename, filetype, fromSize, _
                                          toSize, fromDate, toDate, pageindex, pager._PageSize, sortField, sortDirection, totalRecord)
          End If

          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              repCTList.DataSource = fileList
              repCTList.DataBind()
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              repDelList.DataSource = fileList
              repDelList.DataBind()
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              repDisList.DataSource = fileList
              repDisList.DataBind()
          End If

          ' The pager gets totalRecord as it stands after the GetGrid call, then Refresh redraws
          ' its page links for this page.
          pager._TotalRecord = totalRecord
          pager.Refresh(pageindex)

          If tabIndex = UploadTypeFileDirectory.ChooseUploadedFile Then
              updChooseView.Update()
          ElseIf tabIndex = UploadTypeFileDirectory.Delete Then
              updDeleteView.Update()
          ElseIf tabIndex = UploadTypeFileDirectory.Disable Then
              updDisableView.Update()
          End If

          ' In WYSIWYG use the properties panel is hidden after every bind.
          If IsFromWysiwyg Then
              UploadProperties.Visible = False
          End If

      End Sub

      ''' <summary>
      ''' Expects a "from-to" value, so "100-500" gives 100 and 500, each parsed by Decimal.Parse in
      ''' the current culture. An empty value leaves both ByRef arguments as they were, which is
      ''' Nothing in BindFiles.
      ''' </summary>
      Private Sub GetSizes(ByVal drp As DropDownList, ByRef fromSize As Decimal?, ByRef toSize As Decimal?)
          Dim sizeText As String = drp.SelectedValue.Trim()
          If Not String.IsNullOrEmpty(sizeText) Then
              Dim arr() As String = sizeText.Split("-")
              fromSize = Decimal.Parse(arr(0))
              toSize = Decimal.Parse(arr(1))
          End If
      End Sub

      ''' <summary>
      ''' A pageCount of 3 creates arr(2), three zero-valued items, so the repeater renders one item
      ''' per page. A count of 1 or less hides it.
      ''' </summary>
      Private Sub InitPager(ByVal rep As Repeater, ByVal pageCount As Integer)
          If pageCount > 1 Then
              Dim arr(pageCount - 1) As Integer
              rep.DataSource = arr
              rep.DataBind()
              rep.Visible = True
          Else
              rep.Visible = False
          End If
      End Sub

  End Class
