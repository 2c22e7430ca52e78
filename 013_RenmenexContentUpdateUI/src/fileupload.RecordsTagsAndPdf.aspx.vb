' Code-behind for a file upload page that manages stored file records, the category and tag lists
' shown for the chosen file, the search filters and paging of three file lists, and the PDF
' viewing options. Most methods first look up a CubFile record by template path and file name in
' the current FileStore, then change its in-use, disabled and hidden flags and save it. The
' "FileCategories" setting controls the category UI. "0" or empty turns it off, "2" shows major
' categories as checkboxes whose checked state decides which tags are listed, and any other value
' lists tags under every active major. Tab indexes 0, 1 and 2 map to the pagCTList, pagDelete and
' pagDisable pagers and their search dropdowns in every method that takes a tab index.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Renmenex.ContentUpdate.UI.CUControls.FileStore

Partial Public Class fileupload
    Inherits System.Web.UI.Page

#Region "Change View"
    Private Sub RepeaterItemCommand(ByVal link As LinkButton, ByVal tabIndex As Integer)
        ' The command argument must hold at least three parts, "page|sortField|sortDirection",
        ' with the last two encoded for Utility.Base64Decode2. If the page part is not a number,
        ' TryParse leaves pageIndex at 0, so the first page is shown.
        Dim arrPara As String() = link.CommandArgument.Split("|"c)
        Dim pageIndex As Integer = 0
        Integer.TryParse(arrPara(0), pageIndex)
        Dim sortField As String = Utility.Base64Decode2(arrPara(1))
        Dim sortDirection As String = Utility.Base64Decode2(arrPara(2))
        ' A tab index other than 0, 1 or 2 rebinds nothing.
        If tabIndex = 0 Then
            BindFiles(pagCTList, pageIndex, sortField, sortDirection, tabIndex)
        ElseIf tabIndex = 1 Then
            BindFiles(pagDelete, pageIndex, sortField, sortDirection, tabIndex)
        ElseIf tabIndex = 2 Then
            BindFiles(pagDisable, pageIndex, sortField, sortDirection, tabIndex)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other search binders, this one clears and refills the list on every call.
    ''' AppendDataBoundItems keeps the "-1" placeholder in front of the bound majors instead of
    ''' losing it to DataBind.
    ''' </summary>
    Private Sub BindCategoryToSearch(ByVal drp As DropDownList)
        Dim CubFileCategory As New CubFileCategory
        Dim maxCategory As Object = CubFileCategory.GetActiveMajors
        drp.Items.Clear()
        drp.AppendDataBoundItems = True
        drp.Items.Add(New ListItem("  --" & CULabelling.getString("FileCagegoriesLabel") & "-- ", "-1"))
        drp.DataSource = maxCategory
        drp.DataTextField = "CategoryName"
        drp.DataValueField = "FileCategoryID"
        drp.DataBind()
    End Sub
    ''' <summary>
    ''' Aug 04 2015
    ''' This method is to bind fromdate and todate in search conditions
    ''' If isFromDate is true then bind data to fromdate drp otherwise bind by todate drp
    ''' </summary>
    ''' <param name="drp"></param>
    ''' <param name="label"></param>
    ''' <param name="isFromDate"></param>
    Private Sub BindDateToSearch(ByVal drp As DropDownList, ByVal label As String, ByVal isFromDate As Boolean)
        ' An already filled list is left alone, so the user's selection survives postbacks and
        ' items are not added twice.
        If drp.Items.Count > 0 Then Return

        Dim counter As Integer = 0
        Dim dtNow As DateTime = DateTime.Now
        ' Subtracting Day-1 days moves to the first day of the current month, keeping the time of
        ' day; the "yyyy-MM-dd" format below drops the time.
        Dim dtMonth As DateTime = dtNow.AddDays(-(DateTime.Now.Day - 1))
        Dim displayDate As String = "--" & CULabelling.getString(label) & "--"
        Dim valueDate As String = ""

        ' The placeholder's empty value comes first, followed by 13 months: the current month and
        ' the twelve before it.
        drp.Items.Add(New ListItem(displayDate, valueDate))
        For counter = 0 To 12
            displayDate = CULabelling.getString("Month" & dtMonth.AddMonths(-counter).Month.ToString & "Label") & " " & dtMonth.AddMonths(-counter).Year.ToString

            If isFromDate Then
                ' A "from" entry uses the first day of the month. If today is the 15th, counter 0
                ' gives the 1st of this month.
                valueDate = dtMonth.AddMonths(-counter).ToString("yyyy-MM-dd")
            Else
                ' A "to" entry goes to the first day of the following month and steps back one
                ' day, giving the month's last day, so that February ends on the 28th or 29th.
                ' With counter 0, this is the last day of the current month.
                valueDate = dtMonth.AddMonths(-counter + 1).AddDays(-1).ToString("yyyy-MM-dd")
            End If
            drp.Items.Add(New ListItem(displayDate, valueDate))
        Next

    End Sub
    Private Sub BindSizeToSearch(ByVal drp As DropDownList)
        If drp.Items.Count > 0 Then
            Return
        End If
        ' Values are "min-max" ranges in KB, where 1 MB counts as 1024 KB and 16 MB as 16384. The
        ' placeholder has an empty value.
        drp.Items.Add(New ListItem("-", ""))
        drp.Items.Add(New ListItem("0-10 KB", "0-10"))
        drp.Items.Add(New ListItem("10-100 KB", "10-100"))
        drp.Items.Add(New ListItem("100 KB - 1 MB", "100-1024"))
        drp.Items.Add(New ListItem("1-16 MB", "1024-16384"))
    End Sub
    Private Sub BindTypeToSearch(ByVal drp As DropDownList)
        If drp.Items.Count > 0 Then
            Return
        End If
        ' Extensions are stored as plain lowercase values, and the placeholder has an empty value.
        drp.Items.Add(New ListItem("-", ""))
        drp.Items.Add(New ListItem("pdf", "pdf"))
        drp.Items.Add(New ListItem("doc", "doc"))
        drp.Items.Add(New ListItem("dok", "dok"))
        drp.Items.Add(New ListItem("dot", "dot"))
        drp.Items.Add(New ListItem("mpt", "mpt"))
        drp.Items.Add(New ListItem("ppt", "ppt"))
        drp.Items.Add(New ListItem("xls", "xls"))
        drp.Items.Add(New ListItem("xlt", "xlt"))
        drp.Items.Add(New ListItem("zip", "zip"))
    End Sub
    ''' <summary>
    ''' The controls filled for each tab must match the tab that RepeaterItemCommand and the pagers
    ''' bind. A tab index outside 0-2 binds nothing.
    ''' </summary>
    Private Sub BindSearchConditions(ByVal tabIndex As Integer)
        If tabIndex = 0 Then
            BindCategoryToSearch(drpCTCategory)
            BindTypeToSearch(drpCTType)
            BindSizeToSearch(drpCTSize)
            BindDateToSearch(drpCTDateFrom, "FromLabel", True)
            BindDateToSearch(drpCTDateTo, "ToLabel", False)
        ElseIf tabIndex = 1 Then
            BindCategoryToSearch(drpDelCategory)
            BindTypeToSearch(drpDelType)
            BindSizeToSearch(drpDelSize)
            BindDateToSearch(drpDelFromDate, "FromLabel", True)
            BindDateToSearch(drpDelToDate, "ToLabel", False)
        ElseIf tabIndex = 2 Then
            BindCategoryToSearch(drpDisCategory)
            BindTypeToSearch(drpDisType)
            BindSizeToSearch(drpDisSize)
            BindDateToSearch(drpDisFromDate, "FromLabel", True)
            BindDateToSearch(drpDisToDate, "ToLabel", False)
        End If
    End Sub

    Private Sub Insert_CubFile(ByVal fileName As String, ByVal referFilename As String, ByVal fileType As String, ByVal fileSize As Decimal)
        Dim cubFile As New CubFile
        Dim templateUrl As String = File.Properties("Templatepath").Value
        ' A refer file name containing non-ASCII characters is used to find an existing record.
        ' Otherwise the plain file name is used.
        If UtilCommon.HaveNonASCIIChar(referFilename) Then
            cubFile.LoadByReferFilePath(templateUrl, referFilename, File.FileStore)
        Else
            cubFile.LoadByFilePath(templateUrl, fileName, File.FileStore)
        End If

        ' A FileID of 0 or less means no record was found, so a new one is created. Its
        ' DocumentStore key is set only here, on creation.
        If cubFile.FileID <= 0 Then
            cubFile.Path = File.Properties("path").Value
            cubFile.TemplatePath = templateUrl
            cubFile.FileName = fileName
            cubFile.ReferFileName = referFilename
            cubFile.FileSize = fileSize
            cubFile.FileType = fileType
            cubFile.Disabled = False
            cubFile.Inused = True
            cubFile.Hide = False
            cubFile.LastUser = Utility.UserID(Request)
            cubFile.Created = DateTime.Now
            cubFile.Modified = cubFile.Created
            cubFile.Fk_DocumentStore_id = GetFk_Document_id(fileName)
            cubFile.Insert()
        Else
            ' An existing record keeps its path, names, type and DocumentStore key, and only its
            ' size, flags and last user are refreshed.
            cubFile.FileSize = fileSize
            cubFile.Disabled = False
            cubFile.Inused = True
            cubFile.Hide = False
            cubFile.LastUser = Utility.UserID(Request)
            cubFile.Update()
        End If

        Dim cubFileObject As New CubFileObject

        ' Links the record to the current file object, its language and its web, and then recounts
        ' usage, so the count includes this new link.
        cubFileObject.Insert(cubFile.FileID, File.Id, File.LanguageCode, File.Web.ClassId, File.Web.Id, cubFile.LastUser)
        cubFile.UpdateUsageCount()

        ' The file object's "filename" property is read here, before anything in this method
        ' changes it. It still names the file that was attached before, and that file's usage is
        ' recounted when the name changed.
        Dim existingFileName As String = File.Properties("filename").Value

        If Not existingFileName.Equals(fileName) Then
            UpdateUsageCountForOldFile(existingFileName)
        End If

        ' Database-stored files are previewed through the GetFile handler by DocumentStore id.
        ' Other stores build a direct URL from the template server, template path and file name.
        If File.FileStore = FileStoreStatus.Database Then
            previewLinkFileUrl = String.Format(Request.ApplicationPath + "/tool/GetFile.ashx?fobj={0}", cubFile.Fk_DocumentStore_id)
        Else
            previewLinkFileUrl = File.Web.TemplateServer + File.Properties("Templatepath").Value + cubFile.FileName
        End If
    End Sub


    Private Sub UpdateStatus_CubFile(ByVal fileName As String)
        Dim templateUrl As String = File.Properties("Templatepath").Value
        ' The status from CheckFileStatus decides the flags. Status.None clears both in-use and
        ' disabled, and any other status marks the file in use. When no record matches, nothing is
        ' saved.
        Dim statusCode As Status = File.CheckFileStatus(templateUrl, fileName, File.FileStore)
        Dim cubFile As New CubFile
        cubFile.LoadByFilePath(templateUrl, fileName, File.FileStore)
        If cubFile.FileID > 0 Then
            If statusCode = Status.None Then
                cubFile.Inused = False
                cubFile.Disabled = False
            Else
                cubFile.Inused = True
            End If
            cubFile.Hide = False
            cubFile.LastUser = Utility.UserID(Request)
            cubFile.Update()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a record already existed and was overwritten with the new refer name
    ''' and size. Disabled is left as stored, unlike in SetInuseCubFile.
    ''' </summary>
    Private Function Override_CubFile(ByVal fileName As String, ByVal referFilename As String, ByVal fileSize As Decimal) As Boolean
        Dim isExisted As Boolean = False
        Dim templateUrl As String = File.Properties("Templatepath").Value
        Dim cubFile As New CubFile
        cubFile.LoadByFilePath(templateUrl, fileName, File.FileStore)
        If cubFile.FileID > 0 Then
            isExisted = True
            cubFile.ReferFileName = referFilename
            cubFile.FileSize = fileSize
            cubFile.Inused = True
            cubFile.Hide = False
            cubFile.LastUser = Utility.UserID(Request)
            cubFile.Modified = DateTime.Now
            cubFile.Update()
        End If
        Return isExisted
    End Function

    ''' <summary>
    ''' Marks an existing record as in use, enabled and visible, and does nothing when there is no
    ''' record.
    ''' </summary>
    Private Sub SetInuseCubFile(ByVal fileName As String)
        Dim templateUrl As String = File.Properties("Templatepath").Value
        Dim cubFile As New CubFile
        cubFile.LoadByFilePath(templateUrl, fileName, File.FileStore)
        If cubFile.FileID > 0 Then
            cubFile.Inused = True
            cubFile.Disabled = False
            cubFile.Hide = False
            cubFile.LastUser = Utility.UserID(Request)
            cubFile.Update()
        End If
    End Sub
#End Region

#Region "Pagination Methods"

    ''' <summary>
    ''' Each pager handler replays its own stored page and sort state into BindFiles. The tab index
    ''' passed must match the pager (0 = pagCTList, 1 = pagDelete, 2 = pagDisable).
    ''' </summary>
    Private Sub pagCTList_onPageIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pagCTList.onPageIndexChanged
        Dim pageIndex As Integer = pagCTList._CurrentPage
        Dim sortField As String = pagCTList._SortField
        Dim sortDirection As String = pagCTList._SortDirection
        BindFiles(pagCTList, pageIndex, sortField, sortDirection, 0)
    End Sub

    Private Sub pagDelete_onPageIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pagDelete.onPageIndexChanged
        Dim pageIndex As Integer = pagDelete._CurrentPage
        Dim sortField As String = pagDelete._SortField
        Dim sortDirection As String = pagDelete._SortDirection
        BindFiles(pagDelete, pageIndex, sortField, sortDirection, 1)
    End Sub

    Private Sub pagDisable_onPageIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pagDisable.onPageIndexChanged
        Dim pageIndex As Integer = pagDisable._CurrentPage
        Dim sortField As String = pagDisable._SortField
        Dim sortDirection As String = pagDisable._SortDirection
        BindFiles(pagDisable, pageIndex, sortField, sortDirection, 2)
    End Sub

#End Region

#Region "Change Choose View"

    Protected Sub MussRepeater_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        ' Header, footer and separator rows have no data item, so only item rows are filled.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then

            Dim CatLabel As Label = CType(e.Item.FindControl("CatLabel"), Label)
            Dim CatBox As CheckBox = CType(e.Item.FindControl("CatBox"), CheckBox)
            Dim hiddenId As HiddenField = CType(e.Item.FindControl("hiddenId"), HiddenField)
            Dim oCategory As CubFileCategory = CType(e.Item.DataItem, CubFileCategory)
            CatLabel.Text = oCategory.CategoryName
            ' The checkbox shows whether this major is already assigned to the current file. The
            ' hidden field keeps the category id, which CategoryChanged and GetSelectedMajorIDs
            ' read back on postback.
            CatBox.Checked = oCategory.IsAssignedToCubFile(CurrentCubFileID)
            hiddenId.Value = oCategory.FileCategoryID.ToString

        End If
    End Sub

    Protected Sub CategoryChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chkbox As CheckBox = CType(sender, CheckBox)
        Dim hiddenId As HiddenField = CType(chkbox.Parent.FindControl("hiddenId"), HiddenField)
        ' The id is read from the same row's hidden field, found through the checkbox's parent.
        ' CInt throws if that field is empty.
        Dim MajorId As Integer = CInt(hiddenId.Value)
        AddRemoveMajorCatagory(chkbox, MajorId)
    End Sub

    Protected Sub TagChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chkbox As CheckBox = CType(sender, CheckBox)
        Dim hiddenId As HiddenField = CType(chkbox.Parent.FindControl("hiddenId"), HiddenField)
        Dim minorId As Integer = CInt(hiddenId.Value)

        Dim cubFileCategory As New CubFileCategory
        ' A tag change is saved at once. Unlike majors, tags have no check that keeps at least one
        ' assigned.
        If chkbox.Checked Then
            cubFileCategory.SetCategory(CurrentCubFileID, minorId)
        Else
            cubFileCategory.RemoveCategory(CurrentCubFileID, minorId)
        End If
    End Sub


    Protected Sub NewTagButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Input that is empty or only whitespace is ignored.
        If NewTagBox.Text.Trim.Length > 0 Then
            Dim newCategory As New CubFileCategory With {.CategoryName = NewTagBox.Text.Trim, .Status = True, .Mandatory = 0}
            newCategory.Insert()
            ' Uses the FileCategoryID that newCategory holds after Insert to assign the new tag to
            ' the current file. The tag list is then rebound.
            newCategory.SetCategory(Me.CurrentCubFileID, newCategory.FileCategoryID)
            NewTagBox.Text = ""
            BindMinorCategory()
        End If

    End Sub

    Protected Sub btnLastTagPopUpTitle_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        LastTagRemovedPopUp.Visible = False
    End Sub

    Protected Sub LastTagOKButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        LastTagRemovedPopUp.Visible = False
    End Sub

    Private Sub InitChangeView()
        Dim templateUrl As String = File.Properties("templatePath").Value
        Dim filename As String = Me.File.FileName
        Dim cubFile As New CubFile
        cubFile.LoadByFilePath(templateUrl, filename, File.FileStore)
        ' The refer name suffix from DisplayReferFilename is appended to the stored file name.
        ChosenFilename.Text = cubFile.FileName & UtilCommon.DisplayReferFilename(cubFile.FileName, cubFile.ReferFileName)
        ' The size is shown with two decimals, so 1536.5 becomes "1,536.50 Kb" with group and
        ' decimal separators set by the current culture.
        ChosenSize.Text = cubFile.FileSize.ToString("N2") & " Kb"
        ' This is the negation of the condition in SetVisibility. Categories are bound only when
        ' the setting is neither "0" nor empty and the file's "FileCategories" property is not
        ' "false".
        If Not (Utility.GetSettingValue("FileCategories") = "0" Or Utility.GetSettingValue("FileCategories") = "" Or File.Properties("FileCategories").Value.ToLower = "false") Then
            BindMajorMinorCategories()
        End If
    End Sub

    Private Sub BindMajorMinorCategories()
        ' Only mode "2" shows majors as checkboxes. In other modes the major list is hidden and
        ' BindMinorCategory falls back to all active majors.
        If Utility.GetSettingValue("FileCategories") = "2" Then
            Dim cubFileCategory As New CubFileCategory
            Dim items = cubFileCategory.GetActiveMajors
            MussRepeater.DataSource = items
            MussRepeater.DataBind()
        Else
            MussTagsListAll.Visible = False
        End If

        ' This must run after MussRepeater is bound, because in mode "2" the tag list is built
        ' from the checkboxes set during ItemDataBound.
        BindMinorCategory()
    End Sub

    Private Sub BindMinorCategory()
        'Get all selected majors
        Dim ids As String = String.Empty
        Dim cubFileCategory As New CubFileCategory
        ' In mode "2", tags follow the majors currently checked. In any other mode, every active
        ' major's id is joined, so majors 3 and 7 give "3,7".
        If Utility.GetSettingValue("FileCategories") = "2" Then
            ids = GetSelectedMajorIDs()
        Else
            Dim items = cubFileCategory.GetActiveMajors
            For Each major In items
                If String.IsNullOrEmpty(ids) Then
                    ids = major.FileCategoryID.ToString
                Else
                    ids &= "," & major.FileCategoryID.ToString
                End If
            Next
        End If

        'Get minors and bind to minor repeater.
        If Not String.IsNullOrEmpty(ids) Then
            Dim minors = cubFileCategory.GetActiveMinors(ids)
            TagsRepeater.DataSource = minors
            TagsRepeater.DataBind()
            TagsListAll.Visible = True
            newTag.Visible = True
        Else
            TagsListAll.Visible = False
            newTag.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Joins the hidden ids of checked rows with commas in repeater order. If rows 2 and 5 are
    ''' checked, the result is "2,5", and with none checked it is an empty string.
    ''' </summary>
    Private Function GetSelectedMajorIDs() As String
        Dim ids As String = String.Empty
        For Each rptItem As RepeaterItem In MussRepeater.Items
            Dim chk As CheckBox = CType(rptItem.FindControl("CatBox"), CheckBox)
            Dim hiddenId As HiddenField = CType(rptItem.FindControl("hiddenId"), HiddenField)
            If chk.Checked Then
                If String.IsNullOrEmpty(ids) Then
                    ids = hiddenId.Value
                Else
                    ids &= "," & hiddenId.Value
                End If
            End If
        Next

        Return ids
    End Function

    Private Function LoadCubFileID() As Integer
        ' Looks up the record by the file object's "filename" property, not File.FileName as
        ' InitChangeView does. As a side effect, it stores the record's refer name in
        ' ReferFileName.
        Dim templateUrl As String = File.Properties("templatePath").Value
        Dim filename As String = File.Properties("filename").Value
        Dim cubFile As New CubFile
        cubFile.LoadByFilePath(templateUrl, filename, File.FileStore)
        ReferFileName = cubFile.ReferFileName
        Return cubFile.FileID
    End Function
    Private Sub SetVisibility()
        ' The same condition that InitChangeView uses to skip binding. Here it hides the category
        ' UI in the change view and the category filter on all three search tabs.
        If Utility.GetSettingValue("FileCategories") = "0" Or Utility.GetSettingValue("FileCategories") = "" Or File.Properties("FileCategories").Value.ToLower = "false" Then
            MussTagsListAll.Visible = False
            TagsListAll.Visible = False
            newTag.Visible = False

            lblCTCategory.Visible = False
            drpCTCategory.Visible = False

            lblDelCategory.Visible = False
            drpDelCategory.Visible = False

            lblDisCategory.Visible = False
            drpDisCategory.Visible = False
        End If
    End Sub

    Private Sub AddRemoveMajorCatagory(ByVal chkbox As CheckBox, ByVal fCategoryID As Integer)
        ' Major checkboxes only change stored data in mode "2". In other modes the click is
        ' ignored.
        If Utility.GetSettingValue("FileCategories") = "2" Then
            Dim cubFileCategory As New CubFileCategory
            ' The count comes from the stored assignments, read before this change is saved.
            Dim cubFileCategories = cubFileCategory.GetByCubFile(CurrentCubFileID)

            ' If the last assigned category is being unchecked, show the popup and check it again so that a file always keeps one category
            If cubFileCategories.Count = 1 And (Not chkbox.Checked) Then
                LastTagRemovedPopUp.Visible = True
                chkbox.Checked = True
            Else
                If chkbox.Checked Then
                    cubFileCategory.SetCategory(CurrentCubFileID, fCategoryID)
                Else
                    cubFileCategory.RemoveCategory(CurrentCubFileID, fCategoryID)
                End If
                ' After saving, the tag list is rebound so it shows only the tags under the majors
                ' now checked.
                BindMinorCategory()
            End If
        End If
    End Sub
    ''' <summary>
    ''' This getUniqueReferFilename is called when File isn't existed in DB
    ''' </summary>
    ''' <param name="templatepath"></param>
    ''' <param name="filename"></param>
    ''' <returns>unique ReferFilename</returns>
    Private Function GetUniqueReferFilename(ByVal templatepath As String, ByVal filename As String) As String
        Dim uniqueReferFilename As String = String.Empty
        ' ReplaceCharacter is applied to the file name before numbering, so the candidate names
        ' are built from its result.
        Dim validFilename = Utility.ReplaceCharacter(filename)
        Dim cubFileObj = New CubFile
        Dim i = 1
        'Solution: Even if file isn't existed yet in DB, but Referfilename of file may be duplicated with other in case multiple files have same filename
        Do
            ' The counter starts at 1, so the result always has a number, even when the plain name
            ' is free. Replace puts the counter before every dot: "report.pdf" gives
            ' "report1.pdf", then "report2.pdf" if that is taken, "a.b.pdf" gives "a1.b1.pdf", and
            ' "readme" gives "readme1".
            uniqueReferFilename = If(validFilename.Contains("."), validFilename.Replace(".", i & "."), validFilename & i)
            i += 1
        Loop While (cubFileObj.IsExistedReferFile(templatepath, uniqueReferFilename))
        Return uniqueReferFilename
    End Function

    ''' <summary>
    ''' Get or create Id in DocumentStore. 
    ''' </summary>
    ''' <param name="fileName">Upload file name</param>
    ''' <returns>Id in DocumentStore</returns>
    Private Function GetFk_Document_id(ByVal fileName As String) As Integer
        Dim fkDocumentId As Integer = 0
        ' For stores other than the database, the result is 0. Otherwise the DocumentStore entry
        ' is looked up by template path and file name, and its ID is returned.
        If File.FileStore = FileStoreStatus.Database Then
            Dim dbFile = New DBFile
            dbFile.Path = File.Properties("templatepath").Value
            dbFile.Filename = fileName
            dbFile.Search()
            fkDocumentId = dbFile.ID
        End If

        Return fkDocumentId
    End Function

    Private Sub UpdateFavoritesRemarks()
        Try
            Dim parent_id As Integer = 0
            ' Runs only when the "parent_id" query value is an integer and the parent object is an
            ' EventList.
            If Integer.TryParse(Request.QueryString("parent_id"), parent_id) Then
                Dim parent_obj As Obj = New Obj(parent_id)
                If Not parent_obj Is Nothing AndAlso parent_obj.ClassId = ClassName.EventList Then
                    ' Update new Event ID column for Event objects
                    EventFavoritesRemarks.UpdateEventObject_Favorites(parent_id)
                    EventFavoritesRemarks.UpdateEventObject_Remarks(parent_id)
                End If
            End If
        Catch ex As Exception
            ' Errors are only traced, so a failed favorites or remarks update does not stop the
            ' page.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

    Private Sub LoadImportButton()
        ' The comparison ignores case, so "True" and "TRUE" also show the button, and any other
        ' value hides it.
        Dim fileImportButton As String = Utility.GetSettingValue("FileImportButton").ToLower()
        If fileImportButton = "true" Then
            btnImportFiles.Visible = True
        Else
            btnImportFiles.Visible = False
        End If
    End Sub

