Imports Renmenex.Labelling
Imports Renmenex.ContentUpdate
Imports Renmenex.Utility
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports Renmenex.ContentUpdate.CUBusinessLogic.Entities
Imports System.Text

''' <summary>
''' Page that shows the rows returned by a content list's stored procedure in a sortable, pageable
''' and optionally filterable grid, and imports the checked rows (or, with autoImport=1, the whole
''' list) as entries of that list. Every sort, page or search postback runs the stored procedure
''' again, and view state carries the settings between requests.
''' </summary>
Public Class LoadContentListData
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created in Page_Init with the UI language id; the button captions and the grid header texts
    ''' in BindGrid are looked up through it.
    ''' </summary>
    Public CULabelling As Labelling.Labelling
    Private MaskLanguage As String
    ''' <summary>
    ''' Stays empty unless an import has finished (a script that submits the opener form and closes
    ''' the window) or the data query raised a SqlException (a script plus an error block holding
    ''' the message).
    ''' </summary>
    Public execScript As String = ""
    ''' <summary>
    ''' Filled by GetIndexColumns. Keys run from 1, one past each column ordinal of the cached
    ''' table, so a key is directly the grid cell index of that column; cell 0 comes before the data
    ''' columns.
    ''' </summary>
    Private DictColumnIndexNames As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Set only in Page_Load on a postback, when the header filter texts differ from those stored
    ''' last time; the paging, sorting and search handlers then go back to page 0.
    ''' </summary>
    Private SearchFilterChanged As Boolean = False

    Private Const SHOW_FILTERVALUE As String = "_ShowFilterValue_"
    Private Const LAST_USED_FILTERS As String = "_LastUsedFilters_"
    ''' <summary>
    ''' Rebuilt at the start of every Load from the grid rows restored from view state, before any
    ''' handler rebinds the grid, so btnLoad_Click sees the boxes the user ticked.
    ''' </summary>
    Private checkboxes As New List(Of CheckboxWithRowIndex)
    Private searchFilters As New List(Of FilterField)
    ''' <summary>
    ''' Name of the extra column that BindGrid appends to hold each row's position before sorting
    ''' and filtering; it must not match any column the stored procedure returns.
    ''' </summary>
    Public ReadOnly INDEX_FOR_IMPORT As String = "IndexForImport_ThisShouldNeverBeUsedInSQL"
    ''' <summary>
    ''' Column of the cached table whose value btnLoad_Click writes into the Link field of each new
    ''' entry.
    ''' </summary>
    Public ReadOnly OBJID_COLUMN_NAME As String = "fk_UNDA_Data_Obj_id"
    Private ReadOnly str_TableWithUnmodifiedValues = "TableWithUnmodifiedValues"

    ''' <summary>
    ''' Copy of the bound table kept in view state, so btnLoad_Click can read raw values, including
    ''' DBNull, by the original row position after the grid has been sorted, filtered or paged.
    ''' </summary>
    Public Property TableWithUnmodifiedValues() As DataTable
        Get
            Return DirectCast(ViewState(Me.str_TableWithUnmodifiedValues), DataTable)
        End Get
        Set(ByVal value As DataTable)
            'Because there seems to be a problem with the order of the diffgram columns, reorder it here
            Dim clonedTable As DataTable = value.Clone()
            For Each row As DataRow In value.Rows
                clonedTable.ImportRow(row)
            Next
            ViewState(Me.str_TableWithUnmodifiedValues) = clonedTable
        End Set
    End Property

    Public Property ListWithUnmodifiedRowValues() As List(Of DataRowView)
        Get
            ' On first read an empty list is stored, so the getter never returns Nothing.
            If ViewState("ArrayWithUnmodifiedRowValues") Is Nothing Then
                ViewState("ArrayWithUnmodifiedRowValues") = New List(Of System.Data.DataRowView)
            End If
            Return DirectCast(ViewState("ArrayWithUnmodifiedRowValues"), List(Of DataRowView))
        End Get
        Set(ByVal value As List(Of DataRowView))
            ViewState("ArrayWithUnmodifiedRowValues") = value
        End Set
    End Property

    ''' <summary>
    ''' Ordinal of the INDEX_FOR_IMPORT column, set by BindGrid; it reads 0 until a bind has run.
    ''' </summary>
    Public Property IndexOfIndexColumn() As Integer
        Get
            If ViewState("IndexOfIndexColumn") Is Nothing Then
                ViewState("IndexOfIndexColumn") = 0
            End If
            Return CInt(ViewState("IndexOfIndexColumn"))
        End Get
        Set(ByVal value As Integer)
            ViewState("IndexOfIndexColumn") = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the column name and direction together, such as "Title DESC ", and BindGrid assigns it
    ''' as-is to DefaultView.Sort; it is Nothing until the first sort, which leaves the rows in
    ''' storage order.
    ''' </summary>
    Private Property CurrentSortExpression() As String
        Get
            Return CStr(ViewState("_CurrentSortExpression_"))
        End Get
        Set(ByVal value As String)
            ViewState("_CurrentSortExpression_") = value
        End Set
    End Property

    ''' <summary>
    ''' Kept padded as " ASC " or " DESC "; Sort_Click trims it before comparing. It is first set on
    ''' the initial request that carries cuListId.
    ''' </summary>
    Private Property CurrentSortDirection() As String
        Get
            Return CStr(ViewState("_CurrentSortDirection_"))
        End Get
        Set(ByVal value As String)
            ViewState("_CurrentSortDirection_") = value
        End Set
    End Property

    Private Property CUListId() As Integer
        Get
            Dim res As Integer = 0
            ' The stored value is parsed back to an integer; when nothing is stored, res stays 0.
            Integer.TryParse(ViewState("_CUListId_"), res)
            Return res
        End Get
        Set(ByVal value As Integer)
            ViewState("_CUListId_") = value
        End Set
    End Property

    Private Property LanguageId() As Integer
        Get
            Dim res As Integer = 0
            ' Stays 0 unless the first request carried a numeric langid; LoadData puts this value
            ' into the command text.
            Integer.TryParse(ViewState("LanguageId"), res)
            Return res
        End Get
        Set(ByVal value As Integer)
            ViewState("LanguageId") = value
        End Set
    End Property

    Private Property SPName() As String
        Get
            ' Command text from the list's SelectDataStoreProcedure property, read once on the
            ' first request and reused by every later rebind.
            Return CStr(ViewState("_SPName_"))
        End Get
        Set(ByVal value As String)
            ViewState("_SPName_") = value
        End Set
    End Property


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Read before anything else, while the grid still holds the rows restored from view state
        ' and no handler has rebound it yet.
        GetCheckboxValues()

        If Me.IsPostBack Then
            If ShowFilter Then
                CreateFilters()
                ' On the first postback with filters, the stored list is seeded with the current
                ' filters, so an unchanged first submission is not counted as a change.
                If LastUsedFilters.Count = 0 And Me.searchFilters.Count > 0 Then
                    LastUsedFilters = Me.searchFilters
                End If

                ' Compared by position, index, key and text. Any difference marks a change and
                ' stores the new filters, and the handlers that run later in this request go back
                ' to page 0.
                If Not CheckIfFilterFieldValuesAreIdentical(Me.searchFilters, LastUsedFilters) Then
                    SearchFilterChanged = True
                    LastUsedFilters = searchFilters
                End If
            End If

        Else
            If Request.Params("showFilter") IsNot Nothing Then
                ' Only the exact text "true" turns the filter row on; any other value turns it
                ' off.
                ShowFilter = Request.Params("showFilter").ToString() = "true"
            End If

            Dim langId As Integer = 0
            If Not Request.Params("langid") Is Nothing Then
                ' A missing or non-numeric langid leaves LanguageId at 0.
                Integer.TryParse(Request.Params("langid").ToString(), langId)
                LanguageId = langId
            End If

            Dim listId As Integer = 0
            If Not Request.Params("cuListId") Is Nothing Then
                Integer.TryParse(Request.Params("cuListId").ToString(), listId)
                CUListId = listId
                ' The sort direction starts as ascending only here; after this, only Sort_Click
                ' changes it.
                CurrentSortDirection = " ASC "
            End If

            ' SPName and the first bind depend on this list object; any failure is logged and the
            ' page renders without rows.
            Dim CUSet As Obj = New Obj(CUListId)
            Try
                SPName = CUSet.Properties("SelectDataStoreProcedure").Value
                BindGrid(SPName)
            Catch ex As Exception
                DevLog.Write("LoadContentListData.aspx.vb", "LoadContentListData.aspx.vb", "BindGrid -cuListId=" & CUListId, ex.ToString())
            End Try

        End If

        ' All controls are first made visible. Then a request with autoImport=1 leaves only
        ' btnAutoImport shown and hides the grid, and any other request hides btnAutoImport.
        btnSearch.Visible = ShowFilter
        btnCheckAll.Visible = True
        btnRemoveAll.Visible = True
        btnLoad.Visible = True
        btnSearch.Visible = ShowFilter
        btnAutoImport.Visible = True
        btnRefresh.Visible = True
        grdData.Visible = True

        If Request.Params("autoImport") = 1 Then
            btnCheckAll.Visible = False
            btnRemoveAll.Visible = False
            btnLoad.Visible = False
            btnSearch.Visible = False
            btnRefresh.Visible = False
            grdData.Visible = False
        Else
            btnAutoImport.Visible = False
        End If

    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.[Init]
        ' The label language falls back to "0" when reading the UI language id throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
            MaskLanguage = "0"
        End Try
        ' The labelling object must exist before Labelling() sets the captions.
        CULabelling = New Labelling.Labelling(MaskLanguage)
        Me.Labelling()


        MaskTabbar1.AddTab("Data", "#")

        MaskTabbar1.SelectedTab = 0

        Dim userId As Integer = 0
        userId = Identity.ContactId


    End Sub

    ''' <summary>
    ''' On a postback the grid rows come back from view state before Load, so each row's "chk"
    ''' checkbox carries the posted state. RowIndex is the row's position on the current page, which
    ''' btnLoad_Click uses to find the row again. On the first request the list stays empty.
    ''' </summary>
    Private Sub GetCheckboxValues()
        checkboxes = New List(Of CheckboxWithRowIndex)
        If Page.IsPostBack Then
            Dim chk As CheckBox

            For rowIndex As Integer = 0 To grdData.Rows.Count - 1
                chk = DirectCast(grdData.Rows(rowIndex).FindControl("chk"), CheckBox)
                checkboxes.Add(New CheckboxWithRowIndex() With {.Checkbox = chk, .RowIndex = rowIndex})
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs after the event handlers. A rebind there creates a new header row with empty filter
    ''' boxes, so the typed texts are written back from searchFilters.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If ShowFilter Then
            SetFilterValues()
        End If
    End Sub

    Sub SetFilterValues()
        If ShowFilter Then
            Try
                For Each f As FilterField In searchFilters
                    ' Cell f.Index + 1 is the header cell of that table column, and Controls(2) is
                    ' the filter textbox, the same position CreateFilters reads; failures such as
                    ' a missing header row are only logged.
                    Dim txt As TextBox = DirectCast(grdData.HeaderRow.Cells(f.Index + 1).Controls(2), TextBox)
                    txt.Text = f.SearchText
                Next
            Catch ex As Exception
                DevLog.Write("LoadContentListData", "LoadContentListData.aspx.vb", "SetFilterValues : setting the text in the textobxes failed", ex.ToString())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Defaults to False. The setter also switches the grid's filter column, which gives the header
    ''' cells the controls that CreateFilters and SetFilterValues expect.
    ''' </summary>
    Public Property ShowFilter() As Boolean
        Get
            If ViewState(SHOW_FILTERVALUE) Is Nothing Then
                ViewState(SHOW_FILTERVALUE) = False
            End If

            Return CBool(ViewState(SHOW_FILTERVALUE))
        End Get
        Set(ByVal value As Boolean)
            ViewState(SHOW_FILTERVALUE) = value
            grdData.ShowFilterColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Makes one FilterField for each header cell from 1 on: Key is the link button text,
    ''' SearchText is the textbox text and Index is i - 1, the table column ordinal. For example,
    ''' header cell 3 gives Index 2, which GetRowFilterToSearch turns into table.Columns(2). The
    ''' result also replaces searchFilters.
    ''' </summary>
    Private Function CreateFilters() As List(Of FilterField)
        Dim columnCount As Integer = grdData.HeaderRow.Cells.Count
        Dim lb As LinkButton
        Dim txt As TextBox

        Dim res As New List(Of FilterField)
        For i As Integer = 1 To columnCount - 1
            lb = DirectCast(grdData.HeaderRow.Cells(i).Controls(0), LinkButton)
            txt = DirectCast(grdData.HeaderRow.Cells(i).Controls(2), TextBox)

            Dim f As New FilterField
            f.Key = lb.Text
            f.SearchText = txt.Text
            f.Index = i - 1
            res.Add(f)
        Next

        Me.searchFilters = res
        Return res
    End Function

    Public Property RegisteredFilterBoxes() As List(Of TextBox)
        Get
            ' When nothing is stored, a new empty list is returned without being saved, so items
            ' added to it are lost unless the list is assigned back.
            If ViewState("RegisteredFilterBoxes") Is Nothing Then
                Return New List(Of TextBox)
            Else
                Return DirectCast(ViewState("RegisteredFilterBoxes"), List(Of TextBox))
            End If
        End Get
        Set(ByVal value As List(Of TextBox))
            ViewState("RegisteredFilterBoxes") = value
        End Set
    End Property

    Private Sub Labelling()
        ' The captions come from labelling keys; the two check buttons take Value rather than
        ' Text.
        btnLoad.Text = CULabelling.getString("AddDataToContainerButton")
        btnSearch.Text = CULabelling.getString("SearchButton")
        btnRefresh.Text = CULabelling.getString("RefreshContent")
        btnCheckAll.Value = CULabelling.getString("CheckAllButton")
        btnRemoveAll.Value = CULabelling.getString("ClearCheckAllButton")
        btnAutoImport.Text = CULabelling.getString("AddDataToContainerButton")
    End Sub

    Private Property LastUsedFilters() As List(Of FilterField)
        Get
            ' FilterField is marked Serializable so this list can be kept in view state; on first
            ' read an empty list is stored.
            If ViewState(LAST_USED_FILTERS) Is Nothing Then
                ViewState(LAST_USED_FILTERS) = New List(Of FilterField)
            End If
            Return DirectCast(ViewState(LAST_USED_FILTERS), List(Of FilterField))
        End Get
        Set(ByVal value As List(Of FilterField))
            ViewState(LAST_USED_FILTERS) = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a DataView RowFilter: each non-empty filter text becomes a LIKE clause on that column
    ''' converted to string, and the clauses are joined with AND. For example, "abc" on column 0
    ''' named Name gives " CONVERT( [Name] , System.String ) like 'abc' ". No wildcards are added,
    ''' so plain text matches only the whole value. With no text, it returns "" and no filtering is
    ''' done.
    ''' </summary>
    Private Function GetRowFilterToSearch(ByVal table As DataTable) As String
        Dim rowFilterToSearch As String = ""
        If Not searchFilters Is Nothing And searchFilters.Count > 0 Then
            For Each searchFilter As FilterField In searchFilters

                If Not String.IsNullOrEmpty(searchFilter.SearchText) Then
                    If rowFilterToSearch <> "" Then
                        rowFilterToSearch = rowFilterToSearch & " AND "
                    End If

                    rowFilterToSearch = rowFilterToSearch & " CONVERT( [" & table.Columns(searchFilter.Index).ColumnName & "] , System.String ) like '" & EscapeLikeValue(searchFilter.SearchText.Trim()) & "' "
                End If
            Next
        End If

        Return rowFilterToSearch
    End Function

    ''' <summary>
    ''' Escapes text for a DataView LIKE literal. Brackets are wrapped as [[] and []] so they match
    ''' literally, and single quotes are doubled so the text stays inside the quoted literal. A * is
    ''' kept only as the first or last character; anywhere else it is replaced by a new GUID string.
    ''' For example, "a*b*" becomes "a", then a GUID, then "b*".
    ''' </summary>
    Private Function EscapeLikeValue(ByVal valueToRemoveWildcards As String) As String
        Dim sb As New StringBuilder(100)

        For index As Integer = 0 To valueToRemoveWildcards.Length - 1
            Dim c As Char = valueToRemoveWildcards(index)

            If c.ToString() = "[" Or c.ToString() = "]" Then
                sb.Append("[").Append(c).Append("]")
            ElseIf c.ToString() = "'" Then
                sb.Append("''")
            ElseIf c.ToString() = "*" And index > 0 And index < valueToRemoveWildcards.Length - 1 Then
                sb.Append(Guid.NewGuid().ToString())
            Else
                sb.Append(c)
            End If
        Next

        Return Utility.EditorReplaceUmlaut(sb.ToString(), True)
    End Function

    ''' <summary>
    ''' A grid bound to no rows renders no header, so the filter boxes would vanish. Binding a
    ''' schema clone with one empty, hidden row keeps the header. AllowDBNull is relaxed first so
    ''' the all-empty row can be added. If this fails, the grid is bound to Nothing as a last
    ''' resort.
    ''' </summary>
    Private Sub DoSomeTrickToAlwaysDisplayHeader(ByVal tblData As DataTable)
        Try
            Dim dt As New DataTable
            dt = tblData.Clone()

            For Each c As DataColumn In dt.Columns
                c.AllowDBNull = True
            Next
            dt.Rows.Add(dt.NewRow())

            grdData.DataSource = dt
            grdData.DataBind()

            If grdData.Rows.Count > 0 Then
                grdData.Rows(0).Visible = False
            End If
        Catch ex As Exception
            DevLog.Write("LoadContentListData", _
                "LoadContentListData.aspx.vb", _
                "BindGrid -cuListId=" & CUListId & " : trick to always display header failed", _
                ex.ToString())
            Try
                grdData.DataSource = Nothing
                grdData.DataBind()
            Catch ex1 As Exception
                DevLog.Write("LoadContentListData", _
                "LoadContentListData.aspx.vb", _
                "BindGrid -cuListId=" & CUListId & " : bind to nothing failed too!", _
                ex1.ToString())
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Runs the stored procedure on every call, adds the row index column, applies sort and filter
    ''' through DefaultView, and caches a copy. It then fills missing translations from their master
    ''' columns, binds the grid and finally adjusts the header captions and visibility. A
    ''' SqlException is shown to the user; other exceptions are only logged.
    ''' </summary>
    Private Sub BindGrid(ByVal storedProcedureName As String)
        Dim hasError As Boolean = False
        Dim dtChecked As DataTable = Nothing
        Try
            dtChecked = LoadData(storedProcedureName)

            'Add the index column
            'The name for the index column should not be used in the SQL, this column should never be
            'found in the database
            dtChecked.Columns.Add(INDEX_FOR_IMPORT)
            ' The index column is the last column and holds each row's position before sorting and
            ' filtering; for example, the third row gets 2. btnLoad_Click reads it from grid cell
            ' IndexOfIndexColumn + 1 to find the same row in TableWithUnmodifiedValues.
            IndexOfIndexColumn = dtChecked.Columns.Count - 1
            For i As Integer = 0 To dtChecked.Rows.Count - 1
                dtChecked.Rows(i)(IndexOfIndexColumn) = i
            Next

            dtChecked.DefaultView.Sort = CurrentSortExpression

            If ShowFilter Then
                Try
                    ' An invalid filter expression is logged, and hasError makes the grid show
                    ' only the header rather than unfiltered rows.
                    dtChecked.DefaultView.RowFilter = GetRowFilterToSearch(dtChecked)
                Catch ex As Exception
                    hasError = True
                    DevLog.Write("LoadContentListData", _
                            "LoadContentListData.aspx.vb", _
                            "BindGrid -cuListId=" & CUListId & " : filtering failed", _
                            ex.ToString())
                End Try
            End If

            'save the datatable to the view state
            'in the cached table different values are searched
            Me.TableWithUnmodifiedValues = dtChecked

            ' Each pair holds the ordinal of a translated column and the ordinal of its master
            ' column. Columns are made nullable and writable first so the replacement below can
            ' assign values. The cached copy was taken before this step, so it keeps the original
            ' NULLs.
            Dim columnsToReplaceWithDefaults As New List(Of KeyValuePair(Of Integer, Integer))
            Dim listOfColumns As New List(Of KeyValuePair(Of Integer, String))
            For Each column As DataColumn In dtChecked.Columns
                column.AllowDBNull = True
                column.ReadOnly = False
                listOfColumns.Add(New KeyValuePair(Of Integer, String)(column.Ordinal, column.ColumnName))
            Next

            Dim deliveredLanguage As Integer
            Dim foundIdx As Integer
            For Each item As KeyValuePair(Of Integer, String) In listOfColumns
                ' Only names ending in ")" and containing "(ln=" are parsed; a parsed language of
                ' 0 adds no pair. For example, if column 1 parses to field name Title with
                ' language 2 and column 0 is named Title, the pair (1, 0) is added.
                If item.Value.TrimEnd.EndsWith(")") And item.Value.Contains("(ln=") Then
                    deliveredLanguage = 0
                    Dim fieldname As String = Nothing
                    Utility.ImportData_getNameAndLanguage(item.Value, fieldname, deliveredLanguage)

                    If deliveredLanguage <> 0 Then
                        'Calculate the column with the master language content
                        'and add a pair to the list to do replacement of values
                        foundIdx = listOfColumns.FindIndex(Function(value) value.Value.Trim() = fieldname)

                        If foundIdx >= 0 Then
                            columnsToReplaceWithDefaults.Add(New KeyValuePair(Of Integer, Integer)(item.Key, foundIdx))
                        End If
                    End If
                End If
            Next

            For Each row As DataRow In dtChecked.Rows
                ' Only the bound table is changed, so the grid shows master text where a
                ' translation is NULL.
                ReplaceNULLValuesInOtherLanguages(row, columnsToReplaceWithDefaults)
            Next

            Try
                ' The view is bound only when filtering succeeded and at least one row passes;
                ' otherwise just the header is shown.
                If Not hasError And dtChecked.DefaultView.Count > 0 Then
                    grdData.DataSource = dtChecked.DefaultView
                    grdData.DataBind()

                    hasError = False
                Else
                    'This is necessary because the grid doesn't show the header when 0 rows are bound
                    DoSomeTrickToAlwaysDisplayHeader(dtChecked)
                End If
            Catch ex2 As Exception
                'accessing Count on the dataview might throw an exception
                DevLog.Write("LoadContentListData", _
                    "LoadContentListData.aspx.vb", _
                    "BindGrid -cuListId=" & CUListId & " : Exception on counting bound rows or binding", _
                    ex2.ToString())
                DoSomeTrickToAlwaysDisplayHeader(dtChecked)
            End Try


            'Make sure the languages are showed in the correct order
            Dim tLink As New System.Web.UI.WebControls.LinkButton
            ' Used below: each child object of Objects(1) has its ObjName matched as a prefix of a
            ' header text, and its Caption becomes the header.
            Dim listObj As New Obj(CUListId)
            ' The query-string langid overrides the content language. Since TryParse yields 0 on
            ' failure, a non-numeric langid selects the columns without a language suffix.
            Dim displayLanguageId As Integer = Identity.ContentLanguageId

            If Not Request.QueryString("langid") Is Nothing Then
                Integer.TryParse(Request.QueryString("langid"), displayLanguageId)
            End If

            ' For language 2 this builds "(ln=2)", escaped so the parentheses match literally;
            ' langRegexMatcher matches a suffix for any language.
            Dim languageExpression As String = String.Format("(ln={0})", displayLanguageId)
            Dim languageRegex As New Text.RegularExpressions.Regex(Text.RegularExpressions.Regex.Escape(languageExpression))
            Dim langRegexMatcher As New Text.RegularExpressions.Regex("\(ln=[0-9]+\)")
            Dim languageDisplayed As New List(Of String)
            Dim columnList As New List(Of String)

            columnList = BuildColumnList(CUListId)

            ' First pass over the header. Cells without controls are skipped. The index column and
            ' columns not in the master field list are hidden with the "hide" class. Other headers
            ' get the labelled text for "Content" plus the name without underscores. The first
            ' child object whose ObjName starts that text, ignoring case, supplies the caption,
            ' and the labelled text moves to the tooltip. Language 0 hides headers with any
            ' language suffix; otherwise only headers with the requested suffix stay visible, and
            ' their captions are recorded.
            For Each subCellItem As TableCell In grdData.HeaderRow.Cells
                If subCellItem.Controls.Count = 0 Then
                    Continue For
                End If

                tLink = CType(subCellItem.Controls(0), LinkButton)
                If tLink.Text = INDEX_FOR_IMPORT Or Not columnList.Contains(tLink.Text) Then
                    tLink.CssClass = "hide"
                Else

                    tLink.Text = CULabelling.getString("Content" & tLink.Text.Replace("_", String.Empty))
                    For Each item As Obj In listObj.Objects(1).GetChildObjects
                        'If the content field name where the cell belongs to is equal to the like member of the obj
                        If tLink.Text.ToLower().StartsWith(item.ObjName.ToLower()) Then
                            tLink.ToolTip = tLink.Text
                            tLink.Text = item.Caption

                            If displayLanguageId = 0 Then
                                'Only show the header without the language specified
                                If langRegexMatcher.IsMatch(tLink.ToolTip) Then
                                    tLink.CssClass = "hide"
                                End If
                            Else
                                'Only show the header with the language specified
                                If languageRegex.IsMatch(tLink.ToolTip) Then
                                    'Only add a column to the displayed if 
                                    'it already hasnt been shown
                                    If Not languageDisplayed.Contains(item.Caption.ToLower()) Then
                                        languageDisplayed.Add(item.Caption.ToLower())
                                    End If
                                Else
                                    tLink.CssClass = "hide"
                                End If
                            End If

                            Exit For
                        End If
                    Next
                End If
            Next

            ' Second pass, only for a specific language. A hidden header whose tooltip equals a
            ' child's caption is shown again when that caption was not recorded as shown in the
            ' requested language, so such a field can still show one column.
            If displayLanguageId <> 0 Then
                For Each subCellItem As TableCell In grdData.HeaderRow.Cells
                    If subCellItem.Controls.Count = 0 Then
                        Continue For
                    End If

                    tLink = CType(subCellItem.Controls(0), LinkButton)

                    For Each item As Obj In listObj.Objects(1).GetChildObjects
                        If tLink.ToolTip.ToLower().Equals(item.Caption.ToLower()) Then
                            If tLink.CssClass = "hide" AndAlso Not languageDisplayed.Contains(item.Caption.ToLower()) Then
                                tLink.CssClass = ""
                            End If
                        End If
                    Next
                Next
            End If
        Catch sqlEx As SqlClient.SqlException
            'If errors occur, display it to the user
            execScript = "<SCRIPT LANGUAGE=""JavaScript"">"
            ' The script hides the element with id Div_LoadData, and the database message is then
            ' written into an error block.
            execScript += " document.getElementById('Div_LoadData').style.display='none'; "
            execScript += "</SCRIPT>"
            execScript += "<span><h2>Error:</h2>"
            execScript += sqlEx.Message
            execScript += "</span>"
        Catch ex As Exception
            'trace
            DevLog.Write("LoadContentListData", _
                "LoadContentListData.aspx.vb", _
                "BindGrid -cuListId=" & CUListId & " : unexpected exception during BindGrid()", _
                ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Compares the lists position by position. Different counts give False and two empty lists
    ''' give True; the entries match only when index, key and search text are all equal.
    ''' </summary>
    Private Function CheckIfFilterFieldValuesAreIdentical(ByVal list1 As List(Of FilterField), ByVal list2 As List(Of FilterField)) As Boolean
        Dim res As Boolean = False

        If list1.Count = list2.Count Then
            If list1.Count = 0 Then
                res = True
            Else
                res = True
                For i As Integer = 0 To list1.Count - 1

                    If Not (list1(i).Index = list2(i).Index And
                        list1(i).Key = list2(i).Key And
                        list1(i).SearchText = list2(i).SearchText) Then
                        res = False
                        Exit For
                    End If
                Next

            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Runs "exec &lt;name&gt;" as a text command. Both underscore and hyphen spellings of the
    ''' placeholders are replaced by the client id, the list id, the fixed value 3 and LanguageId.
    ''' ToLower runs over the whole command, so the procedure name and any literal arguments are
    ''' lower-cased too. For example, "GetItems [obj_id], [language_id]" with list 42 and language 2
    ''' becomes " exec getitems 42, 2 ". The Finally block closes the reader and connection on
    ''' success and on failure, and exceptions are rethrown so BindGrid can report them.
    ''' </summary>
    Private Function LoadData(ByVal storedProcedureName As String) As DataTable
        Dim myConn As SqlClient.SqlConnection = Nothing
        Dim myReader As SqlClient.SqlDataReader = Nothing
        'Declare StringBuilder Object
        Dim myStringBuilder As New StringBuilder

        Dim clientId As Integer = Utility.GetClientIdFromCuSetting()
        Try
            myConn = New SqlClient.SqlConnection(Utility.ConnString)
            myConn.Open()

            Dim myCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
            myCmd.CommandType = CommandType.Text

            myCmd.CommandText = String.Format(" exec {0} ", storedProcedureName)

            'replace the placeholders with the acutal values
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[client_id]", clientId)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[client-id]", clientId)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[obj_id]", CUListId)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[obj-id]", CUListId)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[class_id]", 3)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[class-id]", 3)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[language_id]", LanguageId)
            myCmd.CommandText = myCmd.CommandText.ToLower().Replace("[language-id]", LanguageId)

            myCmd.Connection = myConn

            myReader = myCmd.ExecuteReader

            Dim dsData As New DataTable()
            dsData.Load(myReader)

            Return dsData
        Catch sqlEx As SqlClient.SqlException
            Throw (sqlEx)
        Catch ex As Exception
            Throw
        Finally
            If Not myReader Is Nothing Then
                myReader.Close()
            End If
            If Not myConn Is Nothing Then
                myConn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the value of the primary field from the checked row
    ''' </summary>
    Private Function GetPrimaryFieldValue(ByVal checkedRow As GridViewRow, _
                            ByVal primaryFieldName As String) As String
        ' Needs DictColumnIndexNames from GetIndexColumns; its keys are grid cell indexes. Names
        ' are compared trimmed and without case, and the last match wins. "&nbsp;", which a blank
        ' cell shows, counts as empty, and "" is returned when no column matches.
        Dim primaryFieldValue As String = ""
        For Each column As KeyValuePair(Of Integer, String) In DictColumnIndexNames
            If column.Value.Trim().Equals(primaryFieldName, StringComparison.OrdinalIgnoreCase) Then
                'This is the primary field
                primaryFieldValue = IIf(checkedRow.Cells(column.Key).Text.Trim.Equals("&nbsp;"), "", checkedRow.Cells(column.Key).Text)
            End If
        Next

        Return primaryFieldValue
    End Function

    ''' <summary>
    ''' For each checked row whose primary field value is not already recorded as imported, adds an
    ''' entry to the list and fills its fields from the row's grid cells, then sets its Link field.
    ''' Afterwards the opener form is submitted and the window closed.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        Dim cont As Container
        Dim cu As New Obj(CUListId)
        ' Must run before GetPrimaryFieldValue and the column loop below, which both read
        ' DictColumnIndexNames.
        GetIndexColumns(grdData.HeaderRow)

        Dim fieldname As String = ""
        Dim language As Integer

        Dim hasUnmodifiedNullValue As Object = False
        'Die Zeilen werden eingelesen

        Dim columnList As New List(Of String)
        columnList = BuildColumnList(CUListId)
        Dim checkedRow As GridViewRow
        For Each check As CheckboxWithRowIndex In checkboxes
            If check.Checkbox.Checked Then
                ' RowIndex is the position on the current page, the same indexing grdData.Rows
                ' uses.
                checkedRow = grdData.Rows(check.RowIndex)
                'check if the data row is imported
                'it is imported if there is an ObjId (from the original content list) in the primary field of 
                'the entry object, but imports can also occur from other content lists; so both need to be compared
                Dim PrimaryFieldInEntry As String = cu.Properties("PrimaryFieldInEntry").Value
                Dim PrimaryFieldValue As String = GetPrimaryFieldValue(checkedRow, PrimaryFieldInEntry)

                If Not Utility.IsImportedData(CUListId, PrimaryFieldInEntry, PrimaryFieldValue) Then

                    cont = cu.AddEntry()


                    ' This cell holds the row's position in the cached table. For example, with
                    ' the index column at ordinal 5, cell 6 showing "12" selects Rows(12). This
                    ' holds after sorting, filtering and paging, because the number was assigned
                    ' before them.
                    Dim colIndex As Integer = Integer.Parse(checkedRow.Cells(IndexOfIndexColumn + 1).Text)

                    ' Each table column is split into a base field name and a language, and
                    ' matched to the entry's field by ContentFieldName. When no field matches,
                    ' entryField keeps the new Obj, and only a non-zero ClassId leads to a value
                    ' being written.
                    For Each column As KeyValuePair(Of Integer, String) In DictColumnIndexNames
                        language = 0
                        Call Utility.ImportData_getNameAndLanguage(column.Value, fieldname, language)

                        Dim entryField As New Obj()
                        For Each dataField As Obj In cont.Objects
                            Dim cntFldName As String = dataField.Properties("ContentFieldName").Value
                            If cntFldName = fieldname Then
                                entryField = dataField
                                Exit For
                            End If
                        Next
                        If entryField.ClassId <> 0 Then

                            hasUnmodifiedNullValue = False
                            Dim currentValue As String

                            ' For a translated column, the cached table still holds the original
                            ' NULL. In that case the field is left alone, so master text shown in
                            ' the grid as a fallback is not saved as a translation; otherwise the
                            ' field's language is set before the value.
                            If language <> 0 Then
                                If IsDBNull(TableWithUnmodifiedValues.Rows(colIndex)(column.Value)) Then
                                    hasUnmodifiedNullValue = True
                                Else
                                    entryField.LanguageCode = language
                                End If
                            End If

                            If Not hasUnmodifiedNullValue Then
                                ''Replace &nbsp; with an empty string
                                currentValue = IIf(checkedRow.Cells(column.Key).Text.Trim.Equals("&nbsp;"), "", checkedRow.Cells(column.Key).Text)
                                currentValue = Utility.EditorReplaceUmlaut(System.Web.HttpUtility.HtmlDecode(currentValue))

                                'HTML only when class ID
                                If entryField.ClassId = CUClass.Field AndAlso Array.IndexOf("1,4,5,6".Split(","c), entryField.Properties("wysiwyg").Value) >= 0 Then
                                    currentValue = DecodeText(currentValue)
                                End If

                                If entryField.ClassId = CUClass.File Then
                                    entryField.Properties("filename").Value = currentValue
                                End If
                                entryField.Properties("Value").Value = Utility.RemoveHtmlInsTag(currentValue)
                            End If

                        End If
                    Next

                    ' Only the first field named Link is set: it is marked internal and gets the
                    ' object id from the cached row.
                    For Each f As Obj In cont.Objects
                        Dim cntFldName As Object = f.Properties("ContentFieldName").Value
                        If cntFldName = "Link" Then
                            f.Properties("Intern").Value = "True"
                            f.Properties("Value").Value = TableWithUnmodifiedValues.Rows(colIndex)(OBJID_COLUMN_NAME)
                            Exit For
                        End If
                    Next

                End If
            End If
        Next


        ' This runs even when no row was checked or every checked row had already been imported.
        execScript = "<SCRIPT LANGUAGE=""JavaScript"">"
        execScript += " window.opener.document.form1.submit(); "
        execScript += " window.close(); "
        execScript += "</SCRIPT>"

    End Sub

    Private Function getNameByIndex(ByVal idx As Integer) As String
        Dim re As String = ""


        Return re
    End Function

    ''' <summary>
    ''' Maps 1..N to the cached table's column names so that each key is the grid cell index. For
    ''' example, columns Title, Text and the index column give {1: Title, 2: Text, 3: index column}.
    ''' </summary>
    Private Sub GetIndexColumns(ByVal headerRow As GridViewRow)
        Dim al As New ArrayList()
        Dim i As Integer = 1

        DictColumnIndexNames = New Dictionary(Of Integer, String)

        For i = 1 To TableWithUnmodifiedValues.Columns.Count
            DictColumnIndexNames.Add(i, TableWithUnmodifiedValues.Columns(i - 1).ColumnName)
        Next

    End Sub

    ''' <summary>
    ''' The grid keeps no data source between requests, so a page change rebinds from the database.
    ''' A changed filter can produce fewer pages, so in that case the grid goes back to the first
    ''' page.
    ''' </summary>
    Protected Sub grdData_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdData.PageIndexChanging
        'set the pageindex to 0 if the filter was used for this load process.
        'because it is possible that no record will returned if the search filter is chosen differently and the page index were 
        'incremented to the first page
        If SearchFilterChanged Then
            grdData.PageIndex = 0
        Else
            grdData.PageIndex = e.NewPageIndex
        End If

        BindGrid(SPName)
    End Sub

    ''' <summary>
    ''' The direction toggles across all columns, not per column. For example, after an ascending
    ''' sort on column A, clicking column B sorts B descending.
    ''' </summary>
    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grdData.Sorting
        If CurrentSortDirection.Trim().ToLower().Equals("asc") Then
            CurrentSortDirection = " DESC "
            CurrentSortExpression = e.SortExpression & " DESC "
        Else
            CurrentSortDirection = " ASC "
            CurrentSortExpression = e.SortExpression & " ASC "
        End If

        If SearchFilterChanged Then
            grdData.PageIndex = 0
        End If
        BindGrid(SPName)
    End Sub

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' The filter texts were already read in Page_Load, so the rebind applies them.
        If SearchFilterChanged Then
            grdData.PageIndex = 0
        End If
        BindGrid(SPName)
    End Sub

    ''' <summary>
    ''' After the redirect the next request is not a postback, so Page_Load reads the query
    ''' parameters again and the grid is rebound with no sort or filter.
    ''' </summary>
    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ''neeeded because when table is reloaded new data is desplayed
        Page.Response.Redirect(Page.Request.Url.ToString(), True)
    End Sub
    Protected Sub btnAutoImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAutoImport.Click
        ' Imports the whole list in LanguageId through Utility, independent of the grid, then
        ' closes the window the same way btnLoad_Click does.
        Utility.ImportContentListData(CUListId, LanguageId, False)
        execScript = "<SCRIPT LANGUAGE=""JavaScript"">"
        execScript += " window.opener.document.form1.submit(); "
        execScript += " window.close(); "
        execScript += "</SCRIPT>"
    End Sub

    ''' <summary>
    ''' For each pair, a NULL in the translated column (Key) takes the value of the master column
    ''' (Value) in the same row; values that are not NULL are kept. For example, if Title(ln=2) is
    ''' NULL and Title is "Hello", the translated cell shows "Hello".
    ''' </summary>
    Private Sub ReplaceNULLValuesInOtherLanguages(ByRef row As DataRow, ByVal columnsToReplaceWithDefaults As List(Of KeyValuePair(Of Integer, Integer)))
        If columnsToReplaceWithDefaults.Count > 0 Then
            For Each replacingInfo As KeyValuePair(Of Integer, Integer) In columnsToReplaceWithDefaults
                If IsDBNull(row(replacingInfo.Key)) Then
                    row(replacingInfo.Key) = row(replacingInfo.Value)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unescapes each [HTMLins]...[/HTMLins] section, found without regard to case. It turns
    ''' &amp;amp;, &amp;gt; and &amp;quot; back into characters, turns "&lt; " into "&lt;", and
    ''' drops the markers. After each section it searches again from the start, and it stops when no
    ''' start marker has an end marker after it. An exception is logged and the string processed so
    ''' far is returned.
    ''' </summary>
    Private Function DecodeText(ByVal str As String) As String
        Try

            If str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase) >= 0 Then
                '' Replace the umlauts in html encoded text because we encode the text for the [HTML-ins] handling
                str = Utility.EditorReplaceUmlaut(str, True)
                Dim pos As Integer = str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase)
                Dim pos2 As Integer = str.IndexOf("[/HTMLins]", StringComparison.OrdinalIgnoreCase)

                While pos >= 0 AndAlso pos2 > pos
                    Dim wysiwygCode As String = str.Substring(pos, pos2 - pos)

                    wysiwygCode = wysiwygCode.Replace("< ", "<").Replace("&amp;", "&").Replace("&gt;", ">").Replace("&quot;", """").Replace("[HTMLins]", "").Replace("[/HTMLins]", "")

                    ' 10 is the length of "[/HTMLins]", so the removal spans the start marker
                    ' through the end marker. For example, in "a[HTMLins]x&amp;y[/HTMLins]b" (with
                    ' the umlaut step changing nothing), pos is 1 and pos2 is 17. The code removes
                    ' 26 characters and inserts "x&y", giving "ax&yb".
                    str = str.Remove(pos, pos2 - pos + 10)
                    str = str.Insert(pos, wysiwygCode)

                    pos = str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase)
                    pos2 = str.IndexOf("[/HTMLins]", StringComparison.OrdinalIgnoreCase)
                End While
            End If
        Catch ex As Exception
            DevLog.Write("LoadContentListData", "LoadContentListData.aspx.vb", "DecodeText()", ex.Message)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Returns the distinct, non-empty ContentFieldName values of the master container of the
    ''' list's object set, in the order first seen; BindGrid hides the header columns not in this
    ''' list.
    ''' </summary>
    Private Function BuildColumnList(ByVal listId As Integer) As List(Of String)

        Dim lstColumns As New List(Of String)

        Dim objetSet As New ObjectSet()
        objetSet.Load(listId)
        Dim cont As Container = objetSet.GetMaster()

        For Each dataField As Obj In cont.Objects
            Dim currentField As String = dataField.Properties("ContentFieldName").Value

            If currentField <> "" AndAlso Not lstColumns.Contains(currentField) Then
                lstColumns.Add(currentField)
            End If
        Next

        Return lstColumns
    End Function

    ''' <summary>
    ''' Renders the content property selection for the list in the cuListId query parameter, in the
    ''' langid language (0 when langid is missing or invalid); returns "" when cuListId is missing,
    ''' non-numeric or not positive.
    ''' </summary>
    Function GenerateContentProperty() As String

        Dim clistId As String = Request.QueryString("cuListId")
        Dim newLanguageId As String = Request.QueryString("langid")
        Dim cu_listId As Integer
        Dim newLangId As Integer = 0
        If Integer.TryParse(clistId, cu_listId) AndAlso cu_listId > 0 Then
            Integer.TryParse(newLanguageId, newLangId)
            Dim cutmp As New Obj()
            cutmp.LanguageCode = newLangId
            cutmp.Load(cu_listId)

            Return UtilCommon.RenderContentPropertySelectionDefSrc(cutmp)
        End If

        Return String.Empty

    End Function
#Region "Structures"
    ''' <summary>
    ''' Pairs a posted checkbox with its row position on the current grid page; as a structure, it
    ''' is copied on assignment.
    ''' </summary>
    Private Structure CheckboxWithRowIndex
        Private checkboxValue As CheckBox
        Private rowValue As Integer

        Public Property Checkbox() As CheckBox
            Get
                Return checkboxValue
            End Get
            Set(ByVal value As CheckBox)
                checkboxValue = value
            End Set
        End Property

        Public Property RowIndex() As Integer
            Get
                Return rowValue
            End Get
            Set(ByVal value As Integer)
                rowValue = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Marked Serializable so that lists of filters can be stored in view state. Index is the data
    ''' table ordinal (header cell minus one), Key is the header link text and SearchText is the
    ''' filter box text.
    ''' </summary>
    <Serializable()> _
    Private Structure FilterField
        Private indexValue As Integer
        Private keyValue As String
        Private searchtextValue As String

        Public Property Index() As Integer
            Get
                Return indexValue
            End Get
            Set(ByVal value As Integer)
                indexValue = value
            End Set
        End Property

        Public Property Key() As String
            Get
                Return keyValue
            End Get
            Set(ByVal value As String)
                keyValue = value
            End Set
        End Property

        Public Property SearchText() As String
            Get
                Return searchtextValue
            End Get
            Set(ByVal value As String)
                searchtextValue = value
            End Set
        End Property
    End Structure

#End Region

End Class
