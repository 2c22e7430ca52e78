' Lists the entries of one blog, with filters, sorting, "display more" paging, and copying of a
' blog page into a new entry. Page_Load puts the obj_id and Lang query values into hidden fields
' and sets the captions; only the first non-postback request resets the search state, fills the
' dropdowns and binds the list. Paging, sort column and sort direction live in hidden fields
' between postbacks. BindingRepeater reads them together with the filter inputs, calls the stored
' procedure through LoadBlogData, and saves the result in ViewState so that "display more" can
' append the next page. The lazily loaded BlogObj supplies the library id and folder id used for
' lookups, row links and copying.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports Renmenex.Labelling
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web.UI.HtmlControls
Imports Renmenex.ContentUpdate.UI.EditorControls

Public Class BlogOverview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' UI language id as text; it stays "0" when reading the identity throws.
    ''' </summary>
    Public MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

    ''' <summary>
    ''' Backing field for BlogObj, so the blog object is loaded at most once per request.
    ''' </summary>
    Private mBlogObj As Obj

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MaskLanguage = "0"
        ' Every exception is swallowed here. If the identity read throws, the query string is not
        ' read, and the hidden fields keep whatever values were posted.
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
            If Request.QueryString("obj_id") IsNot Nothing Then
                hfObjBlogId.Value = Request.QueryString("obj_id").ToString
            End If

            If Request.QueryString("Lang") IsNot Nothing Then
                hfLanguageId.Value = Request.QueryString("Lang").ToString
            End If

        Catch : End Try

        ' This runs on every request because CULabelling is not persisted, and it must run before
        ' Labelling, LoadLookup and the repeater events, which all use it.
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        Labelling()

        ' The field is "1" only on the initial non-postback request and "0" on every postback.
        hfIsFirstPageLoad.Value = "0"

        ' InitValueSearch sets the paging state and LoadLookup fills ddlIsPublished; both must run
        ' before BindingRepeater, which reads those values.
        If Page.IsPostBack = False Then
            hfIsFirstPageLoad.Value = "1"
            InitValueSearch()
            LoadLookup()
            BindingRepeater()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing while hfObjBlogId is not an integer. A language that does not parse becomes
    ''' 0. Once the object is loaded, later changes to the hidden fields in the same request do not
    ''' reload it.
    ''' </summary>
    Private ReadOnly Property BlogObj As Obj
        Get
            Dim langId As Integer = 0
            Integer.TryParse(hfLanguageId.Value, langId)
            Dim objId As Integer
            If Integer.TryParse(hfObjBlogId.Value, objId) Then
                If mBlogObj Is Nothing Then
                    mBlogObj = New Obj()
                    mBlogObj.LanguageCode = langId
                    mBlogObj.Load(objId)
                End If
            End If
            Return mBlogObj
        End Get
    End Property

    ''' <summary>
    ''' Sets the fixed captions and input placeholders from label keys in the current UI language.
    ''' </summary>
    Private Sub Labelling()
        lblBlogOverview.Text = CULabelling.getString("BlogOverview")
        spanAddNewBlog.InnerText = CULabelling.getString("AddNewBlogBtn")
        lblTotalText.Text = CULabelling.getString("TotalEntry")
        lblFoundText.Text = CULabelling.getString("Found")
        lblFilter.InnerText = CULabelling.getString("lblFilter")
        lblExcuteFilterButton.InnerText = CULabelling.getString("lblExcuteFilterButton")
        lblResetFilterButton.InnerText = CULabelling.getString("lblResetFilterButton")
        myModalLabel.InnerText = CULabelling.getString("CopyBlogEntry")
        lblCaption.InnerText = CULabelling.getString("CaptionLabel")
        lblBlogPage.InnerText = CULabelling.getString("BlogPage")
        btnCopy.Text = CULabelling.getString("AddNewBlogEntry")
        txtDateFromFilter.Attributes.Add("placeholder", CULabelling.getString("FromLabel"))
        txtDateToFilter.Attributes.Add("placeholder", CULabelling.getString("ToLabel"))
        txtTitleFilter.Attributes.Add("placeholder", CULabelling.getString("TitleLabel"))
        txtAuthorFilter.Attributes.Add("placeholder", CULabelling.getString("AuthorLabel"))
        txtThemeFilter.Attributes.Add("placeholder", CULabelling.getString("ThemeLabel"))
        txtTagFilter.Attributes.Add("placeholder", CULabelling.getString("TagLabel"))
        txtLanguageFilter.Attributes.Add("placeholder", CULabelling.getString("LanguageLabel"))
    End Sub


    ''' <summary>
    ''' The published filter gets three options: an empty value meaning "any", "0" and "1".
    ''' BindingRepeater maps these to Nothing, False and True.
    ''' </summary>
    Private Sub LoadLookup()
        ddlIsPublished.Items.Add(New ListItem(CULabelling.getString("lblIsGuestHeader"), ""))
        ddlIsPublished.Items.Add(New ListItem(CULabelling.getString("NoLabel"), "0"))
        ddlIsPublished.Items.Add(New ListItem(CULabelling.getString("YesLabel"), "1"))

        'Load Blog Page

        Dim blogPageLibraryId As Integer = GetBlogPageLibraryId()

        ' The library id is 0 when there is no blog object or its property is not numeric.
        Dim objLibrary As New Obj(blogPageLibraryId)
        Dim objectsPages As New Objects()
        objectsPages = objLibrary.GetChildObjects(CUClass.BlogPage)

        ' Each option value is the page object id as text, which btnCopy_Click converts back with
        ' CInt.
        For Each pageObj As Obj In objectsPages
            ddlBlogPage.Items.Add(New ListItem(pageObj.Caption, CStr(pageObj.Id)))
        Next


    End Sub
    'LoadLookup

    Private Sub BindingRepeater(Optional ByVal isShowMore As Boolean? = Nothing)
        ' LoadBlogData fills this ByRef from the @Total output parameter; it stays 0 if the load
        ' fails.
        Dim total As Integer = 0
        Dim isPublished As Nullable(Of Boolean)
        ' The first, empty option falls to Case Else, so no published filter is applied.
        Select Case ddlIsPublished.SelectedValue
            Case "1"
                isPublished = True
            Case "0"
                isPublished = False
            Case Else
                isPublished = Nothing
        End Select

        ' Blank inputs leave each filter as Nothing, so the stored procedure receives no value for
        ' that criterion.
        Dim blogDateTimeFrom As Nullable(Of DateTime) = Nothing
        If Not String.IsNullOrEmpty(txtDateFromFilter.Value) Then
            blogDateTimeFrom = ParseDatePicker(txtDateFromFilter.Value)
        End If
        Dim blogDateTimeTo As Nullable(Of DateTime) = Nothing
        If Not String.IsNullOrEmpty(txtDateToFilter.Value) Then
            blogDateTimeTo = ParseDatePicker(txtDateToFilter.Value)
        End If

        Dim blogTitle As String = Nothing
        If Not String.IsNullOrEmpty(txtTitleFilter.Value) Then
            blogTitle = txtTitleFilter.Value
        End If

        Dim author As String = Nothing
        If Not String.IsNullOrEmpty(txtAuthorFilter.Value) Then
            author = txtAuthorFilter.Value
        End If

        Dim blogTheme As String = Nothing
        If Not String.IsNullOrEmpty(txtThemeFilter.Value) Then
            blogTheme = txtThemeFilter.Value
        End If

        Dim tag As String = Nothing
        If Not String.IsNullOrEmpty(txtTagFilter.Value) Then
            tag = txtTagFilter.Value
        End If

        Dim language As String = Nothing
        If Not String.IsNullOrEmpty(txtLanguageFilter.Value) Then
            language = txtLanguageFilter.Value
        End If

        ' Any value other than "0" gives True for @IsAscending. The default "0" from
        ' InitValueSearch therefore sends IsAscending = False.
        Dim sortDirection As Object = Not hfSortDirection.Value.Equals("0")

        ' A value that fails to parse leaves the variable at 0.
        Dim ObjBlogId As Integer
        Integer.TryParse(hfObjBlogId.Value, ObjBlogId)

        Dim language_id As Integer
        Integer.TryParse(hfLanguageId.Value, language_id)

        Dim pageIndex As Integer
        Integer.TryParse(hfPageIndex.Value, pageIndex)

        Dim pageSize As Integer
        Integer.TryParse(hfPageSize.Value, pageSize)

        Dim sortField As Integer
        Integer.TryParse(hfSortField.Value, sortField)

        Dim dt As DataTable = LoadBlogData(ObjBlogId, language_id, pageIndex, pageSize, sortField, CBool(sortDirection), total, isPublished, blogDateTimeFrom, blogDateTimeTo, blogTitle, author, blogTheme, tag, language)
        ' LoadBlogData returns Nothing after an exception; an empty table makes the list empty and
        ' the found count "0".
        If dt Is Nothing Then dt = New DataTable()

        ' For "display more", the new page's rows are merged into the table already shown, so the
        ' repeater shows every page loaded so far. Example: pages 1 and 2 of 20 rows each give 40
        ' rows.
        If isShowMore = True Then
            Dim dtViewstate As DataTable = CType(ViewState("CurrentTable"), DataTable)
            MergeTable(dt, dtViewstate)
            dt = dtViewstate

        End If

        ' TotalRow, read from the first row, is the filtered count, and ShowBtnPaging reads it
        ' back from lblTotalFound. lblTotalEntries changes only when rows exist.
        If dt.Rows.Count > 0 Then
            lblTotalEntries.Text = total.ToString()
            lblTotalFound.Text = dt.Rows(0)("TotalRow").ToString()
        Else
            lblTotalFound.Text = "0"
        End If

        RptOverviews.DataSource = dt
        RptOverviews.DataBind()

        ' Saved so the next btnDisplayMore_Click can append to it.
        ViewState("CurrentTable") = dt

        ' Must run after lblTotalFound is set, because it compares the loaded rows against that
        ' count.
        ShowBtnPaging()
    End Sub

    ''' <summary>
    ''' Adds dt's rows into dtViewstate in place and does nothing when the saved table has no rows.
    ''' The caller then uses dtViewstate as the result.
    ''' </summary>
    Private Sub MergeTable(ByVal dt As DataTable, ByVal dtViewstate As DataTable)
        If dtViewstate Is Nothing Or dtViewstate.Rows.Count <= 0 Then
            Exit Sub
        End If

        dtViewstate.Merge(dt)
    End Sub

    ''' <summary>
    ''' Sends all paging, sort and filter values to udsp_BLOG_GetBlogOverview and returns the rows
    ''' as a DataTable. It returns Nothing on any exception, and total is then left unchanged.
    ''' </summary>
    Public Function LoadBlogData(ByVal objBlogId As Integer, ByVal languageId As Integer, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortField As Integer, ByVal sortDirection As Boolean, ByRef total As Integer,
                                 ByVal isPublished As Nullable(Of Boolean), ByVal blogDateTimeFrom As Nullable(Of DateTime), ByVal blogDateTimeTo As Nullable(Of DateTime), ByVal blogTitle As String, ByVal author As String, ByVal blogTheme As String, ByVal tag As String, ByVal language As String) As DataTable
        Dim conn As SqlConnection = Nothing
        Dim myReader As SqlDataReader = Nothing
        ' The upper bound 14 gives fifteen slots, indexes 0 through 14, one per procedure
        ' parameter.
        Dim arrParams(14) As SqlParameter

        arrParams(0) = New SqlParameter("@ObjBlogId", objBlogId)
        arrParams(1) = New SqlParameter("@LanguageId", languageId)
        arrParams(2) = New SqlParameter("@SortColumn", sortField)
        arrParams(3) = New SqlParameter("@IsAscending", sortDirection)
        arrParams(4) = New SqlParameter("@pageIndex", pageIndex)
        arrParams(5) = New SqlParameter("@pageSize", pageSize)
        ' This is an output parameter; after the call it holds the total that is copied into
        ' total.
        arrParams(6) = New SqlParameter("@Total", SqlDbType.Int)
        arrParams(6).Direction = ParameterDirection.Output
        arrParams(7) = New SqlParameter("@IsPublished", isPublished)
        arrParams(8) = New SqlParameter("@BlogDateTimeFrom", blogDateTimeFrom)
        arrParams(9) = New SqlParameter("@BlogDateTimeTo", blogDateTimeTo)
        arrParams(10) = New SqlParameter("@Title", blogTitle)
        arrParams(11) = New SqlParameter("@Author", author)
        arrParams(12) = New SqlParameter("@Theme", blogTheme)
        arrParams(13) = New SqlParameter("@Tag", tag)
        arrParams(14) = New SqlParameter("@Language", language)

        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim sqlComm As New SqlCommand()

            myReader = SqlHelper.ExecuteReader(conn, CommandType.StoredProcedure, "udsp_BLOG_GetBlogOverview", arrParams)
            Dim dt As New DataTable()
            ' Load reads every row into memory before the reader is closed.
            dt.Load(myReader)

            ' SQL Server output parameter values become available only after the reader is closed,
            ' so this close must come before arrParams(6) is read.
            myReader.Close()
            total = Convert.ToInt32(arrParams(6).Value)

            Return dt
        Catch ex As Exception
            If Not myReader Is Nothing Then myReader.Close()
            Return Nothing
        Finally
            ' Runs on success and on failure, so the connection is disposed on both paths.
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' For the header it sets the captions of the sortable column links. For each data row it adds
    ''' a click handler that opens the entry in the editor.
    ''' </summary>
    Protected Sub RptOverviews_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptOverviews.ItemDataBound
        If (e.Item.ItemType = ListItemType.Header) Then
            Dim lkPHeader As LinkButton = CType(e.Item.FindControl("lkPHeader"), LinkButton)
            lkPHeader.Text = CULabelling.getString("lblIsGuestHeader")

            Dim lkBlogDate As LinkButton = CType(e.Item.FindControl("lkBlogDateHeader"), LinkButton)
            lkBlogDate.Text = CULabelling.getString("lblBlogDateTime")

            Dim lkTitle As LinkButton = CType(e.Item.FindControl("lkTitleHeader"), LinkButton)
            lkTitle.Text = CULabelling.getString("TitleLabel")

            Dim lkAuthor As LinkButton = CType(e.Item.FindControl("lkAuthorHeader"), LinkButton)
            lkAuthor.Text = CULabelling.getString("AuthorLabel")

            Dim lkTheme As LinkButton = CType(e.Item.FindControl("lkThemeHeader"), LinkButton)
            lkTheme.Text = CULabelling.getString("ThemeLabel")

            Dim lkTag As LinkButton = CType(e.Item.FindControl("lkTagHeader"), LinkButton)
            lkTag.Text = CULabelling.getString("TagLabel")

            Dim lkLanguage As LinkButton = CType(e.Item.FindControl("lkLanguageHeader"), LinkButton)
            lkLanguage.Text = CULabelling.getString("LanguageLabel")

        ElseIf (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim row As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim blogId As Integer
            Integer.TryParse(hfObjBlogId.Value, blogId)
            Dim languageId As Integer
            Integer.TryParse(hfLanguageId.Value, languageId)
            ' ObjectBlogPageId is the entry's page object id from the procedure's result set.
            Dim entryId As Integer = Convert.ToInt32(row("ObjectBlogPageId"))
            ' Called for each row, but BlogObj is cached, so the blog object is loaded only once.
            Dim folderId As Integer = GetBlogFolderId()

            Dim rowBlog As System.Web.UI.HtmlControls.HtmlContainerControl = CType(e.Item.FindControl("blogRow"), HtmlContainerControl)
            ' Example: folder 12, entry 345, blog 7 and language 2 give "editBlog(12, 345, 7, 2)".
            rowBlog.Attributes.Add("onclick", String.Format("editBlog({0}, {1}, {2}, {3})", folderId, entryId, blogId, languageId))
        End If
    End Sub

    ''' <summary>
    ''' Returns the localized yes or no label for the flag.
    ''' </summary>
    Public Function ShowIsGuestString(ByVal isGuest As Boolean) As String
        If isGuest Then
            Return CULabelling.getString("YesLabel")
        Else
            Return CULabelling.getString("NoLabel")
        End If
    End Function

    ''' <summary>
    ''' Formats the text as day.month.year and 24-hour time. Empty or Nothing gives an empty string,
    ''' and unparseable text gives DateTime.MinValue in that same format.
    ''' </summary>
    Public Function ParseBlogDateOnList(ByVal blogDateStr As String) As String
        If blogDateStr Is Nothing OrElse blogDateStr = "" Then
            Return String.Empty
        Else
            Dim blogDate As DateTime
            DateTime.TryParse(blogDateStr, blogDate)
            Return blogDate.ToString("dd.MM.yyyy HH:mm")
        End If
    End Function

    ''' <summary>
    ''' Resets to page 1, page size 20 and the default sort, so a new filter never starts on a later
    ''' page.
    ''' </summary>
    Protected Sub lbkExcuteFilter_Click(sender As Object, e As System.EventArgs) Handles lbkExcuteFilter.Click
        InitValueSearch()
        BindingRepeater()
    End Sub

    ''' <summary>
    ''' Clears the paging state and every filter input, then rebinds with no filters.
    ''' </summary>
    Protected Sub lbkResetFilter_Click(sender As Object, e As System.EventArgs) Handles lbkResetFilter.Click
        InitValueSearch()
        RefreshValueSearch()
        BindingRepeater()

    End Sub

    Private Sub RefreshValueSearch()
        ' SelectedIndex -1 clears the selection, so the empty "any" option is what renders
        ' selected.
        ddlIsPublished.SelectedIndex = -1
        txtDateFromFilter.Value = String.Empty
        txtDateToFilter.Value = String.Empty
        txtTitleFilter.Value = String.Empty
        txtAuthorFilter.Value = String.Empty
        txtThemeFilter.Value = String.Empty
        txtTagFilter.Value = String.Empty
        txtLanguageFilter.Value = String.Empty

    End Sub

    ''' <summary>
    ''' Expects day.month.year separated by dots, with the parts passed to DateTime in reverse
    ''' order. Any other number of parts gives DateTime.MinValue, which is still sent as a filter.
    ''' Non-numeric parts or an impossible date also give DateTime.MinValue.
    ''' </summary>
    Private Function ParseDatePicker(ByVal dpValue As String) As DateTime
        Dim splitValues As String() = dpValue.Split(New Char() {"."c})
        Dim result As DateTime = DateTime.MinValue
        Dim year, month, day As Integer
        ' The range checks run first and AndAlso short-circuits, so DaysInMonth is only called
        ' with a valid year and month; otherwise it would throw.
        If (splitValues.Count = 3) AndAlso Integer.TryParse(splitValues(2), year) AndAlso Integer.TryParse(splitValues(1), month) AndAlso Integer.TryParse(splitValues(0), day) _
            AndAlso year >= 1 AndAlso year <= 9999 AndAlso month >= 1 AndAlso month <= 12 AndAlso day >= 1 AndAlso day <= DateTime.DaysInMonth(year, month) Then
            result = New DateTime(year, month, day, 0, 0, 0)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Sets page 1, 20 rows per page, sort column 0 and direction "0".
    ''' </summary>
    Private Sub InitValueSearch()
        hfPageIndex.Value = "1"
        hfPageSize.Value = "20"
        hfSortField.Value = "0"
        hfSortDirection.Value = "0"
    End Sub

    ''' <summary>
    ''' Clicking the current sort column toggles the direction; another column keeps the current
    ''' direction. Example: with field "2" and direction "0", clicking "2" gives "1", and then
    ''' clicking "3" keeps "1". The page size becomes 10 here, unlike the 20 set by InitValueSearch.
    ''' </summary>
    Private Sub Sorting(ByVal newSort As String)
        If (hfSortField.Value.Equals(newSort)) Then
            If (hfSortDirection.Value = "0") Then
                hfSortDirection.Value = "1"
            Else
                hfSortDirection.Value = "0"
            End If
        End If

        hfSortField.Value = newSort
        hfPageIndex.Value = "1"
        hfPageSize.Value = "10"
        BindingRepeater()
    End Sub

    Protected Sub RptOverviews_ItemCommand(source As Object, e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptOverviews.ItemCommand
        ' Only the "sort" command is handled; its argument is the column number sent as
        ' @SortColumn.
        If (e.CommandName.Equals("sort")) Then
            Sorting(e.CommandArgument.ToString())
        End If

    End Sub

    Protected Sub btnDisplayMore_Click(sender As Object, e As System.EventArgs) Handles btnDisplayMore.Click
        ' Convert.ToInt32 throws if the hidden field is not numeric. The page size is unchanged,
        ' so the procedure returns the next slice.
        hfPageIndex.Value = CStr(Convert.ToInt32(hfPageIndex.Value) + 1)
        BindingRepeater(True)
    End Sub

    ''' <summary>
    ''' Shows "display more" while the rows loaded so far are fewer than the filtered total.
    ''' Example: a total of 45 with page size 20 shows the button on page 2 (40 &lt; 45) and hides
    ''' it on page 3 (60 ≥ 45).
    ''' </summary>
    Private Sub ShowBtnPaging()
        Dim total As Integer
        Integer.TryParse(lblTotalFound.Text, total)
        Dim pageIndex As Integer
        Integer.TryParse(hfPageIndex.Value, pageIndex)
        Dim pageSize As Integer
        Integer.TryParse(hfPageSize.Value, pageSize)

        Dim rowCount As Integer = pageIndex * pageSize

        If (rowCount < total) Then
            btnDisplayMore.Visible = True
        Else
            btnDisplayMore.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen blog page into the blog folder, registers the copy as an entry and opens
    ''' it in the page editor.
    ''' </summary>
    Protected Sub btnCopy_Click(sender As Object, e As System.EventArgs) Handles btnCopy.Click
        Dim webId As Integer
        Integer.TryParse(hfObjBlogId.Value, webId)

        Dim pageBlogId As Integer = CInt(ddlBlogPage.SelectedValue)

        Dim blogFolderId As Integer = GetBlogFolderId()
        ' When there is no folder id or no page is selected, nothing is copied and the page simply
        ' re-renders.
        If blogFolderId > 0 AndAlso pageBlogId > 0 Then

            Dim blogPage As New Obj(pageBlogId)
            Dim copyBlogPage As Obj = blogPage.CopyBlogPage(blogFolderId, String.Empty)

            ' Registers the copied page as a blog entry in the current content language.
            BlogUtil.InsertBlogEntry(copyBlogPage.Id, Convert.ToInt32(hfLanguageId.Value))

            ' Opens the page editor on the copy, with the folder as parent, and passes the blog
            ' and language ids through.
            Response.Redirect("page.aspx?parent_id=" & CStr(blogFolderId) & "&page_id=" & CStr(copyBlogPage.Id) & "&reload=2&WebID=" & CStr(webId) & "&Lang=" & hfLanguageId.Value)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no blog object or its BlogPageLibraryId property is not an integer.
    ''' </summary>
    Private Function GetBlogPageLibraryId() As Integer
        Dim result As Integer = 0
        If (BlogObj IsNot Nothing) Then
            Dim prop As String = BlogObj.Properties("BlogPageLibraryId").Value
            Integer.TryParse(prop, result)

        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns 0 when there is no blog object or its BlogFolderId property is not an integer. That
    ''' 0 blocks copying in btnCopy_Click.
    ''' </summary>
    Private Function GetBlogFolderId() As Integer
        Dim result As Integer = 0
        If (BlogObj IsNot Nothing) Then
            Dim prop As String = BlogObj.Properties("BlogFolderId").Value
            Integer.TryParse(prop, result)

        End If

        Return result
    End Function

End Class