#End Region

#Region "Methods need to update"

    ''' <summary>
    ''' Recounts usage for the previously attached file after Insert_CubFile has linked the new one
    ''' to the file object.
    ''' </summary>
    Private Sub UpdateUsageCountForOldFile(ByVal oldFilename As String)
        Dim cubFile As New CubFile()
        cubFile.LoadByFilePath(File.Properties("templatepath").Value, oldFilename, File.FileStore)
        cubFile.UpdateUsageCount()
    End Sub

#End Region

#Region "Method for PDF"
    Private Sub SavePDFProperties()
        ' UsePDFBrowser is written as "true" or "false" only when the PDFBrowser setting is on.
        ' The download and print flags below are always written, as "1" when checked and empty
        ' when not.
        If UtilCommon.IsSettingTrue("PDFBrowser") Then
            If cbkPDFBrowser.Checked Then
                File.Properties("UsePDFBrowser").Value = "true"
            Else
                File.Properties("UsePDFBrowser").Value = "false"
            End If
            ContentPropertiesUtility.UpdatePublishDocumentUsePdfBrowser(File)
        End If

        File.Properties("PDFAllowDownload").Value = CStr(IIf(cbkPDFDownload.Checked, "1", ""))
        File.Properties("PDFAllowPrint").Value = CStr(IIf(cbkPDFPrint.Checked, "1", ""))
    End Sub

    Private Function IsPdfFile() As Boolean
        ' The match is a case-insensitive substring, so any file type value containing "pdf"
        ' counts. With no file object, it returns False.
        Return (Not File Is Nothing) AndAlso (File.Properties("filetype").Value.IndexOf("pdf", StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

    Private Sub ShowHidePdfCheckboxes()
        ' All three items are hidden first, so they stay hidden unless the checks below show them.
        liPDFbrowser.Visible = False
        liPDFPrint.Visible = False
        liPDFdownload.Visible = False
        If UtilCommon.IsSettingTrue("PDFBrowser") AndAlso IsPdfFile() Then
            liPDFbrowser.Visible = True
            Dim showDownloadAndPrintCheckboxes As Boolean = False
            ' Both "1" and "true" are accepted because values may be stored either way. An
            ' explicit on always shows the extra checkboxes.
            If File.Properties("UsePDFBrowser").Value = "1" Or File.Properties("UsePDFBrowser").Value = "true" Then
                showDownloadAndPrintCheckboxes = True
            ElseIf (File.Properties("DefaultPDFBrowser").Value = "1" Or File.Properties("DefaultPDFBrowser").Value = "true") Then
                ' When the site default is on, the checkboxes show unless the file is explicitly
                ' off ("0" or "false"). An empty UsePDFBrowser value therefore follows the
                ' default.
                If (File.Properties("UsePDFBrowser").Value <> "0" And File.Properties("UsePDFBrowser").Value <> "false") Then
                    showDownloadAndPrintCheckboxes = True
                End If
            End If

            If showDownloadAndPrintCheckboxes Then
                ' The settings are read under the keys "PDFDownloadCheckboxVisible" and
                ' "PDFPrintCheckboxVisisble". Only "0" hides these checkboxes, so a missing or
                ' empty setting shows them.
                If Utility.GetSettingValue("PDFDownloadCheckboxVisible") <> "0" Then
                    liPDFdownload.Visible = True
                    cbkPDFDownload.Checked = File.Properties("PDFAllowDownload").Value = "1"
                End If

                If Utility.GetSettingValue("PDFPrintCheckboxVisisble") <> "0" Then
                    liPDFPrint.Visible = True
                    cbkPDFPrint.Checked = File.Properties("PDFAllowPrint").Value = "1"
                End If
            End If
        End If
    End Sub

    Private Sub DefaultCheckedPdfCheckboxes()
        ' Uses the same three-way test as ShowHidePdfCheckboxes. When the default is on but the
        ' file is explicitly off, cbkPDFBrowser keeps whatever state it already had.
        If UtilCommon.IsSettingTrue("PDFBrowser") AndAlso IsPdfFile() Then
            If File.Properties("UsePDFBrowser").Value = "1" Or File.Properties("UsePDFBrowser").Value = "true" Then
                cbkPDFBrowser.Checked = True
            ElseIf (File.Properties("DefaultPDFBrowser").Value = "1" Or File.Properties("DefaultPDFBrowser").Value = "true") Then
                If (File.Properties("UsePDFBrowser").Value <> "0" And File.Properties("UsePDFBrowser").Value <> "false") Then
                    cbkPDFBrowser.Checked = True
                End If
            Else
                cbkPDFBrowser.Checked = False
            End If

            ' Only "1" counts as allowed, matching what SavePDFProperties writes.
            cbkPDFDownload.Checked = File.Properties("PDFAllowDownload").Value = "1"
            cbkPDFPrint.Checked = File.Properties("PDFAllowPrint").Value = "1"
        End If
    End Sub

    Protected Sub cbkPDFBrowser_OnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' When the browser option is turned on, the download and print checkboxes are restored
        ' from the stored properties, not from their last state on the page.
        If cbkPDFBrowser.Checked Then
            If Utility.GetSettingValue("PDFDownloadCheckboxVisible") <> "0" Then
                liPDFdownload.Visible = True
                cbkPDFDownload.Checked = File.Properties("PDFAllowDownload").Value = "1"
            End If

            If Utility.GetSettingValue("PDFPrintCheckboxVisisble") <> "0" Then
                liPDFPrint.Visible = True
                cbkPDFPrint.Checked = File.Properties("PDFAllowPrint").Value = "1"
            End If
        Else
            liPDFdownload.Visible = False
            liPDFPrint.Visible = False
        End If
        ' The update panel is refreshed explicitly so that the partial postback shows the changed
        ' visibility.
        updChooseView.Update()
    End Sub
#End Region

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Registered on every render, including partial postbacks, so the client-side loading icon
        ' is hidden once each response arrives.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "HideLoadingIcon", "showHideLoadingIcon(false);", True)
    End Sub

End Class
