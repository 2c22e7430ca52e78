Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports System.Web
Imports Renmenex.Labelling
Imports Newtonsoft.Json

Partial Public Class ImageDialog
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds a comma-separated "WxH" list from the Width/Height (thumbnail) and L-Width/L-Height
    ''' (large) properties, thumbnail first. For example 120, 80, 640 and 480 give "120x80,640x480",
    ''' and Width "120" with the other three blank gives "120x80"-style output of "120x0". All four
    ''' blank give an empty string.
    ''' </summary>
    Private Function GetSizeHistory() As String
        Dim thumbWidth As String = imageObj.Properties("Width").Value.Trim
        Dim thumbHeight As String = imageObj.Properties("Height").Value.Trim
        Dim largeWidth As String = imageObj.Properties("L-Width").Value.Trim
        Dim largeHeight As String = imageObj.Properties("L-Height").Value.Trim
        Dim sizeHistory As String = String.Empty

        ' Or here means a pair is written when either side is set. The blank side is then written
        ' as "0", so a pair is left out only when both sides are blank.
        If Not String.IsNullOrEmpty(thumbWidth) Or Not String.IsNullOrEmpty(thumbHeight) Then
            If String.IsNullOrEmpty(thumbWidth) Then thumbWidth = "0"
            If String.IsNullOrEmpty(thumbHeight) Then thumbHeight = "0"
            sizeHistory = thumbWidth & "x" & thumbHeight
        End If

        ' The large pair follows the same rule and goes after the thumbnail pair when that pair
        ' exists, so the order in the string is always thumbnail then large.
        If Not String.IsNullOrEmpty(largeWidth) Or Not String.IsNullOrEmpty(largeHeight) Then
            If String.IsNullOrEmpty(largeWidth) Then largeWidth = "0"
            If String.IsNullOrEmpty(largeHeight) Then largeHeight = "0"
            If Not String.IsNullOrEmpty(sizeHistory) Then
                sizeHistory = sizeHistory & "," & largeWidth & "x" & largeHeight
            Else
                sizeHistory = largeWidth & "x" & largeHeight
            End If

        End If

        Return sizeHistory
    End Function

    ''' <summary>
    ''' Creates or refreshes the CubImage record for an uploaded file in the current template path.
    ''' A new record gets every column filled in. An existing one gets only its size, flags, user
    ''' and a size history rebuilt from the current properties, which replaces the stored history
    ''' rather than merging with it.
    ''' </summary>
    Private Sub Insert_CubImage(ByVal fileName As String, ByVal referFilename As String, ByVal fileType As String, ByVal fileSize As Decimal)
        Dim CubImage As New CubImage
        Dim tempPath As String = imageObj.Properties("Templatepath").Value
        ' A refer file name with non-ASCII characters is matched through the refer-path lookup;
        ' any other name is matched on the stored file name.
        If UtilCommon.HaveNonASCIIChar(referFilename) Then
            CubImage.LoadByReferFilePath(tempPath, fileName)
        Else
            CubImage.LoadByFilePath(tempPath, fileName)
        End If
        Dim sizeHistory As String = GetSizeHistory()
        ' Other methods in this class also treat an ImageID of zero or less as "no record found".
        If CubImage.ImageID <= 0 Then
            CubImage.Path = imageObj.Properties("path").Value
            CubImage.TemplatePath = tempPath
            CubImage.FileName = fileName
            CubImage.ReferFileName = referFilename
            CubImage.FileSize = fileSize
            CubImage.FileType = fileType
            ' Every record also carries the fixed 90x70 size and the tooltip size. For example
            ' "120x80" becomes "120x80,90x70", and with a 200x150 tooltip it becomes
            ' "120x80,90x70,200x150". Sizes already in the list are not added again.
            sizeHistory = AddSizeHistory(sizeHistory, 90, 70)
            sizeHistory = AddSizeHistory(sizeHistory, TooltipImageWidth, TooltipImageHeight)
            CubImage.SizeHistory = sizeHistory
            CubImage.Disabled = False
            CubImage.Inused = True
            CubImage.Hide = False
            CubImage.LastUser = Utility.UserID(Request)
            ' Modified is copied from Created so a new record starts with both timestamps equal.
            CubImage.Created = DateTime.Now
            CubImage.Modified = CubImage.Created
            CubImage.Insert()
        Else
            ' On update, Created, Modified, paths and file type are left as loaded. Only the file
            ' size, size history and status flags change.
            CubImage.FileSize = fileSize
            sizeHistory = AddSizeHistory(sizeHistory, 90, 70)
            sizeHistory = AddSizeHistory(sizeHistory, TooltipImageWidth, TooltipImageHeight)
            CubImage.SizeHistory = sizeHistory
            CubImage.Disabled = False
            CubImage.Inused = True
            CubImage.Hide = False
            CubImage.LastUser = Utility.UserID(Request)
            CubImage.Update()

        End If

    End Sub
    ''' <summary>
    ''' Appends "width x height" to a comma list when at least one dimension is positive and that
    ''' text is not already in the list. For example ("", 90, 70) gives "90x70", ("120x80", 90, 70)
    ''' gives "120x80,90x70", and ("120x80", 0, 0) gives "120x80" unchanged.
    ''' </summary>
    Private Function AddSizeHistory(ByVal sizes As String, ByVal width As Integer, ByVal height As Integer) As String
        Dim newSize As String = String.Empty
        If width > 0 Or height > 0 Then
            Dim thumbSize As String = CStr(width) & "x" & CStr(height)
            ' The presence test is a substring search, so "90x70" also counts as present inside a
            ' longer entry such as "190x70".
            If sizes.IndexOf(thumbSize) < 0 Then
                newSize = thumbSize
            End If
        End If
        ' Returning early keeps the list untouched for a 0x0 pair or for a pair it already holds.
        If String.IsNullOrEmpty(newSize) Then Return sizes
        ' When the list was empty, newSize alone is the result, with no leading comma.
        If Not String.IsNullOrEmpty(sizes) AndAlso sizes.IndexOf(newSize) < 0 Then
            newSize = sizes & "," & newSize
        End If
        Return newSize
    End Function

    ''' <summary>
    ''' Sets the in-use flag of an existing record from the template check. No record is created
    ''' when none is found.
    ''' </summary>
    Private Sub UpdateStatus_CubImage(ByVal fileName As String)

        Dim tempPath As String = imageObj.Properties("Templatepath").Value
        ' CheckStatus is evaluated before the record is loaded, and its result decides both flags
        ' below.
        Dim result As Status = imageObj.CheckStatus(tempPath, fileName)

        Dim CubImage As New CubImage

        CubImage.LoadByFilePath(tempPath, fileName)
        If CubImage.ImageID > 0 Then

            ' Status.None marks the image unused and clears Disabled. Any other status marks it in
            ' use and leaves Disabled as stored.
            If result = Status.None Then
                CubImage.Inused = False
                CubImage.Disabled = False
            Else
                CubImage.Inused = True
            End If


            ' Whatever the status, a record touched here becomes visible again.
            CubImage.Hide = False
            CubImage.LastUser = Utility.UserID(Request)
            CubImage.Update()

        End If
    End Sub

    Private Sub HideCubImage(ByVal fileName As String)
        Dim tempPath As String = imageObj.Properties("Templatepath").Value
        Dim CubImage As New CubImage
        CubImage.LoadByFilePath(tempPath, fileName)
        ' Only an existing record is changed. A file with no record is ignored rather than
        ' inserted as hidden.
        If CubImage.ImageID > 0 Then
            'Hidden hinh file
            'update information ve hinh
            'Khong cho phep search trong phan search content (tag)
            CubImage.Inused = False
            CubImage.Disabled = False
            CubImage.Hide = True
            CubImage.LastUser = Utility.UserID(Request)
            CubImage.Update()

        End If
    End Sub


    ''' <summary>
    ''' Marks an existing record as in use and visible, then merges the current thumbnail and large
    ''' sizes into the history it already has.
    ''' </summary>
    Private Sub SetInuseCubImage(ByVal fileName As String)
        Dim tempPath As String = imageObj.Properties("Templatepath").Value
        Dim CubImage As New CubImage

        CubImage.LoadByFilePath(tempPath, fileName)
        If CubImage.ImageID > 0 Then
            CubImage.Inused = True
            CubImage.Hide = False
            CubImage.LastUser = Utility.UserID(Request)
            Dim sizeHistory As String = CubImage.SizeHistory
            Dim thumbWidth As Integer = 0
            Dim thumbHeight As Integer = 0
            Dim largeWidth As Integer = 0
            Dim largeHeight As Integer = 0

            ' TryParse leaves 0 for a blank or non-numeric value, so a missing pair becomes 0x0,
            ' which AddSizeHistory then skips.
            Integer.TryParse(imageObj.Properties("Width").Value.Trim, thumbWidth)
            Integer.TryParse(imageObj.Properties("Height").Value.Trim, thumbHeight)
            Integer.TryParse(imageObj.Properties("L-Width").Value.Trim, largeWidth)
            Integer.TryParse(imageObj.Properties("L-Height").Value.Trim, largeHeight)

            ' Unlike Insert_CubImage, this starts from the stored SizeHistory, so earlier sizes
            ' are kept and only new ones are appended.
            sizeHistory = AddSizeHistory(sizeHistory, thumbWidth, thumbHeight)
            sizeHistory = AddSizeHistory(sizeHistory, largeWidth, largeHeight)

            CubImage.SizeHistory = sizeHistory
            CubImage.Update()
        End If
    End Sub

    ''' <summary>
    ''' Asks imageObj to produce a copy of the file at the thumbnail size and another at the large
    ''' size.
    ''' </summary>
    Private Sub CreateCopiesImage(ByVal fileName As String)
        Dim thumbWidth As Integer = 0
        Dim thumbHeight As Integer = 0
        Dim largeWidth As Integer = 0
        Dim largeHeight As Integer = 0

        Integer.TryParse(imageObj.Properties("Width").Value.Trim, thumbWidth)
        Integer.TryParse(imageObj.Properties("Height").Value.Trim, thumbHeight)
        Integer.TryParse(imageObj.Properties("L-Width").Value.Trim, largeWidth)
        Integer.TryParse(imageObj.Properties("L-Height").Value.Trim, largeHeight)

        ' Since TryParse yields 0 for blank values, these tests hold unless a negative number was
        ' entered. Both ProcessImage calls therefore normally run, even with 0 x 0.
        If thumbWidth >= 0 Or thumbHeight >= 0 Then
            imageObj.ProcessImage(fileName, thumbWidth, thumbHeight)
        End If

        If largeWidth >= 0 Or largeHeight >= 0 Then
            imageObj.ProcessImage(fileName, largeWidth, largeHeight)
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when a record already exists for this file, after updating its refer name,
    ''' size, flags and Modified time. Returns False and writes nothing when there is no record.
    ''' </summary>
    Private Function Override_CubImage(ByVal fileName As String, ByVal referFilename As String, ByVal fileSize As Decimal) As Boolean
        Dim result As Boolean = False
        Dim tempPath As String = imageObj.Properties("Templatepath").Value

        Dim CubImage As New CubImage


        CubImage.LoadByFilePath(tempPath, fileName)

        ' SizeHistory and Disabled are left as stored when an existing file is overwritten.
        If CubImage.ImageID > 0 Then
            result = True
            'already exists

            CubImage.ReferFileName = referFilename
            CubImage.FileSize = fileSize

            CubImage.Inused = True
            CubImage.Hide = False
            CubImage.LastUser = Utility.UserID(Request)
            CubImage.Modified = DateTime.Now
            CubImage.Update()
        End If
        Return result
    End Function

#Region "Binding Search"
    ''' <summary>
    ''' Fills a drop-down with the active categories from GetActiveMajors, below a placeholder whose
    ''' value is "-1".
    ''' </summary>
    Private Sub BindCategoryToSearch(ByVal drp As System.Web.UI.WebControls.DropDownList)

        ' Get all categories from db
        Dim cubmanager As New CubImageCategory()
        Dim table = cubmanager.GetActiveMajors()

        drp.Items.Clear()
        ' AppendDataBoundItems keeps the placeholder added next at the top when DataBind appends
        ' the data rows. Clearing first stops repeated calls from stacking duplicates.
        drp.AppendDataBoundItems = True
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("  --" & CULabelling.getString("ImageCagegoriesLabel") & "-- ", "-1"))

        drp.DataSource = table
        drp.DataTextField = "CategoryName"
        drp.DataValueField = "ImageCategoryID"
        drp.DataBind()

    End Sub
    ''' <summary>
    ''' Adds a placeholder with an empty value, then 13 month entries from the current month back
    ''' twelve months. A "from" list carries the first day of each month and a "to" list the last
    ''' day, both as yyyy-MM-dd.
    ''' </summary>
    Private Sub BindDateToSearch(ByVal drp As System.Web.UI.WebControls.DropDownList, ByVal label As String, ByVal isFromDate As Boolean)
        Dim numOfMonths As Integer = 0

        Dim dt As DateTime = DateTime.Now

        ' Subtracting Day - 1 days moves to day 1 of the current month. The time of day stays, but
        ' the yyyy-MM-dd format below drops it.
        Dim firstDayOfMonth As DateTime = dt.AddDays(-(DateTime.Now.Day - 1))
        Dim text As String = "--" & CULabelling.getString(label) & "--"
        Dim value As String = ""
        drp.Items.Add(New System.Web.UI.WebControls.ListItem(text, value))

        ' 0 To 12 is inclusive, so the list holds thirteen months, the current one included.
        For numOfMonths = 0 To 12

            text = CULabelling.getString("Month" + firstDayOfMonth.AddMonths(-numOfMonths).Month.ToString() + "Label") & " " + firstDayOfMonth.AddMonths(-numOfMonths).Year.ToString()
            If isFromDate = True Then
                value = firstDayOfMonth.AddMonths(-numOfMonths).ToString("yyyy-MM-dd")
            Else
                ' For month M this takes day 1 of month M+1 and steps back one day, which lands on
                ' the last day of M whether the month has 28, 29, 30 or 31 days.
                value = firstDayOfMonth.AddMonths(-numOfMonths + 1).AddDays(-1).ToString("yyyy-MM-dd")
            End If

            drp.Items.Add(New System.Web.UI.WebControls.ListItem(text, value))
        Next
    End Sub

    ''' <summary>
    ''' Each value is "from-to" in kilobytes for GetSizes to split. 1 MB is written as 1024 and 16
    ''' MB as 16384, so "100 KB - 1 MB" carries "100-1024".
    ''' </summary>
    Private Sub BindSizeToSearch(ByVal drp As System.Web.UI.WebControls.DropDownList)
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("-", ""))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("0-10 KB", "0-10"))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("10-100 KB", "10-100"))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("100 KB - 1 MB", "100-1024"))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("1-16 MB", "1024-16384"))
    End Sub
    Private Sub BindTypeToSearch(ByVal drp As System.Web.UI.WebControls.DropDownList)
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("-", ""))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("JPEG", "JPEG"))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("GIF", "GIF"))
        drp.Items.Add(New System.Web.UI.WebControls.ListItem("PNG", "PNG"))
    End Sub


    ''' <summary>
    ''' Turns the selected size range into two decimals in kilobytes, for example "10-100" into 10
    ''' and 100. With the empty "-" entry selected, both ByRef arguments keep whatever values they
    ''' came in with.
    ''' </summary>
    Private Sub GetSizes(ByVal drp As System.Web.UI.WebControls.DropDownList, ByRef fromSize As Nullable(Of Decimal), ByRef toSize As Nullable(Of Decimal))
        Dim drpValue As String = drp.SelectedValue.Trim
        If Not String.IsNullOrEmpty(drpValue) Then
            Dim arr As String()

            ' The value's first part is the lower bound and its second the upper bound. This
            ' relies on the entries built by BindSizeToSearch, which always hold exactly one "-".
            arr = drpValue.Split("-")
            fromSize = Decimal.Parse(arr(0))
            toSize = Decimal.Parse(arr(1))
        End If
    End Sub

    ''' <summary>
    ''' Fills the search drop-downs of the chosen tab: 0 for the content search panel, 2 for the
    ''' delete view and 3 for the disable view. Any other index does nothing.
    ''' </summary>
    Private Sub BindSearchConditions(ByVal tabIndex As Integer)
        If tabIndex = 0 Then
            pnlCTSearch.Visible = True
            BindCategoryToSearch(TagsDDL)
            ' Categories are rebound on every call. The fixed lists are filled only while empty,
            ' so they are built once and the user's selection in them is not reset.
            If drpCTType.Items.Count <= 0 Then
                BindTypeToSearch(drpCTType)
            End If
            If drpCTSize.Items.Count <= 0 Then
                BindSizeToSearch(drpCTSize)
            End If
            If drpCTDateFrom.Items.Count <= 0 Then
                BindDateToSearch(drpCTDateFrom, "FromLabel", True)
            End If
            If drpCTDateTo.Items.Count <= 0 Then
                BindDateToSearch(drpCTDateTo, "ToLabel", False)
            End If
        ElseIf tabIndex = 2 Then


            BindCategoryToSearch(drpDelCategory)
            If drpDelFileType.Items.Count <= 0 Then
                BindTypeToSearch(drpDelFileType)
            End If
            If drpDelSize.Items.Count <= 0 Then
                BindSizeToSearch(drpDelSize)
            End If
            If drpDelFromDate.Items.Count <= 0 Then
                BindDateToSearch(drpDelFromDate, "FromLabel", True)
            End If
            If drpDelToDate.Items.Count <= 0 Then
                BindDateToSearch(drpDelToDate, "ToLabel", False)
            End If
        ElseIf tabIndex = 3 Then

            BindCategoryToSearch(drpDisCategory)
            If drpDisFileType.Items.Count <= 0 Then
                BindTypeToSearch(drpDisFileType)
            End If
            If drpDisSize.Items.Count <= 0 Then
                BindSizeToSearch(drpDisSize)
            End If
            If drpDisFromDate.Items.Count <= 0 Then
                BindDateToSearch(drpDisFromDate, "FromLabel", True)
            End If
            If drpDisToDate.Items.Count <= 0 Then
                BindDateToSearch(drpDisToDate, "ToLabel", False)
            End If

        End If
    End Sub
#End Region

#Region " Load ImageID"
    ''' <summary>
    ''' Looks up the record for the file currently held in imageObj and returns its ImageID. As a
    ''' side effect it copies the record's refer file name into the ReferFileName member.
    ''' </summary>
    Private Function LoadCubImageID() As Integer
        Dim strPath As String = imageObj.Properties("templatePath").Value
        Dim fileName As String = imageObj.Properties("filename").Value

        Dim CubImage As New CubImage

        CubImage.LoadByFilePath(strPath, fileName)
        ' This runs even when no record matched, so ReferFileName then takes whatever the unloaded
        ' CubImage holds.
        ReferFileName = CubImage.ReferFileName
        Return CubImage.ImageID
    End Function
#End Region

#Region "External Search in Associated content"


    ''' <summary>
    ''' Make the DataTable
    ''' </summary>
    ''' <returns>A DataTable</returns>
    Private Function MakeTable() As DataTable

        ' Column order matters: Filter and the SetValues overloads read and write these by
        ' position, so Document is 0, Date is 1 and Size is 2.
        Dim table As New DataTable
        table.Columns.Add("Document", GetType(String))
        table.Columns.Add("Date", GetType(DateTime))
        table.Columns.Add("Size", GetType(Integer))

        Return table

    End Function
    Private Function MakeTableForDisableImage() As DataTable

        ' Same layout as MakeTable, plus Status at position 3, which Filter reads when isStatus is
        ' True.
        Dim table As New DataTable
        table.Columns.Add("Document", GetType(String))
        table.Columns.Add("Date", GetType(DateTime))
        table.Columns.Add("Size", GetType(Integer))
        table.Columns.Add("Status", GetType(String))
        Return table

    End Function

    ''' <summary>
    ''' Sort data
    ''' </summary>
    ''' <param name="table">A DataTable to sort</param>
    ''' <param name="sortField">The sort field</param>
    ''' <param name="sortDirection">The sort direction</param>
    ''' <returns>An array of DataRows</returns>
    Private Function Sort(ByVal table As DataTable, ByVal sortField As String, ByVal sortDirection As String) As DataRow()

        ' An empty filter selects every row, sorted by an expression such as "Date DESC". The
        ' field name must match a column of the table.
        Dim sortExpression As String = String.Format("{0} {1}", sortField, sortDirection)
        Dim sortedArray() As DataRow = table.Select("", sortExpression)
        Return sortedArray

    End Function

    ''' <summary>
    ''' Filter data by position
    ''' </summary>
    ''' <param name="rows">An array of DataRows to filter</param>
    ''' <param name="first">The first row position</param>
    ''' <param name="last">The last row position</param>
    ''' <param name="isStatus">Whether the rows carry a status column</param>
    ''' <returns>An array of DataRows</returns>
    Private Function Filter(ByVal rows() As DataRow, ByVal first As Integer, ByVal last As Integer, ByVal isStatus As Boolean) As DataRow()
        ' Copies already-sorted rows into a fresh table with a Pos column holding each row's index
        ' in that order. It then keeps only positions from first up to but not including last,
        ' which turns a sorted list into one page.
        Dim newTable As DataTable = Nothing
        If isStatus = True Then
            newTable = MakeTableForDisableImage()
        Else
            newTable = MakeTable()
        End If

        ' Pos is added after the other columns, so it sits at position 3 in the plain layout and
        ' position 4 in the status layout, matching the pos argument of the overloads.
        newTable.Columns.Add("Pos", GetType(Integer))

        Dim document As String = String.Empty
        Dim dt As DateTime
        Dim size As Integer

        Dim statusTxt As String

        For i As Integer = 0 To rows.Length - 1

            document = rows(i).ItemArray(0).ToString
            ' A value that fails to parse becomes DateTime.MinValue or 0, because TryParse resets
            ' its output argument, so nothing carries over from the previous row.
            DateTime.TryParse(rows(i).ItemArray(1).ToString, dt)
            Integer.TryParse(rows(i).ItemArray(2).ToString, size)
            If isStatus = False Then
                SetValues(newTable, document, dt, size, i)
            Else
                statusTxt = rows(i).ItemArray(3).ToString
                SetDisableValues(newTable, document, dt, size, statusTxt, i)
            End If

        Next

        ' For example first = 20 and last = 30 returns the ten rows at positions 20 through 29.
        Dim filterExpression = String.Format("Pos >= '{0}' and Pos < '{1}'", first, last)
        Dim filteredArray() As DataRow = newTable.Select(filterExpression)


        Return filteredArray

    End Function

    ''' <summary>
    ''' Adds one row in the three-column MakeTable layout, with no position.
    ''' </summary>
    Private Sub SetValues(ByVal table As DataTable, ByVal document As String, ByVal dt As DateTime, ByVal size As Integer)

        Dim newRow(2) As Object
        newRow(0) = document
        newRow(1) = dt
        newRow(2) = size
        table.Rows.Add(newRow)

    End Sub
    ''' <summary>
    ''' Adds one row in the MakeTable layout extended with Pos at index 3.
    ''' </summary>
    Private Sub SetValues(ByVal table As DataTable, ByVal document As String, ByVal dt As DateTime, ByVal size As Integer, ByVal pos As Integer)

        Dim newRow(3) As Object
        newRow(0) = document
        newRow(1) = dt
        newRow(2) = size
        newRow(3) = pos
        table.Rows.Add(newRow)

    End Sub
    ''' <summary>
    ''' Adds one row in the MakeTableForDisableImage layout without a position.
    ''' </summary>
    Private Sub SetDisableValues(ByVal table As DataTable, ByVal document As String, ByVal dt As DateTime, ByVal size As Integer, ByVal status As String)

        Dim newRow(3) As Object
        newRow(0) = document
        newRow(1) = dt
        newRow(2) = size
        newRow(3) = status
        table.Rows.Add(newRow)

    End Sub
    ''' <summary>
    ''' Adds one row in the status layout with Pos at index 4.
    ''' </summary>
    Private Sub SetDisableValues(ByVal table As DataTable, ByVal document As String, ByVal dt As DateTime, ByVal size As Integer, ByVal status As String, ByVal pos As Integer)

        Dim newRow(4) As Object
        newRow(0) = document
        newRow(1) = dt
        newRow(2) = size
        newRow(3) = status
        newRow(4) = pos
        table.Rows.Add(newRow)

    End Sub
    ''' <summary>
    ''' Sets a column header link's text and its command argument. Clicking the column that is
    ''' already sorted ascending asks for DESC; any other click asks for ASC.
    ''' </summary>
    Private Sub MakeSortItem(ByVal link As System.Web.UI.WebControls.LinkButton, ByVal pageIndex As Integer, _
                             ByVal sortField As String, ByVal currSortField As String, ByVal currSortDirection As String, _
                              ByVal label As String)
        ' Default
        Dim nextDirection As String = "ASC"
        Dim text As String = CULabelling.getString(label)

        ' The arrow span is added only to the column currently sorted and shows that column's
        ' present direction, not the next one.
        If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            If currSortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                nextDirection = "DESC"
                text = text & "<span sortdir=""down"" id=""asc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            Else
                text = text & "<span sortdir=""up"" id=""desc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            End If
        End If

        link.Text = text
        ' The argument has the form "page|field|direction|list flag". Encoding the last three in
        ' Base64 keeps any "|" out of them, since the Base64 alphabet has no "|", so the handlers
        ' below can split safely on it.
        link.CommandArgument = String.Format("{0}|{1}|{2}|{3}", pageIndex, Utility.Base64Encode(sortField), Utility.Base64Encode(nextDirection), Utility.Base64Encode(CurrentList.ToString))
    End Sub

    'a hyperlink event userd for linkbutton event
    Private Sub RepeaterItemCommand(ByVal link As System.Web.UI.WebControls.LinkButton)
        ' Decodes an argument built by MakeSortItem and rebinds the image list with that page and
        ' sort.
        Dim parms() As String = link.CommandArgument.Split("|")

        Dim pageIndex As Integer = 0
        Dim sortDiection As String = "DESC"
        Dim CurrentList As Boolean = True
        Dim sortField As String = Utility.Base64Decode2(parms(1))

        sortDiection = Utility.Base64Decode2(parms(2))
        Integer.TryParse(parms(0), pageIndex)

        ' This local CurrentList hides the page member of the same name. Boolean.TryParse sets it
        ' to False when the decoded text is not a boolean, so its True starting value does not
        ' survive a failed parse.
        Boolean.TryParse(Utility.Base64Decode2(parms(3)), CurrentList)
        BindImages(PagingControl1._PageSize, pageIndex, sortField, sortDiection, CurrentList)
    End Sub
    ''' <summary>
    ''' Same decoding as RepeaterItemCommand for the delete view. Only the first three parts are
    ''' used and the list flag is ignored.
    ''' </summary>
    Private Sub DeleteViewRepeaterItemCommand(ByVal link As System.Web.UI.WebControls.LinkButton)
        Dim parms() As String = link.CommandArgument.Split("|")

        Dim pageIndex As Integer = 0
        Dim sortDiection As String = "DESC"

        Dim sortField As String = Utility.Base64Decode2(parms(1))

        sortDiection = Utility.Base64Decode2(parms(2))
        Integer.TryParse(parms(0), pageIndex)

        BindDeleteView(pagDelete._PageSize, pageIndex, sortField, sortDiection)
    End Sub
    ''' <summary>
    ''' Same decoding for the disable view, which is rebuilt through InitDisableView.
    ''' </summary>
    Private Sub DisableViewRepeaterItemCommand(ByVal link As System.Web.UI.WebControls.LinkButton)
        Dim parms() As String = link.CommandArgument.Split("|")

        Dim pageIndex As Integer = 0
        Dim sortDiection As String = "DESC"

        Dim sortField As String = Utility.Base64Decode2(parms(1))
        sortDiection = Utility.Base64Decode2(parms(2))

        Integer.TryParse(parms(0), pageIndex)
        InitDisableView(pagDisable._PageSize, pageIndex, sortField, sortDiection)
    End Sub
    ''' <summary>
    ''' Rebinds the image list with the page the pager moved to. The pager's stored sort field and
    ''' direction are kept, so paging does not reset the sort.
    ''' </summary>
    Private Sub Paginator1_onPageIndexChanged(ByVal sender As Object, _
                                              ByVal e As System.EventArgs) _
               Handles PagingControl1.onPageIndexChanged

        Dim pageSize As Integer = PagingControl1._PageSize
        Dim currentPage As Integer = PagingControl1._CurrentPage
        Dim sortField As String = PagingControl1._SortField
        Dim sortDirection As String = PagingControl1._SortDirection
        ' Bind content
        BindImages(pageSize, currentPage, sortField, sortDirection, CurrentList)


    End Sub
    ''' <summary>
    ''' Delete-view counterpart of the pager handler above.
    ''' </summary>
    Private Sub pagDelete_onPageIndexChanged(ByVal sender As Object, _
                                             ByVal e As System.EventArgs) _
            Handles pagDelete.onPageIndexChanged

        Dim pageSize As Integer = pagDelete._PageSize
        Dim currentPage As Integer = pagDelete._CurrentPage
        Dim sortField As String = pagDelete._SortField
        Dim sortDirection As String = pagDelete._SortDirection
        ' Bind content
        BindDeleteView(pageSize, currentPage, sortField, sortDirection)


    End Sub
    Private Sub pagDisable_onPageIndexChanged(ByVal sender As Object, _
                                              ByVal e As System.EventArgs) _
            Handles pagDisable.onPageIndexChanged
        Dim pageSize As Integer = pagDisable._PageSize
        Dim currentPage As Integer = pagDisable._CurrentPage
        Dim sortField As String = pagDisable._SortField
        Dim sortDirection As String = pagDisable._SortDirection
        ' Bind content
        InitDisableView(pageSize, currentPage, sortField, sortDirection)
    End Sub
