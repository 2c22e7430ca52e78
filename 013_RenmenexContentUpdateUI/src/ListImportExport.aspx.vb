Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Renmenex.Labelling

Public Partial Class ListImportExport
    Inherits System.Web.UI.Page

   
    Private CUObjSet As ObjectSet
    Dim Importer As ContentImporter
    Dim FileName As String

    Dim MaskLanguage As String
    Dim CULabelling As Labelling.Labelling
    Dim FileUpload As Boolean
    Dim KeyColumns As String = String.Empty
    Public DownloadFilePath As String = String.Empty

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load, so anything set up in InitializeComponent is ready before the query
    ''' string is read.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '        Put user code to initialize the page here

        MaskLanguage = "0"
        ' Reading the UI language may throw; any failure is swallowed and the "0" set just above
        ' remains the labelling language.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Labelling.Labelling(MaskLanguage)

        ' Lade Daten für List ***********************************************************
        CUObjSet = New ObjectSet()
        ' List_ID and lang from the query string drive both this object set and the
        ' ContentImporter built further down, so both refer to the same list and language.
        CUObjSet.Load(Request.QueryString("List_ID"))
        CUObjSet.LanguageCode = Request.QueryString("lang")

        If Not Page.IsPostBack Then
            ' The import subfolder is created only together with a missing ListBackup folder;
            ' uploads are later saved into it by PhysicalUploadLocation.
            If Not Directory.Exists(PathInfo.PhysicalApplicationPath & "\ListBackup\") Then
                Directory.CreateDirectory(PathInfo.PhysicalApplicationPath & "\ListBackup\")
                Directory.CreateDirectory(PathInfo.PhysicalApplicationPath & "\ListBackup\import\")
            End If
            ' On first load the opener window reloads its own address, so it shows the list as it
            ' currently is.
            ScriptLiteral.Text = "<script language=""JavaScript"">window.opener.location.href = window.opener.location.href</script>"
            ' AutoClearListOnExport counts as on only for the exact values "1" or "true". When it
            ' is on, an export may have emptied the list, so the opener is reloaded again when
            ' this window unloads.
            If (CUObjSet.Properties("AutoClearListOnExport").Value = "1") Or _
                (CUObjSet.Properties("AutoClearListOnExport").Value = "true") Then
                ScriptLiteralUnload.Text = "<script language=""JavaScript"">window.onbeforeunload = function(event) {window.opener.location.reload(true)}</script>"
            End If
        End If

        ' Read on every request, postbacks included, because YesButton_Click passes KeyColumns to
        ' UpdateList.
        KeyColumns = CUObjSet.Properties("KeyColsIndex").Value
        UpdateRadiobutton.Visible = SetVisibleUpdateDataOption(KeyColumns)

        ' InputAttributes puts the class on the inner input element rather than on the span that
        ' wraps each radio button.
        ExcelRadio.InputAttributes.Add("class", "radiobutton")
        CSVRadio.InputAttributes.Add("class", "radiobutton")
        ' Built on every request; all export, import, update and clear handlers use this instance,
        ' relying on Load running before postback events.
        Importer = New ContentImporter(Request.QueryString("List_ID"), Request.QueryString("lang"))
        AppendRadiobutton.InputAttributes.Add("class", "radiobutton")
        OverwriteRadiobutton.InputAttributes.Add("class", "radiobutton")
        UpdateRadiobutton.InputAttributes.Add("class", "radiobutton")
        LabelControls()

        ' The button parameter is lowered, so "Both" or "EXPORT" also match. A missing or unknown
        ' value hides all three fieldsets.
        Dim button As String = Request.QueryString("button")
        If button Is Nothing Then
            button = ""
        End If
        button = button.ToLower()
        If button = "export" Or button = "both" Then
            ExportFieldset.Visible = True
            HistoryFieldset.Visible = True
            ' The backup history is built only when the export section is shown.
            FillHistory()
        Else
            ExportFieldset.Visible = False
            HistoryFieldset.Visible = False
        End If

        If button = "import" Or button = "both" Then
            ImportFieldset.Visible = True
        Else
            ImportFieldset.Visible = False
        End If

    End Sub

    Private Sub LabelControls()
        AppendRadiobutton.Text = CULabelling.getString("AppendDataLabel")
        OverwriteRadiobutton.Text = CULabelling.getString("OverwriteDataLabel")
        UpdateRadiobutton.Text = CULabelling.getString("UpdateDataLabel")
        ActiveTabLiteral.Text = CULabelling.getString("ListLabel")

        WarningTextLabel.InnerText = CULabelling.getString("ResetListMessage")
        CloseLiteral.Text = CULabelling.getString("CloseButton")
        ' Closing the warning dialog happens client-side only, with no postback.
        PopUpClose.Attributes.Add("onclick", "displayElementByID('WarningDialog','false')")
        YesButton.Text = CULabelling.getString("OKButton")
        CancelButton.Value = CULabelling.getString("CancelButton")
        ClearButton.Value = CULabelling.getString("ClearListButton")
        ImportButton.Value = CULabelling.getString("ImportButton")
        UpdateButton.Value = CULabelling.getString("UpdateButton")
        ImportPostBackButton.Text = CULabelling.getString("ImportButton")

        HistoryLegend.InnerText = CULabelling.getString("OldVersionsLabel")
        ExportLegend.InnerText = CULabelling.getString("ExportAndClearLabel")
        ImportLegend.InnerText = CULabelling.getString("ImportLabel")

        BackupFileNameLegend.InnerText = CULabelling.getString("BackupFileNameLabel")
    End Sub

    ''' <summary>
    ''' Exports the list in the chosen format, optionally clears it, then streams the written file
    ''' back as a download.
    ''' </summary>
    Private Sub ExportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click

        FileUpload = False

        Dim FilePath As String = ""
        Dim mimeType As String = ""
        Dim backupFileName As String = txtBackupFileName.Text.Trim()

        ' With neither radio checked, no export runs and mimeType stays empty.
        If (ExcelRadio.Checked = True) Then
            Importer.ExportList(ContentImporter.FileType.Excel, backupFileName)
            mimeType = "application/xls"
        ElseIf (CSVRadio.Checked = True) Then
            Importer.ExportList(ContentImporter.FileType.CSV, backupFileName)
            mimeType = "application/csv"
        End If
        ' Clearing comes after the export, so the file already holds the data that is removed.
        If (CUObjSet.Properties("AutoClearListOnExport").Value = "1") Or _
            (CUObjSet.Properties("AutoClearListOnExport").Value = "true") Then
            Importer.ClearList()
        End If
        ' The path is taken from the importer after ExportList has run.
        FilePath = Importer.ExportPath


        Dim FileInfo As FileInfo = New FileInfo(FilePath)

        If FileInfo.Exists Then
            Dim sizeInByte As Long = FileInfo.Length

            Response.ClearContent()

            Response.AddHeader("Content-Disposition", _
                    String.Format("attachment; filename = {0}", Path.GetFileName(FilePath)))

            ' streaming filesize
            Response.AddHeader("Content-Length", sizeInByte.ToString("F0"))
            ' streaming filetype
            Response.AddHeader("Content-Type", mimeType)
            Response.TransmitFile(FilePath)
            ' Response.End stops the request here, so FillHistory below runs only when no file was
            ' streamed.
            Response.End()
        End If

        FillHistory()
    End Sub

    Private Function FileLocation() As String
        ' Builds the web base for download links from the scheme, "://", the authority, the
        ' application path and "/ListBackup/"; FillHistory appends each backup file name to it.
        Return Request.Url.Scheme & "://" & Request.Url.Authority & Request.ApplicationPath & _
                "/ListBackup/"
    End Function

    Private Function PhysicalLocation() As String
        ' Maps the application's ListBackup virtual folder to disk; FillHistory scans this folder
        ' for backups.
        Return Me.Page.MapPath("/" & ContentUpdate.Obj.Application & "/ListBackup/")
    End Function

    Private Function PhysicalUploadLocation() As String
        ' Uploaded files are saved here, and the importer is then given only their bare file name.
        Return Me.Page.MapPath("/" & ContentUpdate.Obj.Application & "/ListBackup/import/")
    End Function


    ''' <summary>
    ''' Lists this list's backups as table rows holding a display name, a date-time, a download link
    ''' and a restore link.
    ''' </summary>
    Private Sub FillHistory()
        Dim comparer As DatetimeStringComparer = New DatetimeStringComparer()
        Dim Files() As String
        Dim ItemCount As Integer
        Dim TableRow As TableRow

        Dim ItemCell As TableCell
        Dim FileNameCell As TableCell
        Dim DateCell As TableCell
        Dim LinkCell As TableCell

        Dim HeaderCell0 As TableHeaderCell
        Dim HeaderCell1 As TableHeaderCell
        Dim HeaderCell2 As TableHeaderCell
        Dim HeaderCell3 As TableHeaderCell

        Dim FileLink As HyperLink

        Dim RestoreFunction As HtmlAnchor

        Dim DateTimeOfFile As String

        Dim AddSign As String = "_"
        ' Clearing first matters because the method can run twice in one request, from Page_Load
        ' and again after an export.
        FileTable.Rows.Clear()

        ' Only files named with this list's Id followed by an underscore are picked up; the custom
        ' comparer sets their order.
        Files = Directory.GetFiles(PhysicalLocation(), CUObjSet.Id & AddSign & "*")
        Array.Sort(Files, comparer)

        ' The header row is added only when at least one file matches.
        If Files.Length > 0 Then

            HeaderCell0 = New TableHeaderCell()
            HeaderCell0.Text = CULabelling.getString("FileNameLabel")
            HeaderCell1 = New TableHeaderCell()
            HeaderCell1.Text = CULabelling.getString("DateLabel")
            HeaderCell2 = New TableHeaderCell()
            HeaderCell2.Text = ""
            HeaderCell3 = New TableHeaderCell()
            HeaderCell3.Text = ""

            TableRow = New TableRow()
            TableRow.Cells.Add(HeaderCell0)
            TableRow.Cells.Add(HeaderCell1)
            TableRow.Cells.Add(HeaderCell2)
            TableRow.Cells.Add(HeaderCell3)
            FileTable.Rows.Add(TableRow)

            Dim FileStr As String = FileLocation()

            Dim alreadyFoundFiles As List(Of String) = New List(Of String)()

            For ItemCount = 0 To Files.Length - 1

                Dim CurrentFile As FileInfo = _
                New FileInfo(Files(ItemCount))

                ' Other extensions are skipped entirely, even though they match the name pattern.
                If CurrentFile.Extension = ".xls" Or CurrentFile.Extension = ".csv" Then

                    ' Keeps only the part after the last backslash, i.e. the bare file name.
                    Dim CUFileName As String = Files(ItemCount).Remove(0, Files(ItemCount). _
                        LastIndexOf("\") + 1)

                    Dim showFileName As String = GetFileNameAndDateTime(CUFileName, _
                                                                        CurrentFile.Extension, DateTimeOfFile)

                    ' Files sharing the same date-time are shown once; the first one in sorted
                    ' order wins, so an .xls and a .csv saved together give a single row.
                    If Not alreadyFoundFiles.Contains(DateTimeOfFile) Then


                        alreadyFoundFiles.Add(DateTimeOfFile)

                        TableRow = New TableRow()
                        ' The id uses the index into Files, not the row count, so ids stay unique
                        ' when files are skipped; changecolor addresses the row by this id.
                        TableRow.ID = "line" & ItemCount
                        TableRow.Attributes.Item("onmouseover") = "changecolor('" & TableRow.ID & "',color2)"
                        TableRow.Attributes.Item("onmouseout") = "changecolor('" & TableRow.ID & "',color1)"
                        ItemCell = New TableCell()
                        FileNameCell = New TableCell()
                        DateCell = New TableCell()
                        LinkCell = New TableCell()

                        ItemCell.Text = showFileName
                        ItemCell.Attributes.CssStyle.Add("padding-right", "10px")

                        ' Despite its name, this cell holds the date-time, and DateCell below
                        ' holds the restore link, matching the FileNameLabel and DateLabel
                        ' headers.
                        FileNameCell.Text = DateTimeOfFile


                        Dim useHrefCSV As Boolean = False

                        If (CurrentFile.Extension = ".csv") Then

                            FileLink = New HyperLink()
                            FileLink.Text = "Download CSV"
                            FileLink.NavigateUrl = FileStr + CUFileName
                            LinkCell.Controls.Add(FileLink)

                        Else
                            FileLink = New HyperLink()
                            FileLink.Text = "Download XLS"
                            FileLink.NavigateUrl = FileStr + CUFileName
                            LinkCell.Controls.Add(FileLink)

                        End If


                        RestoreFunction = New HtmlAnchor()
                        RestoreFunction.InnerText = CULabelling.getString("RestoreButton")
                        ' The bare file name is handed to the client dialog. YesButton_Click
                        ' treats any sourcefield value other than 1, 2 or 3 as such a file name.
                        RestoreFunction.HRef = "javascript:openImportWarningDialog('" & _
                                            CUFileName & "')"
                        RestoreFunction.Attributes.CssStyle.Add("margin-left", "20px")

                        DateCell.Controls.Add(RestoreFunction)

                        TableRow.Cells.Add(ItemCell)
                        TableRow.Cells.Add(FileNameCell)
                        TableRow.Cells.Add(LinkCell)
                        TableRow.Cells.Add(DateCell)

                        FileTable.Rows.Add(TableRow)

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Expects names shaped like Id_label_date_time.ext, whose last 19 characters before the
    ''' extension are a 10-character date and an 8-character time joined by an underscore. Returns
    ''' the display name and passes the formatted date-time back through dateAndTime.
    ''' </summary>
    Private Function GetFileNameAndDateTime(fullFilename As String, fileExtension As String, _
                                            ByRef dateAndTime As String) As Object
        Dim fileNameWithoutExtension As String = fullFilename.Substring(0, (fullFilename.Length - fileExtension.Length))

        ' Needs at least 19 characters before the extension, otherwise Substring throws.
        Dim rightPart As String = fileNameWithoutExtension.Substring(fileNameWithoutExtension.Length - 19, 19)

        Dim parts() As String = rightPart.Split("_")

        ' Dashes become dots in the date and colons in the time; for example "AA-BB-CCCC_DD-EE-FF"
        ' becomes "AA.BB.CCCC DD:EE:FF".
        dateAndTime = String.Format("{0} {1}", parts(0).Replace("-", "."), parts(1).Replace("-", ":"))

        ' Replace removes every occurrence of the underscore-plus-timestamp, leaving Id_label.
        fileNameWithoutExtension = fileNameWithoutExtension.Replace("_" & rightPart, "")

        ' Drops everything up to the first underscore (the list Id). For example "42_sales" gives
        ' "sales" plus the extension. A bare "42" has no underscore, so the full file name is
        ' returned.
        Dim posFirstUnderscore As Int32 = fileNameWithoutExtension.IndexOf(CChar("_"))
        If (posFirstUnderscore < 0) Then
            Return fullFilename
        End If

        Dim retName As String = fileNameWithoutExtension.Substring(posFirstUnderscore + 1).Trim()

        If (retName = String.Empty) Then
            Return fullFilename
        End If

        Return retName & fileExtension
    End Function


    ''' <summary>
    ''' Runs after the warning dialog is confirmed; sourcefield says which action was confirmed.
    ''' </summary>
    Private Sub YesButton_Click(ByVal sender As Object, ByVal System_EventArgs As EventArgs) Handles YesButton.Click
        Dim backupFileName As String = txtBackupFileName.Text.Trim()
        Select Case sourcefield.Value

            Case "1" 'Button export
                If ExcelRadio.Checked = True Then
                    Importer.ExportList(ContentImporter.FileType.Excel, backupFileName)
                ElseIf CSVRadio.Checked = True Then
                    Importer.ExportList(ContentImporter.FileType.CSV, backupFileName)
                End If
                ' Unlike ExportButton_Click, this path always clears the list and streams no file
                ' back.
                Importer.ClearList()
                ScriptLiteral.Text = "<script language=""JavaScript"">closeImportExportWindow();</script>"
            Case "2" 'Button import
                ' If no file was posted or its extension is not accepted, nothing happens and the
                ' window stays open.
                If Not FileField.PostedFile Is Nothing AndAlso IsImportFileType(FileField.PostedFile.FileName) Then
                    FileUpload = True
                    ' Taking the text after the last backslash handles browsers that post a full
                    ' client path; GetFileName also strips forward-slash paths.
                    FileName = Path.GetFileName(FileField.PostedFile.FileName.Substring(FileField.PostedFile.FileName.LastIndexOf("\") + 1))
                    FileField.PostedFile.SaveAs(PhysicalUploadLocation() & FileName)
                    ' This path passes True as the second argument, where
                    ' ImportPostBackButton_Click passes False.
                    Importer.ImportList(FileName, True, FileUpload, backupFileName)
                    ScriptLiteral.Text = "<script language=""JavaScript"">closeImportExportWindow();</script>"
                End If
            Case "3" 'Button update
                If Not FileField.PostedFile Is Nothing AndAlso IsImportFileType(FileField.PostedFile.FileName) Then
                    FileUpload = True
                    FileName = Path.GetFileName(FileField.PostedFile.FileName.Substring(FileField.PostedFile.FileName.LastIndexOf("\") + 1))
                    FileField.PostedFile.SaveAs(PhysicalUploadLocation() & FileName)
                    Importer.UpdateList(FileName, KeyColumns, FileUpload, backupFileName)
                    ScriptLiteral.Text = "<script language=""JavaScript"">closeImportExportWindow();</script>"
                End If
            Case Else
                ' The value is a backup name from a restore link. Only a bare name without path
                ' characters, "." or ".." reaches ImportList, with FileUpload still False.
                If IsPlainFileName(sourcefield.Value) Then
                    Importer.ImportList(sourcefield.Value, True, FileUpload, backupFileName)
                    ScriptLiteral.Text = "<script language=""JavaScript"">closeImportExportWindow();</script>"
                End If
        End Select

    End Sub

    Private Function IsPlainFileName(name As String) As Boolean
        ' GetInvalidFileNameChars includes the path separators, so "a\b.csv" is rejected while
        ' "backup.csv" passes.
        If String.IsNullOrEmpty(name) OrElse name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
            Return False
        End If
        Return name <> "." AndAlso name <> ".."
    End Function

    Private Function IsImportFileType(name As String) As Boolean
        ' The comparison ignores case, so "DATA.XLSX" yields ".xlsx" and is accepted; a name with
        ' no extension yields "" and is rejected.
        Dim ext As String = Path.GetExtension(name).ToLowerInvariant()
        Return Array.IndexOf({".csv", ".xls", ".xlsx", ".xlsm", ".xlsb"}, ext) >= 0
    End Function


    ''' <summary>
    ''' Imports an uploaded file directly, without the confirmation dialog, using the same upload
    ''' steps as cases 2 and 3 of YesButton_Click.
    ''' </summary>
    Private Sub ImportPostBackButton_Click(sender As System.Object, e As System.EventArgs) Handles ImportPostBackButton.Click

        If Not FileField.PostedFile Is Nothing AndAlso IsImportFileType(FileField.PostedFile.FileName) Then
            FileUpload = True
            FileName = Path.GetFileName(FileField.PostedFile.FileName.Substring(FileField.PostedFile.FileName.LastIndexOf("\") + 1))
            FileField.PostedFile.SaveAs(PhysicalUploadLocation() & FileName)

            Dim backupFileName As String = txtBackupFileName.Text.Trim()

            Importer.ImportList(FileName, False, FileUpload, backupFileName)
            ScriptLiteral.Text = "<script language=""JavaScript"">closeImportExportWindow();</script>"
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the text holds at least one entry and every comma-separated entry
    ''' parses as an Integer.
    ''' </summary>
    Private Function SetVisibleUpdateDataOption(keyColumnText As String) As Boolean

        keyColumnText = keyColumnText.Trim()
        If (keyColumnText = String.Empty) Then
            Return False
        End If

        ' Empty entries are dropped, so "1,,3" passes while "," leaves nothing and returns False.
        Dim parts() As String = keyColumnText.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

        If (parts.Length = 0) Then
            Return False
        End If
        For Each part As String In parts
            Dim x As Integer

            ' TryParse allows surrounding spaces, so "1, 3" passes, but "1,a" hides the update
            ' option.
            If (Not Integer.TryParse(part, x)) Then
                Return False
            End If
        Next
        Return True
    End Function

End Class
