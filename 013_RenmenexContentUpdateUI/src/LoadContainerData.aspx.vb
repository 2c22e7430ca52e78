' Lists the rows returned by a stored procedure configured on a container object, lets the user
' filter, sort, page and tick rows, and adds every ticked row that is not yet imported as a new
' entry of that container. On the first request Page_Load reads the cuListId and showFilter query
' values, looks up the procedure and calls BindGrid; later postbacks rebuild the ticked-row list
' and the header filter values before the button, sort and paging handlers rebind. List id,
' procedure text, sort and filter state live in ViewState, while a copy of the loaded table is
' kept in Session per list id for btnLoad_Click. BindGrid also swaps raw column names for captions
' and hides header links of other "(ln=N)" variants, keeping the raw name in the link tooltip for
' GetIndexColumns.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Renmenex.Labelling
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.MultiText
Imports System.Runtime.Remoting.Messaging

Public Class LoadContainerData
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As HtmlControls.HtmlHead
    Protected WithEvents form1 As HtmlControls.HtmlForm
    Protected WithEvents MaskTabbar1 As Renmenex.ContentUpdate.UI.EditorControls.TabBar
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label

    Protected WithEvents grdData As ExGridView
    Protected WithEvents btnLoad As System.Web.UI.WebControls.Button
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button

    Public CULabelling As Labelling.Labelling
    Dim MaskLanguage As String
    ''' <summary>
    ''' Holds markup and script text built by BindGrid after a SqlException and by btnLoad_Click; it
    ''' stays empty otherwise.
    ''' </summary>
    Public execScript As String = ""


    ''' <summary>
    ''' Maps grid cell index (from 1) to the raw column name; filled by GetIndexColumns and Nothing
    ''' until it runs, so GetPrimaryFieldValue and btnLoad_Click depend on it being called first.
    ''' </summary>
    Private DictColumnIndexNames As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Set only in Page_Load, before the event handlers run, when the header filter values differ
    ''' from those of the previous search; the handlers then jump back to page 0.
    ''' </summary>
    Private SearchFilterChanged As Boolean = False

    'Viewstate Value
    Private Const SHOW_FILTERVALUE As String = "_ShowFilterValue_"
    Private Const LAST_USED_FILTERS As String = "_LastUsedFilters_"

    ''' <summary>
    ''' Rebuilt on every request by GetCheckboxValues; stays empty on the first request.
    ''' </summary>
    Private checkboxes As New List(Of CheckboxWithRowIndex)
    ''' <summary>
    ''' Filled by CreateFilters on postbacks with filters shown, then read by GetRowFilterToSearch
    ''' and SetFilterValues; empty on the first request.
    ''' </summary>
    Private searchFilters As New List(Of FilterField)

    ''' <summary>
    ''' Pairs a row's "chk" checkbox with that row's position in grdData.Rows, which is the current
    ''' page only.
    ''' </summary>
    Private Structure CheckboxWithRowIndex

        Private checkboxValue As CheckBox
        Public Property Checkbox() As CheckBox
            Get
                Return checkboxValue
            End Get
            Set(ByVal value As CheckBox)
                checkboxValue = value
            End Set
        End Property

        Private rowValue As Integer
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
    ''' Serializable so a list of these can be kept in ViewState as LastUsedFilters. Index is the
    ''' data table column ordinal, one less than the header cell index; Key is the header link text
    ''' and SearchText the typed value.
    ''' </summary>
    <Serializable()> Private Structure FilterField

        Private indexValue As Integer
        Public Property Index() As Integer
            Get
                Return indexValue
            End Get
            Set(ByVal value As Integer)
                indexValue = value
            End Set
        End Property

        Private keyValue As String
        Public Property Key() As String
            Get
                Return keyValue
            End Get
            Set(ByVal value As String)
                keyValue = value
            End Set
        End Property

        Private searchtextValue As String
        Public Property SearchText() As String
            Get
                Return searchtextValue
            End Get
            Set(ByVal value As String)
                searchtextValue = value
            End Set
        End Property
    End Structure


    ''' <summary>
    ''' The session key includes the list id, e.g. "TableWithUnmodifiedValues_42", so pages for
    ''' different lists in one session keep separate tables. Nothing is returned when no table was
    ''' stored yet.
    ''' </summary>
    Public Property TableWithUnmodifiedValues() As DataTable
        Get
            Return Me.Page.Session(str_TableWithUnmodifiedValues & "_" & CUListId)

        End Get
        Set(ByVal value As DataTable)
            'make a deep copy!!
            Dim copy As DataTable = value.Clone()

            ' Clone copies only the schema, so the rows are imported one by one; changes to the
            ' bound table made after this assignment do not reach the stored copy.
            For Each r As DataRow In value.Rows
                copy.ImportRow(r)
            Next

            Page.Session(str_TableWithUnmodifiedValues & "_" & CUListId) = copy
        End Set
    End Property

    Public Property ListWithUnmodifiedRowValues() As List(Of DataRowView)
        Get
            If (ViewState("ArrayWithUnmodifiedRowValues") Is Nothing) Then
                ViewState("ArrayWithUnmodifiedRowValues") = New List(Of DataRowView)
            End If

            Return ViewState("ArrayWithUnmodifiedRowValues")
        End Get
        Set(ByVal value As List(Of DataRowView))
            ViewState("ArrayWithUnmodifiedRowValues") = value
        End Set
    End Property


    ''' <summary>
    ''' Ordinal of the row-number column BindGrid appends; defaults to 0 when not yet set. The
    ''' matching grid cell is this value plus 1, since grid cells are shifted one place right of
    ''' table ordinals.
    ''' </summary>
    Public Property IndexOfIndexColumn() As Integer
        Get
            If (ViewState("IndexOfIndexColumn") Is Nothing) Then
                ViewState("IndexOfIndexColumn") = 0
            End If

            Return ViewState("IndexOfIndexColumn")
        End Get
        Set(ByVal value As Integer)
            ViewState("IndexOfIndexColumn") = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the full DataView sort text including the direction, e.g. "Name DESC ".
    ''' </summary>
    Private Property CurrentSortExpression() As String
        Get
            Return ViewState("_CurrentSortExpression_")
        End Get
        Set(value As String)
            ViewState("_CurrentSortExpression_") = value
        End Set
    End Property

    ''' <summary>
    ''' Holds " ASC " or " DESC " with surrounding spaces; Sort_Click trims before comparing.
    ''' </summary>
    Private Property CurrentSortDirection() As String
        Get
            Return ViewState("_CurrentSortDirection_")
        End Get
        Set(value As String)
            ViewState("_CurrentSortDirection_") = value
        End Set
    End Property

    ''' <summary>
    ''' Integer.TryParse yields 0 when ViewState has no value or a value that does not parse.
    ''' </summary>
    Private Property CUListId() As Integer
        Get
            Dim retVal As Integer = 0
            Integer.TryParse(ViewState("_CUListId_"), retVal)

            Return retVal
        End Get
        Set(value As Integer)
            ViewState("_CUListId_") = value
        End Set
    End Property

    ''' <summary>
    ''' Procedure text read once from the container and reused by every rebind.
    ''' </summary>
    Private Property SPName() As String
        Get
            Return ViewState("_SPName_")
        End Get
        Set(value As String)
            ViewState("_SPName_") = value
        End Set
    End Property


    ''' <summary>
    ''' Checkboxes are read first, while the grid still holds the rows restored from view state,
    ''' because the event handlers that run after Load rebind the grid and would replace those rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GetCheckboxValues()
        If Page.IsPostBack Then
            If ShowFilter Then
                ' The first filtered postback seeds LastUsedFilters with the current values, so
                ' that postback does not count as a filter change.
                CreateFilters()

                'init LastUsed
                If LastUsedFilters.Count = 0 And searchFilters.Count > 0 Then LastUsedFilters = searchFilters
                'Check if Filter has changed
                If Not CheckIfFilterFieldValuesAreIdentical(searchFilters, LastUsedFilters) Then
                    ' The next postback compares against these values, so only an edit of a search
                    ' text, not repeated searches, sets the flag.
                    SearchFilterChanged = True
                    LastUsedFilters = searchFilters
                End If
            End If
        Else
            ' Only the exact lowercase text "true" turns filters on; any other value turns them
            ' off. The setter also switches the grid's filter column.
            If Request.Params("showFilter") IsNot Nothing Then
                ShowFilter = (Request.Params("showFilter").ToString() = "true")
            End If

            Dim parsedListId As Integer = 0

            If Request.Params("cuListId") IsNot Nothing Then
                Integer.TryParse(Request.Params("cuListId").ToString(), parsedListId)

                Me.CUListId = parsedListId

                ' Starting at ascending means the first header click in Sort_Click sorts
                ' descending.
                Me.CurrentSortDirection = " ASC "
            End If

            ' When cuListId is absent or not numeric, CUListId is 0 and the container is looked up
            ' with 0; any failure here or in BindGrid is logged and the grid stays unbound.
            Dim ContainerObj As New Obj(CUListId)

            Try
                Me.SPName = ContainerObj.Properties("SelectDataStoreProcedure").Value
                Me.BindGrid(Me.SPName)
            Catch ex As Exception
                DevLog.Write("LoadContainerData.aspx.vb", "LoadContainerData.aspx.vb", "BindGrid -cuListId=" & CUListId, ex.ToString)
            End Try
        End If

        ' Runs on every request so the search button follows the ShowFilter flag kept in
        ' ViewState.
        Me.btnSearch.Visible = ShowFilter
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        MaskLanguage = "0"
        ' Falls back to "0" when reading the UI language throws, so the labelling object can still
        ' be built.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
            MaskLanguage = "0"
        End Try

        CULabelling = New Labelling.Labelling(MaskLanguage)
        ' Button captions are set in Init, before Load, so they are in place whatever handler runs
        ' afterwards.
        Labelling()

        MaskTabbar1.AddTab("Data", "#")

        MaskTabbar1.SelectedTab = 0

        Dim userId As Integer = 0


        userId = Identity.ContactId

    End Sub

    ''' <summary>
    ''' On postback collects the "chk" control of every grid row; on the first request nothing is
    ''' collected, as no rows exist yet.
    ''' </summary>
    Private Sub GetCheckboxValues()
        checkboxes = New List(Of CheckboxWithRowIndex)
        If Me.Page.IsPostBack Then

            Dim rowCheckBox As CheckBox

            For rowIndex As Integer = 0 To grdData.Rows.Count - 1
                rowCheckBox = CType(grdData.Rows(rowIndex).FindControl("chk"), CheckBox)

                checkboxes.Add(New CheckboxWithRowIndex With {.Checkbox = rowCheckBox, .RowIndex = rowIndex})
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs after the event handlers, whose rebinding recreates the header text boxes empty, so the
    ''' typed search texts are written back here.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        If ShowFilter Then
            SetFilterValues()
        End If
    End Sub

    Public Sub SetFilterValues()
        'is called in prerender to ensure the input values survice postbacks
        If ShowFilter Then

            Try

                For Each filter As FilterField In searchFilters
                    ' Index + 1 turns the table ordinal back into the header cell; the text box is
                    ' the third control, the same position CreateFilters reads. A missing header
                    ' row or control is caught and logged.
                    Dim txtBox As TextBox = grdData.HeaderRow.Cells(filter.Index + 1).Controls(2)
                    txtBox.Text = filter.SearchText
                Next
            Catch ex As Exception
                DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "SetFilterValues : setting the text in the textobxes failed", ex.ToString)
            End Try
        End If
    End Sub

    Public Property ShowFilter() As Boolean
        Get
            If Me.ViewState(SHOW_FILTERVALUE) Is Nothing Then
                Me.ViewState(SHOW_FILTERVALUE) = False
            End If
            Return Me.ViewState(SHOW_FILTERVALUE)
        End Get
        Set(ByVal value As Boolean)
            Me.ViewState(SHOW_FILTERVALUE) = value
            ' The grid's filter column is switched together with the stored flag.
            Me.grdData.ShowFilterColumn = value
        End Set
    End Property


    ''' <summary>
    ''' Walks header cells from 1 to the end, skipping the first cell; a header of four cells gives
    ''' three filters with Index 0, 1 and 2. Besides returning the list it replaces searchFilters.
    ''' </summary>
    Private Function CreateFilters() As List(Of FilterField)

        Dim aktUBound As Integer = grdData.HeaderRow.Cells.Count
        Dim btn As LinkButton
        Dim txtBox As TextBox
        Dim retValue As New List(Of FilterField)

        For index As Integer = 1 To aktUBound - 1
            btn = grdData.HeaderRow.Cells(index).Controls(0)
            txtBox = grdData.HeaderRow.Cells(index).Controls(2)

            Dim field As New FilterField

            field.Key = btn.Text
            field.SearchText = txtBox.Text
            field.Index = index - 1

            retValue.Add(field)
        Next
        searchFilters = retValue

        Return retValue
    End Function

    ''' <summary>
    ''' When nothing is stored the getter returns a fresh list without saving it, so a caller must
    ''' assign the list back for changes to persist.
    ''' </summary>
    Public Property RegisteredFilterBoxes() As List(Of TextBox)
        'registers custom controls so that they will not be recreated again
        Get
            If ViewState("RegisteredFilterBoxes") Is Nothing Then
                Return New List(Of TextBox)
            Else
                Return CType(ViewState("RegisteredFilterBoxes"), List(Of TextBox))
            End If
        End Get
        Set(ByVal value As List(Of TextBox))
            ViewState("RegisteredFilterBoxes") = value
        End Set
    End Property


    Private Sub Labelling()
        btnLoad.Text = CULabelling.getString("AddDataToContainerButton")
        btnSearch.Text = CULabelling.getString("SearchButton")
    End Sub

    ''' <summary>
    ''' Kept in ViewState so the filter values of the last search survive to the next postback for
    ''' comparison in Page_Load.
    ''' </summary>
    Private Property LastUsedFilters() As List(Of FilterField)
        Get
            If Me.ViewState(LAST_USED_FILTERS) Is Nothing Then
                Me.ViewState(LAST_USED_FILTERS) = New List(Of FilterField)
            End If
            Return Me.ViewState(LAST_USED_FILTERS)
        End Get
        Set(ByVal value As List(Of FilterField))
            Me.ViewState(LAST_USED_FILTERS) = value
        End Set
    End Property

    Private ReadOnly str_TableWithUnmodifiedValues As Object = "TableWithUnmodifiedValues"

    ''' <summary>
    ''' Builds a DataView RowFilter: each non-empty search text becomes a LIKE test on the column
    ''' converted to text, joined with AND. Filters on "Name" with "ab*" and on "City" left empty
    ''' give just the Name test. Without a * at either end the LIKE compares the whole value.
    ''' </summary>
    Private Function GetRowFilterToSearch(ByVal table As DataTable) As String


        Dim builder As String = ""

        If Not searchFilters Is Nothing And searchFilters.Count > 0 Then
            For Each f As FilterField In searchFilters
                If Not String.IsNullOrEmpty(f.SearchText) Then
                    If builder <> "" Then builder &= " AND "
                    builder &= " CONVERT( [" & table.Columns(f.Index).ColumnName & "] , System.String ) like '" & EscapeLikeValue(f.SearchText.Trim()) & "' "
                End If
            Next
        End If

        Return builder
    End Function

    ''' <summary>
    ''' Makes user text usable inside a quoted DataView LIKE pattern: % and brackets are wrapped in
    ''' brackets and a quote is doubled, while a * at the very start or end stays a wildcard. For
    ''' "50%*" the loop builds "50[%]*" before the Utility conversion runs.
    ''' </summary>
    Private Function EscapeLikeValue(ByVal valueToRemoveWildcards As String) As String
        Dim sb As New StringBuilder(100)
        For x As Integer = 0 To valueToRemoveWildcards.Length - 1
            Dim c As Char = valueToRemoveWildcards(x)
            If c = "%" Or c = "[" Or c = "]" Then
                sb.Append("[").Append(c).Append("]")
            ElseIf c = "'" Then
                sb.Append("''")
            ElseIf c = "*" And x > 0 And x < valueToRemoveWildcards.Length - 1 Then
                ' A DataView LIKE pattern accepts wildcards only at its start or end, so an inner
                ' * is replaced by the text of a new GUID; such a pattern then only matches values
                ' containing that text.
                sb.Append(Guid.NewGuid().ToString()) 'When a user wants to type * we need to ensure that we will not surpass the maximum likelly wildcart allowed.
            Else
                sb.Append(c)
            End If
        Next
        Return Utility.EditorReplaceUmlaut(sb.ToString(), False)
    End Function

    ''' <summary>
    ''' A GridView bound to no rows renders no header row, but the filter boxes, sort links and
    ''' header code need it. So a schema copy with one blank row is bound and that row hidden;
    ''' AllowDBNull is relaxed so the blank row can be added.
    ''' </summary>
    Private Sub DoSomeTrickToAlwaysDisplayHeader(ByVal tblData As DataTable)
        Try

            Dim dt As New DataTable

            dt = tblData.Clone()
            For Each f As DataColumn In dt.Columns
                f.AllowDBNull = True
            Next
            dt.Rows.Add(dt.NewRow())

            grdData.DataSource = dt
            grdData.DataBind()

            If grdData.Rows.Count > 0 Then
                grdData.Rows(0).Visible = False
            End If
        Catch ex As Exception
            DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "BindGrid -cuListId=" & CUListId & " : trick to always display header failed", ex.ToString)
            Try
                ' If the blank-row binding fails too, the grid is bound to nothing, leaving it
                ' without a header.
                grdData.DataSource = Nothing
                grdData.DataBind()
            Catch ex1 As Exception
                DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "BindGrid -cuListId=" & CUListId & " : bind to nothing failed too!", ex1.ToString)
            End Try
        End Try

    End Sub


    ''' <summary>
    ''' Name of the column BindGrid appends to carry each row's original position; its header link
    ''' is hidden with the "hide" class.
    ''' </summary>
    Public ReadOnly INDEX_FOR_IMPORT As String = "IndexForImport_ThisShouldNeverBeUsedInSQL"
    Private Sub BindGrid(ByVal spName As String)

        Dim showFilterError As Boolean = False

        Try
            Dim table As DataTable = LoadData(spName)

            table.Columns.Add(INDEX_FOR_IMPORT)

            ' The appended column is last, so its ordinal is the column count minus 1.
            IndexOfIndexColumn = table.Columns.Count - 1

            ' Numbering happens before sorting and filtering, so the value is the row's position
            ' in the unsorted table. btnLoad_Click reads it from the grid cell to find the same
            ' row in TableWithUnmodifiedValues; a row shown first on page 2 that holds 7 maps to
            ' Rows(7).
            For i As Integer = 0 To table.Rows.Count - 1
                table.Rows(i)(IndexOfIndexColumn) = i
            Next

            ' A Nothing or empty sort text leaves rows in the order the procedure returned.
            table.DefaultView.Sort = CurrentSortExpression
            If ShowFilter Then
                Try
                    table.DefaultView.RowFilter = GetRowFilterToSearch(table)
                Catch ex As Exception
                    ' A filter expression the DataView rejects is logged and leads to a
                    ' header-only grid instead of unfiltered rows.
                    showFilterError = True
                    DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "BindGrid -cuListId=" & CUListId & " : filtering failed", ex.ToString)
                End Try
            End If
            ' Saved before the null replacement below, so the stored copy keeps DBNull in the
            ' "(ln=N)" columns, which btnLoad_Click checks.
            TableWithUnmodifiedValues = table


            'init column collections
            Dim listWithFieldNames As New List(Of KeyValuePair(Of Integer, String))
            Dim listWithIndicesOfLanguageDependentFields As New List(Of KeyValuePair(Of Integer, Integer))

            For Each column As DataColumn In table.Columns
                ' Columns must accept nulls and writes for ReplaceNULLValuesInOtherLanguages to
                ' assign into them.
                column.AllowDBNull = True
                column.ReadOnly = False

                listWithFieldNames.Add(New KeyValuePair(Of Integer, String)(column.Ordinal, column.ColumnName))
            Next

            'search replace targets
            For Each entry As KeyValuePair(Of Integer, String) In listWithFieldNames
                ' Pairs each non-zero "(ln=N)" column with the column whose trimmed name equals
                ' the base name the Utility call returns. With "Title" at ordinal 0 and "Title
                ' (ln=2)" at 3, the pair (3, 0) is recorded if the call yields "Title" and 2.
                ' FindIndex works as an ordinal because names were listed in ordinal order;
                ' columns without a base column are left out.
                If entry.Value.TrimEnd.EndsWith(")") And entry.Value.Contains("(ln=") Then
                    Dim fieldName As String = Nothing
                    Dim fieldLn As Integer = 0
                    Utility.ImportData_getNameAndLanguage(entry.Value, fieldName, fieldLn)

                    If fieldLn <> 0 Then 'we dont need to replace the 0th language in any way
                        Dim idxOfCorrespondingZeroFieldName As Integer = listWithFieldNames.FindIndex(Function(value) value.Value.Trim = fieldName)

                        If idxOfCorrespondingZeroFieldName >= 0 Then
                            listWithIndicesOfLanguageDependentFields.Add(New KeyValuePair(Of Integer, Integer)(entry.Key, idxOfCorrespondingZeroFieldName))
                        End If
                    End If

                End If
            Next


            'replace null values in other languages
            For Each row As DataRow In table.Rows
                ' Fills DBNull cells of each paired column from its base column in the displayed
                ' table only.
                ReplaceNULLValuesInOtherLanguages(row, listWithIndicesOfLanguageDependentFields)
            Next

            Try
                ' Binds the view only when filtering worked and at least one row remains;
                ' otherwise only the header is shown.
                If showFilterError = False And table.DefaultView.Count > 0 Then

                    grdData.DataSource = table.DefaultView

                    grdData.DataBind()

                    showFilterError = False
                Else
                    DoSomeTrickToAlwaysDisplayHeader(table)
                End If
            Catch ex As Exception
                DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "BindGrid -cuListId=" & CUListId & " : Exception on counting bound rows or binding", ex.ToString)
                DoSomeTrickToAlwaysDisplayHeader(table)
            End Try

            Dim link As New LinkButton
            Dim contObj As New Obj(CUListId)
            ' When a "langid" query value is present but does not parse, Integer.TryParse sets
            ' contentLanguage to 0.
            Dim contentLanguage As Integer = Identity.ContentLanguageId

            If Request.QueryString("langid") IsNot Nothing Then
                Integer.TryParse(Request.QueryString.Item("langid"), contentLanguage)
            End If

            ' The suffix to keep visible, e.g. "(ln=2)", escaped for use as a regex.
            Dim lngkey As String = String.Format("(ln={0})", contentLanguage)
            Dim lnRegExpr As New Regex(Regex.Escape(lngkey))
            ' Matches an "(ln=N)" suffix for any N except exactly 0: "(ln=3)" and "(ln=10)" match,
            ' "(ln=0)" does not.
            Dim lnAllRegExpr As New Regex("\(ln=(?!0\))[0-9]+\)")
            Dim addedClassIds As New List(Of String)

            For Each row As TableCell In grdData.HeaderRow.Cells
                ' Header cells without controls are skipped; otherwise the first control is taken
                ' to be the sort link.
                If row.Controls.Count = 0 Then Continue For
                link = CType(row.Controls(0), LinkButton)
                If link.Text = INDEX_FOR_IMPORT Then
                    link.CssClass = "hide"
                    Continue For
                End If


                ' The first child whose ObjName starts the column name, ignoring case, wins. Its
                ' caption becomes the link text while the raw column name moves to the tooltip,
                ' which GetIndexColumns later prefers.
                For Each childObj As Obj In CType(contObj.Objects(1).GetChildObjects, CUCollection)
                    If link.Text.ToLower.StartsWith(childObj.ObjName.ToLower) Then
                        link.ToolTip = link.Text
                        link.Text = childObj.Caption

                        ' With content language 0 every column carrying a non-zero suffix is
                        ' hidden; plain and "(ln=0)" columns stay visible.
                        If contentLanguage = 0 Then
                            'all but the ln=0 should be hidden
                            If lnAllRegExpr.IsMatch(link.ToolTip) Then
                                link.CssClass = "hide"
                            End If
                        Else
                            'only one language should be visible
                            If lnRegExpr.IsMatch(link.ToolTip) Then
                                'visible!
                                If addedClassIds.Contains(childObj.Caption.ToLower) = False Then
                                    addedClassIds.Add(childObj.Caption.ToLower)
                                End If
                            Else
                                'needs to be hidden!
                                link.CssClass = "hide"
                            End If
                        End If

                        Exit For
                    End If
                Next
            Next

            ' A field with no visible column for the requested number gets back a hidden column
            ' whose tooltip, the raw column name, equals a child caption ignoring case.
            If contentLanguage <> 0 Then
                'make sure that all visible fields show also the labels
                For Each row As TableCell In grdData.HeaderRow.Cells
                    If row.Controls.Count = 0 Then Continue For
                    link = CType(row.Controls(0), LinkButton)


                    For Each childObj As Obj In CType(contObj.Objects(1).GetChildObjects, CUCollection)
                        If link.ToolTip.ToLower.Equals(childObj.Caption.ToLower) AndAlso link.CssClass = "hide" AndAlso addedClassIds.Contains(childObj.Caption.ToLower) = False Then
                            link.CssClass = ""
                        End If
                    Next
                Next
            End If
        Catch ex As SqlException
            Dim htmLStr As String = "<SCRIPT LANGUAGE=""JavaScript"">"
            htmLStr &= " document.getElementById('Div_LoadData').style.display='none'; "
            htmLStr &= "</SCRIPT>"
            htmLStr &= "<span><h2>Error:</h2>"
            htmLStr &= ex.Message
            htmLStr &= "</span>"

            execScript = htmLStr
        Catch ex As Exception
            DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "BindGrid -cuListId=" & CUListId & " : unexpected exception during BindGrid()", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Compares element by element in order; lists of different length are never identical, and two
    ''' empty lists are.
    ''' </summary>
    Private Function CheckIfFilterFieldValuesAreIdentical(list1 As List(Of FilterField), list2 As List(Of FilterField)) As Boolean
        Dim retValue As Boolean = False

        If list1.Count = list2.Count Then

            If list1.Count = 0 Then
                retValue = True
            Else
                retValue = True
                For i As Integer = 0 To list1.Count - 1
                    If Not (list1(i).Index = list2(i).Index And
                                        list1(i).Key = list2(i).Key And
                                        list1(i).SearchText = list2(i).SearchText) Then
                        retValue = False
                        Exit For
                    End If
                Next
            End If
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Runs the configured text as " exec ..." after lowercasing all of it and replacing "[obj_id]"
    ''' or "[obj-id]" with CUListId. "dbo.GetItems [OBJ_ID]" with list 42 becomes " exec
    ''' dbo.getitems 42 ". Reader and connection are closed in Finally after the rows are loaded.
    ''' </summary>
    Private Function LoadData(ByVal spName As String) As DataTable
        'db connection
        Dim dbcon As SqlConnection = Nothing
        ' Data reader
        Dim dr As SqlDataReader = Nothing

        Dim selText As New StringBuilder

        Try

            dbcon = New SqlConnection(Utility.ConnString)
            dbcon.Open()

            Dim cmd As New SqlCommand

            cmd.CommandType = CommandType.Text
            cmd.CommandText = String.Format(" exec {0} ", spName)
            cmd.CommandText = cmd.CommandText.ToLower.Replace("[obj_id]", CUListId)
            cmd.CommandText = cmd.CommandText.ToLower.Replace("[obj-id]", CUListId)

            cmd.Connection = dbcon

            dr = cmd.ExecuteReader


            Dim dt As New DataTable
            dt.Load(dr)

            Return dt

        Catch ex As SqlException
            ' A SqlException reaches BindGrid, which shows its message in the page. Other
            ' errors are passed on as well, and BindGrid's general handler logs them.
            Throw ex
        Catch ex As Exception
            Throw
        Finally
            If (dr IsNot Nothing) Then dr.Close()
            If (dbcon IsNot Nothing) Then dbcon.Close()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Requires GetIndexColumns to have run; returns an empty string when no header name equals the
    ''' primary field name, ignoring case and surrounding spaces.
    ''' </summary>
    Private Function GetPrimaryFieldValue(checkedRow As GridViewRow, primaryFieldName As String) As String
        Dim value As String = ""

        For Each kvp As KeyValuePair(Of Integer, String) In DictColumnIndexNames
            If kvp.Value.Trim.Equals(primaryFieldName, StringComparison.OrdinalIgnoreCase) Then
                ' GridView renders an empty cell as "&nbsp;", so that is read as an empty
                ' string. If several columns match, the last one wins.
                value = IIf(checkedRow.Cells(kvp.Key).Text.Trim.Equals("&nbsp;"), "", checkedRow.Cells(kvp.Key).Text)
            End If
        Next

        Return value
    End Function

    ''' <summary>
    ''' Adds one container entry per ticked row, then makes the opener page resubmit and closes this
    ''' window. The header names are read first, so cell indices match the raw column names kept in
    ''' the link tooltips.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoad.Click

        Dim newEntry As Container
        Dim containerObj As New Obj(CUListId)


        ' copies the columns from GV to Dictionary
        GetIndexColumns(grdData.HeaderRow)
        Dim fld As Obj
        Dim fldName As String = ""

        Dim fldLanguage As Integer


        Dim isNullValue As Object = False

        Dim selectedRow As GridViewRow
        For Each checkboxWithIndex As CheckboxWithRowIndex In checkboxes
            ' Rows are found by their position on the current page, as recorded by
            ' GetCheckboxValues before any rebinding.
            If checkboxWithIndex.Checkbox.Checked Then
                selectedRow = grdData.Rows(checkboxWithIndex.RowIndex)

                'the primary field defined in the CU definition
                Dim primaryFieldName As String = containerObj.Properties("PrimaryFieldInEntry").Value
                'the value of the primary field currently under test, but only for the GV cell under test
                Dim primaryFieldValue As String = GetPrimaryFieldValue(selectedRow, primaryFieldName)

                ' Rows whose primary field value Utility.IsImportedData reports as already
                ' imported are skipped, so ticking them adds nothing.
                If Utility.IsImportedData(CUListId, primaryFieldName, primaryFieldValue) = False Then '******************* an active, checked AND not imported container is only allowed to work
                    newEntry = containerObj.AddEntry


                    ' Reads the original row number from the hidden column; the cell sits one
                    ' place right of the table ordinal.
                    Dim indexOfDisplayedCU As Integer = Integer.Parse(selectedRow.Cells(IndexOfIndexColumn + 1).Text)

                    For Each kvp As KeyValuePair(Of Integer, String) In DictColumnIndexNames
                        fldLanguage = 0
                        Utility.ImportData_getNameAndLanguage(kvp.Value, fldName, fldLanguage)

                        ' The field object is looked up by base name, so all number variants of a
                        ' column go to the same field, told apart by LanguageCode; entries whose
                        ' ClassId is 0 are left out.
                        fld = CType(newEntry, Obj).Objects(fldName)

                        If fld.ClassId <> 0 Then
                            isNullValue = False

                            'current Value needs to be checked for null
                            If fldLanguage <> 0 Then

                                ' Checked against the stored copy, not the grid: a variant cell
                                ' that was DBNull shows the base value copied by BindGrid, and
                                ' that copy must not be saved as the variant's value.
                                If IsDBNull(TableWithUnmodifiedValues.Rows(indexOfDisplayedCU)(kvp.Value)) Then
                                    'Column Ln0 needs to be Null --> so here is nothing to save in Ln<> 0
                                    isNullValue = True
                                Else
                                    fld.LanguageCode = fldLanguage
                                End If

                            End If
                            If Not isNullValue Then

                                ' GridView renders an empty cell as "&nbsp;", which is saved as an
                                ' empty string.
                                Dim fldValue As String = IIf(selectedRow.Cells(kvp.Key).Text.Trim.Equals("&nbsp;"), "", selectedRow.Cells(kvp.Key).Text)

                                ' Only Field objects whose "wysiwyg" property is "1", "4", "5" or
                                ' "6" have their [HTMLins] blocks decoded.
                                If fld.ClassId = CUClass.Field AndAlso Array.IndexOf("1,4,5,6".Split(","c), fld.Properties("wysiwyg").Value) >= 0 Then
                                    fldValue = DecodeText(fldValue)
                                End If

                                ' For files the same text is also stored as the file name.
                                If fld.ClassId = CUClass.File Then fld.Properties("filename").Value = fldValue

                                ' Am Anfang der Textfelder kommt manchmal HTML code <img ..><p> --> löschen!
                                fld.Properties("Value").Value = Utility.RemoveHtmlInsTag(fldValue)
                            End If

                        End If
                    Next
                End If

            End If

        Next


        ' Added even when no row was ticked or every ticked row was skipped.
        execScript = "<SCRIPT LANGUAGE=""JavaScript"">"
        execScript &= " window.opener.document.form1.submit(); "
        execScript &= " window.close(); "
        execScript &= "</SCRIPT>"

    End Sub


    Private Function getNameByIndex(ByVal idx As Integer) As String
        Dim retValue As String = ""


        Return retValue
    End Function


    ''' <summary>
    ''' Keys are grid cell indices starting at 1, e.g. 1 to "Title" and 2 to "Title (ln=2)". The
    ''' tooltip is preferred because BindGrid moved the raw column name there when it swapped in a
    ''' caption; without a tooltip the link text is still the raw name.
    ''' </summary>
    Private Sub GetIndexColumns(ByVal headerRow As GridViewRow)
        Dim row As ArrayList = New ArrayList

        Dim btn As LinkButton
        Dim iCol As Integer = 1

        DictColumnIndexNames = New Dictionary(Of Integer, String)

        'Alle Columns ausser the first
        For i As Integer = 1 To headerRow.Cells.Count - 1
            btn = headerRow.Cells(i).Controls(0)

            If btn.ToolTip = "" Then
                DictColumnIndexNames.Add(i, btn.Text)
            Else
                DictColumnIndexNames.Add(i, btn.ToolTip)
            End If
        Next
    End Sub

    ''' <summary>
    ''' After a filter change the old page number may not exist in the new result, so paging
    ''' restarts at 0. The grid has to be rebound because it keeps no data source between requests.
    ''' </summary>
    Protected Sub grdData_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles grdData.PageIndexChanging


        If SearchFilterChanged Then
            grdData.PageIndex = 0
        Else
            grdData.PageIndex = e.NewPageIndex
        End If


        BindGrid(SPName)
    End Sub

    ''' <summary>
    ''' The direction flips on every click regardless of column: starting at ascending, clicking
    ''' "Name" gives "Name DESC ", and clicking "City" next gives "City ASC ".
    ''' </summary>
    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grdData.Sorting

        If CurrentSortDirection.Trim.ToLower.Equals("asc") Then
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

    ''' <summary>
    ''' Rebinding applies the filter values that Page_Load already collected into searchFilters.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        If SearchFilterChanged Then
            grdData.PageIndex = 0
        End If
        BindGrid(SPName)
    End Sub

    ''' <summary>
    ''' Each pair is (variant column ordinal, base column ordinal). A row with Title "Hello" and a
    ''' DBNull "Title (ln=2)" ends with "Hello" in both.
    ''' </summary>
    Private Sub ReplaceNULLValuesInOtherLanguages(ByRef row As DataRow, columnsToReplaceWithDefaults As List(Of KeyValuePair(Of Integer, Integer)))
        If columnsToReplaceWithDefaults.Count > 0 Then
            For Each pair As KeyValuePair(Of Integer, Integer) In columnsToReplaceWithDefaults
                If IsDBNull(row(pair.Key)) Then 'these are the languages other than 0
                    row(pair.Key) = row(pair.Value)
                End If
            Next
        End If
    End Sub

    'The empty attributes wysiwyg = 1,4,5,6 option in a field indicates that its a free text field.
    Private Function DecodeText(ByVal str As String) As String
        ' Text without an [HTMLins] marker is returned unchanged; otherwise the Utility conversion
        ' runs on the whole string before the blocks are unescaped.
        Try
            If str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase) >= 0 Then
                str = Utility.EditorReplaceUmlaut(str, True)

                Dim pos As Integer = str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase)
                Dim pos2 As Integer = str.IndexOf("[/HTMLins]", StringComparison.OrdinalIgnoreCase)

                ' Each pass turns the first marked block into its unescaped inner text and
                ' searches again from the start, so nested or repeated blocks are handled one by
                ' one. The loop stops when no opening marker remains or the first closing marker
                ' does not come after it.
                While pos >= 0 AndAlso pos2 > pos
                    Dim wysiwygCode As String = str.Substring(pos, pos2 - pos)
                    wysiwygCode = wysiwygCode.Replace("< ", "<").Replace("&amp;", "&").Replace("&gt;", ">").Replace("&quot;", """").Replace("[HTMLins]", "").Replace("[/HTMLins]", "")
                    ' 10 is the length of "[/HTMLins]", so the closing tag is removed along
                    ' with the block. For example, "x[HTMLins]&gt;b[/HTMLins]" gives pos = 1
                    ' and pos2 = 15, removes 24 characters from position 1 and inserts ">b",
                    ' which yields "x>b".
                    str = str.Remove(pos, pos2 - pos + 10)
                    str = str.Insert(pos, wysiwygCode)

                    pos = str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase)
                    pos2 = str.IndexOf("[/HTMLins]", StringComparison.OrdinalIgnoreCase)
                End While
            End If
        Catch ex As Exception
            ' On an error only the message is logged and the text decoded so far is returned.
            DevLog.Write("LoadContainerData", "LoadContainerData.aspx.vb", "DecodeText()", ex.Message)
        End Try

        Return str
    End Function

End Class