#End Region

#Region "Check Image"
    ''' <summary>
    ''' Returns False only when the file exists and cannot be opened as an image. A missing file
    ''' returns True. With no declared return type, the Boolean comes back boxed as Object.
    ''' </summary>
    Private Function CheckImage(ByVal fullPath As String)
        Dim result As Boolean = True
        ' Forward slashes become backslashes and one pass collapses each doubled backslash pair.
        ' The result is then switched to the platform separator. For example "a//b" becomes
        ' "a\\b", then "a\b".
        fullPath = fullPath.Replace("/", "\").Replace("\\", "\").Replace("\", IO.Path.DirectorySeparatorChar)

        ' The image is opened and released at once, so the check does not keep the file locked.
        If System.IO.File.Exists(fullPath) Then

            Dim temp As System.Drawing.Image
            Try
                temp = System.Drawing.Image.FromFile(fullPath)
                temp.Dispose()
            Catch e As Exception
                result = False
            End Try
        End If
        Return result
    End Function
#End Region
End Class


''' <summary>
''' A page that streams a resized JPEG of a server file named in the query string.
''' </summary>
Public Class img
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set image content type
        Response.ContentType = "image/jpeg"

        ' The output is 50 x 50 unless the query string gives height or width.
        Dim height As Integer = 50
        Dim width As Integer = 50
        ' A request without a filename parameter fails on ToString below, because QueryString
        ' returns Nothing for a missing key.
        Dim filename As String = ""

        ' Get filename
        filename = Request.QueryString("filename").ToString

        ' Map directory. Note that data is saved without mapping
        filename = Me.Server.MapPath(filename)

        ' Get height and width values
        If Request.QueryString("height") Is Nothing = False Then
            ' Convert.ToInt32 throws on a non-numeric value, so a bad size ends the request with
            ' an error.
            height = Convert.ToInt32(Request.QueryString("height"))
        End If

        If Request.QueryString("width") Is Nothing = False Then
            width = Convert.ToInt32(Request.QueryString("width"))
        End If

        ' The mapped physical path and the size are passed on to CreatImage, which writes straight
        ' to the response.
        CreatImage(filename, width, height)
    End Sub

    ' Create Thumbnail with good quality
    Public Sub CreatImage(ByVal filename As String, ByVal width As Integer, ByVal height As Integer)
        ' Load the whole image
        Dim sourceImage As System.Drawing.Image = System.Drawing.Image.FromFile(filename)

        ' Create bitmap for Thumbnail
        Dim bm As System.Drawing.Image = Nothing
        Dim gr As System.Drawing.Graphics = Nothing
        Try
        ' The bitmap has exactly the requested size. Bitmap rejects a zero or negative width or
        ' height with an exception.
        bm = New System.Drawing.Bitmap(width, height)
        gr = System.Drawing.Graphics.FromImage(bm)

        ' Set quality settings
        gr.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
        gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        gr.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        'Create bound for drawing and drawing
        Dim Bound As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, width, height)
        ' Drawing into the full bound stretches the source to width x height without keeping its
        ' aspect ratio.
        gr.DrawImage(sourceImage, Bound)

        'Save file to stream
        bm.Save(Response.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)

        Finally
        'Release image in cache
        If gr IsNot Nothing Then gr.Dispose()
        ' sourceImage is loaded before the Try, so it is always set by the time Finally runs. The
        ' other two may still be Nothing if the Bitmap or Graphics constructor failed.
        sourceImage.Dispose()
        If bm IsNot Nothing Then bm.Dispose()
        End Try
    End Sub

End Class
