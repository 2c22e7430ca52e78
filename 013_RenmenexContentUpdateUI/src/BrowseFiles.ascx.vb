Imports System.Data
Imports System.IO
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate

Partial Public Class BrowseFiles
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Created and loaded in InitGrid from the image_id query value; both row-binding handlers read
    ''' its Web and Properties, so they only work while InitGrid is binding in the same request.
    ''' </summary>
    Dim CUObj As File
    Dim CUWeb As Obj
    Dim Folder As IO.DirectoryInfo
    Public strList As String
    Private strPath As String
    Private Lang As Integer
    Private strAbsoluteUri As String
    ''' <summary>
    ''' UI language id as a string; set to "0" first so the labelling object still gets a value when
    ''' the identity lookup throws.
    ''' </summary>
    Private MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling
    Dim myPage As fileupload 'Seite fileupload.aspx.vb
#Region "Web Form Designer generierter Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Diese Methode ist für den Web Form Designer erforderlich.
        'Das Bearbeiten mit dem Code-Editor ist nicht zulässig.
        InitializeComponent()
    End Sub

#End Region

    '#########################
    ' begin new SortGrid functions
    '#########################
    Public Property sortIndex() As Integer
        Get
            If Me.ViewState("_sortIndex_") IsNot Nothing Then
                Return Me.ViewState("_sortIndex_")
            Else
                Return 1
            End If

        End Get
        Set(ByVal value As Integer)
            Me.ViewState("_sortIndex_") = value
        End Set
    End Property

    ''' <summary>
    ''' Column name for the file-system grid's DataView sort; the default "Name" matches a column of
    ''' the table built in InitGrid.
    ''' </summary>
    Public Property sortExpression() As String
        Get
            If Me.ViewState("_sortExpression_") IsNot Nothing Then
                Return Me.ViewState("_sortExpression_").ToString
            Else
                Return "Name"
            End If
        End Get
        Set(ByVal value As String)
            Me.ViewState("_sortExpression_") = value
        End Set
    End Property

    ''' <summary>
    ''' Sort column for the database listing, passed with the direction to DBFiles.Load; shares
    ''' sortIndex and sortDirection with the file-system grid.
    ''' </summary>
    Public Property sortDBExpression() As String
        Get
            If Me.ViewState("_sortDBExpression_") IsNot Nothing Then
                Return Me.ViewState("_sortDBExpression_").ToString
            Else
                Return "Filename"
            End If
        End Get
        Set(ByVal value As String)
            Me.ViewState("_sortDBExpression_") = value
        End Set
    End Property

    ''' <summary>
    ''' Either "ASC" or "DESC"; the value is appended to the sort expressions and also used as the
    ''' header cell's CSS class.
    ''' </summary>
    Public Property sortDirection() As String
        Get
            If Me.ViewState("_sortDirection_") IsNot Nothing Then
                Return Me.ViewState("_sortDirection_").ToString
            Else
                Return "ASC"
            End If
        End Get
        Set(ByVal value As String)
            Me.ViewState("_sortDirection_") = value
        End Set
    End Property

    ''' <summary>
    ''' Caches the scanned file table in view state so sorting and paging postbacks can rebind
    ''' without reading the folder again; Nothing means the next InitGrid must rescan.
    ''' </summary>
    Public Property dataTableFiles() As DataTable
        Get
            If Me.ViewState("_dataTableFiles_") IsNot Nothing Then
                Return Me.ViewState("_dataTableFiles_")
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As DataTable)
            Me.ViewState("_dataTableFiles_") = value
        End Set
    End Property

    '#########################
    ' end new SortGrid functions
    '#########################


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        ' Labels are resolved in the mask language, while Lang below selects the content language
        ' of the loaded object.
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)
        Lang = UtilCommon.GetDefaultLanguage()
        ' A non-empty lang query value overrides the default language; it is converted to Integer
        ' implicitly.
        If Request.QueryString("lang") <> "" Then Lang = Request.QueryString("lang")
        ' Labels and list items are set only on the first request; on postbacks the controls keep
        ' them through view state, and re-inserting would duplicate the items.
        If Not Page.IsPostBack Then
            Labelling()
            InitList()
        End If
        ' The result count stays hidden until InitGrid runs, which sets it visible again.
        ResultInfo.Visible = False

    End Sub

    Private Sub Labelling()
        FileNameLabel.Text = CULabelling.getString("FilenameLabel")
        FileNameTextBox.ToolTip = CULabelling.getString("FilenameLabel")
        TypeDropDownList.ToolTip = CULabelling.getString("TypeLabel")
        SizeLabel.Text = CULabelling.getString("SizeLabel")
        SizeDropDownList.ToolTip = CULabelling.getString("SizeLabel")
        DateLabel.Text = CULabelling.getString("DateLabel")
        DateFromDropDownList.ToolTip = DateLabel.Text & " " & CULabelling.getString("FromLabel")
        DateToDropDownList.ToolTip = DateLabel.Text & " " & CULabelling.getString("ToLabel")
        SearchButton.Text = CULabelling.getString("SearchButton")
        SearchButton.ToolTip = CULabelling.getString("SearchButton")
        ResultTextLiteral.Text = CULabelling.getString("ResultGridLabel") & " "

        ' Column order here must match the grid markup: icon, file name, date, size, download, and
        ' for the database grid a sixth delete column.
        DocumentGrid.Columns(0).HeaderText = "" 'Aktion
        DocumentGrid.Columns(1).HeaderText = CULabelling.getString("FileLabel") 'File
        DocumentGrid.Columns(2).HeaderText = CULabelling.getString("DateLabel") 'Date
        DocumentGrid.Columns(3).HeaderText = CULabelling.getString("SizeLabel") 'Size
        DocumentGrid.Columns(4).HeaderText = "" 'Download

        DBDocumentGrid.Columns(0).HeaderText = "" 'Aktion
        DBDocumentGrid.Columns(1).HeaderText = CULabelling.getString("FileLabel") 'File
        DBDocumentGrid.Columns(2).HeaderText = CULabelling.getString("DateLabel") 'Date
        DBDocumentGrid.Columns(3).HeaderText = CULabelling.getString("SizeLabel") 'Size
        DBDocumentGrid.Columns(4).HeaderText = "" 'Download
        DBDocumentGrid.Columns(5).HeaderText = "" 'Delete

    End Sub

    ''' <summary>
    ''' Fills the filter lists; the size values "0" to "4" are the keys that InitGrid maps to byte
    ''' ranges, and the type values carry the leading dot used by the folder search pattern.
    ''' </summary>
    Private Sub InitList()
        'Size
        SizeDropDownList.Items.Insert(0, "-") '0
        SizeDropDownList.Items(0).Value = "0"
        SizeDropDownList.Items.Insert(1, "1-16 MB") '1
        SizeDropDownList.Items(1).Value = "1"
        SizeDropDownList.Items.Insert(2, "100 KB - 1 MB") '2
        SizeDropDownList.Items(2).Value = "2"
        SizeDropDownList.Items.Insert(3, "10-100 KB") '3
        SizeDropDownList.Items(3).Value = "3"
        SizeDropDownList.Items.Insert(4, "0-10 KB") '4
        SizeDropDownList.Items(4).Value = "4"

        'Type
        TypeDropDownList.Items.Insert(0, CULabelling.getString("TypeLabel"))
        TypeDropDownList.Items(0).Value = ""
        TypeDropDownList.Items.Insert(1, "pdf")
        TypeDropDownList.Items(1).Value = ".pdf"
        TypeDropDownList.Items.Insert(2, "doc")
        TypeDropDownList.Items(2).Value = ".doc"
        TypeDropDownList.Items.Insert(3, "dok")
        TypeDropDownList.Items(3).Value = ".dok"
        TypeDropDownList.Items.Insert(4, "dot")
        TypeDropDownList.Items(4).Value = ".dot"
        TypeDropDownList.Items.Insert(5, "mpt")
        TypeDropDownList.Items(5).Value = ".mpt"
        TypeDropDownList.Items.Insert(6, "ppt")
        TypeDropDownList.Items(6).Value = ".ppt"
        TypeDropDownList.Items.Insert(7, "xls")
        TypeDropDownList.Items(7).Value = ".xls"
        TypeDropDownList.Items.Insert(8, "xlt")
        TypeDropDownList.Items(8).Value = ".xlt"
        TypeDropDownList.Items.Insert(9, "zip")
        TypeDropDownList.Items(9).Value = ".zip"

        'Date From
        Dim i As Integer = 0
        ' Subtracting (day - 1) days gives the first of the current month; on the 15th it goes
        ' back 14 days.
        Dim rt As Date = Date.Now.AddDays(-(Date.Now.Day - 1))

        DateFromDropDownList.Items.Insert(0, CULabelling.getString("FromLabel"))
        ' This placeholder gives a lower bound far in the past, so the "from" filter does not
        ' exclude anything when no month is chosen.
        DateFromDropDownList.Items(0).Value = "01.01.1900"
        For i = 1 To 12
            DateFromDropDownList.Items.Insert(i, CULabelling.getString("Month" & rt.AddMonths(-i).Month.ToString() & "Label") & " " & rt.AddMonths(-i).Year.ToString())
            ' Item i holds the first day of the month i months back, so picking the third entry
            ' starts at the first of the month three months ago.
            DateFromDropDownList.Items(i).Value = rt.AddMonths(-i).ToShortDateString()
        Next


        'Date To
        Dim rty As Date = Date.Now.AddDays(-(Date.Now.Day - 1))

        DateToDropDownList.Items.Insert(0, CULabelling.getString("ToLabel"))
        ' The "to" placeholder lies five days in the future, so files created today still fall
        ' below the upper bound.
        DateToDropDownList.Items(0).Value = Date.Now.AddDays(5).ToShortDateString()
        For i = 1 To 12
            DateToDropDownList.Items.Insert(i, CULabelling.getString("Month" & rt.AddMonths(-i).Month.ToString() & "Label") & " " & rt.AddMonths(-i).Year.ToString())
            ' Item i holds the first day of the month after its label (i - 1 months back), so
            ' choosing the same month in both lists covers that whole month.
            DateToDropDownList.Items(i).Value = rt.AddMonths(-(i - 1)).ToShortDateString()
        Next
    End Sub

    ''' <summary>
    ''' Binds either the database listing or the folder listing, depending on the FileStore setting;
    ''' reloadFiles forces the folder to be scanned again instead of using the cached table.
    ''' </summary>
    Private Sub InitGrid(ByVal reloadFiles As Boolean)
        CUObj = New File
        CUObj.Load(Request.QueryString("image_id"))
        CUObj.LanguageCode = Lang
        CUWeb = CUObj.Web
        BrowsePathLegend.InnerText = CUObj.Properties("templatepath").Value
        ' The template path is both shown in the legend and mapped to a physical folder for the
        ' file-system branch.
        strPath = Server.MapPath(CUObj.Properties("templatepath").Value)
        Folder = New IO.DirectoryInfo(strPath)
        strAbsoluteUri = Request.Url.PathAndQuery.ToString().Replace("imgName=", "")

        '############
        If Utility.GetSettingValue("FileStore").ToLower() = "db" Then
            '############
            ' ab hier database storage

            Dim myDBFiles As New DBFiles
            myDBFiles.Deleted = False
            myDBFiles.Path = CUObj.Properties("templatepath").Value

            ' Default database sort, e.g. "Filename ASC".
            Dim sortExpression As String = Me.sortDBExpression & " " & Me.sortDirection
            If Not Page.IsPostBack Then
                If Request.QueryString("sort") <> "" Then
                    ' A sort value from the query string is taken only on the first load; dashes
                    ' become spaces, so "Filename-DESC" becomes "Filename DESC", and it is used
                    ' only when it consists of letters, digits, underscores, spaces and commas.
                    Dim requestedSort As String = Request.QueryString("sort").Replace("-", " ")
                    If System.Text.RegularExpressions.Regex.IsMatch(requestedSort, "^[A-Za-z0-9_ ,]+$") Then
                        sortExpression = requestedSort
                    End If
                End If
            End If
            Dim lista As New List(Of System.IO.FileInfo)
            Dim sqlWhere As String = ""

            If FileNameTextBox.Text <> "" Then
                ' Quotes are doubled and the user's * wildcard becomes the SQL % wildcard, so
                ' "rep*" matches names starting with "rep".
                sqlWhere &= " AND filename like '" & FileNameTextBox.Text.Replace("'", "''").Replace("*", "%") & "'"
            End If
            If TypeDropDownList.SelectedValue <> "" Then
                ' The stored file type has no dot, so ".pdf" from the list becomes "pdf".
                sqlWhere &= " AND filetype = '" & Replace(TypeDropDownList.SelectedValue, ".", "").Replace("'", "''") & "'"
            End If
            If SizeDropDownList.SelectedValue <> "0" Then
                Dim sizefrom As Integer = 0
                Dim sizeto As Integer = 0
                ' Same byte ranges as the folder branch; the bounds are exclusive, so a file of
                ' exactly 10000 bytes matches neither size 3 nor size 4.
                Select Case SizeDropDownList.SelectedValue
                    Case "1"
                        sizefrom = 1000000
                        sizeto = 16000000
                    Case "2"
                        sizefrom = 100000
                        sizeto = 1000000
                    Case "3"
                        sizefrom = 10000
                        sizeto = 100000
                    Case "4"
                        sizefrom = 0
                        sizeto = 10000
                End Select
                sqlWhere &= " AND (size > " & sizefrom.ToString() & " AND size < " & sizeto.ToString() & ") "
            End If
            If DateFromDropDownList.SelectedValue <> "" Then
                ' Style 104 makes SQL Server read the date as dd.mm.yyyy, the form of the
                ' "01.01.1900" placeholder.
                sqlWhere &= " AND (CreationDate > convert(datetime,'" & DateFromDropDownList.SelectedValue.Replace("'", "''") & "',104))"
            End If
            If DateToDropDownList.SelectedValue <> "" Then
                sqlWhere &= " AND (CreationDate < convert(datetime,'" & DateToDropDownList.SelectedValue.Replace("'", "''") & "',104))"
            End If

            myDBFiles.Load(CUObj.Properties("templatepath").Value, sortExpression, "", sqlWhere)

            DBDocumentGrid.PageSize = 20
            DBDocumentGrid.DataSource = myDBFiles
            DBDocumentGrid.DataBind()

            ' The count shown is the number of loaded records, not the size of the current page.
            ResultValueLiteral.Text = myDBFiles.Count.ToString

            '############
            ' ab hier file system storage
        Else
            Dim tbl As DataTable
            Dim dataView As DataView

            ' The folder is scanned only when no table is cached or a new search was started; sort
            ' and page changes reuse the stored table.
            If (dataTableFiles Is Nothing) Or reloadFiles Then
                'Filter
                Dim lista As List(Of FileInfo) = New List(Of FileInfo)()
                Dim DownloadFile As Boolean = True
                Dim FiltreKriterium As String = ""
                If FileNameTextBox.Text <> "" Then
                    ' Name and type combine into one search pattern: "report" with ".pdf" gives
                    ' "*report*.pdf", type alone gives "*.pdf".
                    FiltreKriterium &= "*" & FileNameTextBox.Text & "*"
                End If

                If TypeDropDownList.SelectedValue <> "" Then
                    If FiltreKriterium = "" Then
                        FiltreKriterium = "*"
                    End If
                    FiltreKriterium &= TypeDropDownList.SelectedValue
                End If

                Dim strFiles As FileInfo()
                If FiltreKriterium <> "" Then
                    strFiles = Folder.GetFiles(FiltreKriterium)
                Else
                    strFiles = Folder.GetFiles()
                End If

                Dim sizefrom As Long = 0
                ' Without a size choice the range is 0 to 999999999 bytes, and the comparisons
                ' below are exclusive.
                Dim sizeto As Long = 999999999

                If SizeDropDownList.SelectedValue <> "0" Then
                    Select Case SizeDropDownList.SelectedValue
                        Case "1"
                            sizefrom = 1000000
                            sizeto = 16000000
                        Case "2"
                            sizefrom = 100000
                            sizeto = 1000000
                        Case "3"
                            sizefrom = 10000
                            sizeto = 100000
                        Case "4"
                            sizefrom = 0
                            sizeto = 10000
                    End Select
                End If

                tbl = New DataTable()
                tbl.Columns.Add("Name", GetType(String))
                ' These column names are the ones the DataView sort and DocumentsGrid_RowDataBound
                ' refer to.
                tbl.Columns.Add("Length", GetType(Integer))
                tbl.Columns.Add("CreationTime", GetType(DateTime))

                ' The disabled-file check is possible only when the control sits on a fileupload
                ' page; elsewhere myPage stays Nothing and no file is excluded for that reason.
                If myPage Is Nothing Then
                    If TypeOf (Me.Page) Is fileupload Then
                        myPage = DirectCast(Me.Page, fileupload)
                    End If
                End If

                ' Each file passes the size, date and disabled checks in turn; any failing check
                ' clears DownloadFile and skips the later ones.
                For Each File As FileInfo In strFiles
                    If File.Length < sizefrom Then
                        DownloadFile = False
                    End If
                    If File.Length > sizeto Then
                        DownloadFile = False
                    End If

                    If DownloadFile = True Then
                        If DateFromDropDownList.SelectedValue <> "" Or DateToDropDownList.SelectedValue <> "" Then
                            ' Both bounds are converted whenever either list has a value; the
                            ' creation time must lie strictly between them.
                            Dim datefrom As DateTime = Convert.ToDateTime(DateFromDropDownList.SelectedValue)
                            Dim dateto As DateTime = Convert.ToDateTime(DateToDropDownList.SelectedValue)

                            If File.CreationTime > datefrom And File.CreationTime < dateto Then
                                DownloadFile = True
                            Else
                                DownloadFile = False
                            End If
                        End If
                    End If

                    If DownloadFile = True Then
                        ' check disabled ones
                        If Not myPage Is Nothing Then
                            If myPage.IsDisabledFile(File.Name) Then
                                DownloadFile = False
                            Else
                                DownloadFile = True
                            End If
                        End If

                    End If

                    If DownloadFile = True Then
                        'Check valid for Download
                        tbl.Rows.Add(File.Name, File.Length, File.CreationTime)
                    End If
                    ' The flag is reset here so a file excluded in one pass does not affect the
                    ' next file.
                    DownloadFile = True
                Next

                dataTableFiles = tbl
                ' A new result set starts on the first page, because the old page index may exceed
                ' the new page count.
                DocumentGrid.PageIndex = 0
            Else
                tbl = dataTableFiles
            End If

            dataView = tbl.DefaultView
            ' For example "Length DESC" sorts the cached table by size, largest first, before
            ' paging.
            dataView.Sort = Me.sortExpression & " " & Me.sortDirection
            DocumentGrid.PageSize = 20
            DocumentGrid.DataSource = dataView
            DocumentGrid.DataBind()

            ResultValueLiteral.Text = dataView.Count.ToString

        End If
        ResultInfo.Visible = True
    End Sub

    ''' <summary>
    ''' Renders one file row; the icon and file-name cells call the page's changeURL script with the
    ''' current URL plus imgName, and the last cell links to the file on the template server.
    ''' </summary>
    Protected Sub DocumentsGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGrid.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim dataRow As Data.DataRowView

            dataRow = e.Row.DataItem
            e.Row.Cells(0).Attributes.Add("onclick", "changeURL('" + JsString(strAbsoluteUri + "&imgName=" & dataRow("Name").ToString) & "')")
            ' The extension is the text after the last dot; a name without a dot yields the whole
            ' name, which FileIconTest then maps to the default icon.
            e.Row.Cells(0).Text = "<img align=""bottom"" src=""img/filetype/" & FileIconTest(dataRow("Name").ToString.Substring(dataRow("Name").ToString.LastIndexOf(".") + 1)) & ".gif""  border=""0"" class=""none"" />"
            e.Row.Cells(1).Attributes.Add("onclick", "changeURL('" + JsString(strAbsoluteUri + "&imgName=" & dataRow("Name").ToString) & "')")
            ' Names longer than 60 characters are cut to 60 and followed by "...", encoded so the
            ' text cannot form markup.
            If dataRow("Name").ToString.Length > 60 Then
                e.Row.Cells(1).Text = Server.HtmlEncode(dataRow("Name").ToString.Substring(0, 60)) & "..."
            Else
                e.Row.Cells(1).Text = Server.HtmlEncode(dataRow("Name").ToString)
            End If

            e.Row.Cells(2).Text = Convert.ToDateTime(dataRow("CreationTime")).ToShortDateString()
            ' Bytes divided by 1000 and rounded with CInt, so 1500 bytes shows as "2 kb" and 400
            ' bytes as "0 kb".
            e.Row.Cells(3).Text = CInt(CInt(dataRow("Length")) / 1000) & " kb"
            e.Row.Cells(4).Text = "<a href=""" & CUObj.Web.TemplateServer & CUObj.Properties("Templatepath").Value & Server.HtmlEncode(dataRow("Name").ToString) & """ target=""_blank"">" & CULabelling.getString("DownloadLabel") & "</a>"
        End If
    End Sub

    ''' <summary>
    ''' The database variant binds DBFile items instead of DataRowView rows and adds a delete link,
    ''' which reloads the page with delete=true.
    ''' </summary>
    Protected Sub DBDocumentGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DBDocumentGrid.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim myDBFiles As DBFile

            myDBFiles = e.Row.DataItem
            e.Row.Cells(0).Attributes.Add("onclick", "changeURL('" + JsString(strAbsoluteUri + "&imgName=" + myDBFiles.Filename) + "')")
            e.Row.Cells(0).Text = "<img align=""bottom"" src=""img/filetype/" & FileIconTest(myDBFiles.Filetype) & ".gif""  border=""0"" class=""none"" />"
            e.Row.Cells(1).Attributes.Add("onclick", "changeURL('" + JsString(strAbsoluteUri + "&imgName=" + myDBFiles.Filename) + "')")
            If myDBFiles.Filename.Length > 60 Then
                e.Row.Cells(1).Text = Server.HtmlEncode(myDBFiles.Filename.Substring(0, 60)) & "..."
            Else
                e.Row.Cells(1).Text = Server.HtmlEncode(myDBFiles.Filename)
            End If

            e.Row.Cells(2).Text = myDBFiles.CreationDate.ToShortDateString()
            e.Row.Cells(3).Text = CInt(myDBFiles.Size / 1000) & " kb"
            ' Downloads go through GetFile.ashx with the object id and the URL-encoded file name
            ' rather than a direct path.
            e.Row.Cells(4).Text = "<a href=""GetFile.ashx?obj=" & CUObj.Id & "&filename=" & Server.UrlEncode(myDBFiles.Filename) & """" & " target=""_blank"">" & CULabelling.getString("DownloadLabel") & "</a>"
            ' The URL is escaped for JavaScript first and then HTML-encoded, because the script
            ' sits inside an href attribute.
            e.Row.Cells(5).Text = "<a href=""javascript:changeURL('" + Server.HtmlEncode(JsString(strAbsoluteUri + "&imgName=" + myDBFiles.Filename + "&delete=true")) + "')"">" & CULabelling.getString("DeleteButton") & "</a>"
        End If
    End Sub

    Protected Sub SearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        ' Passing True rebuilds the cached table from the folder with the current filter values.
        InitGrid(True)
    End Sub

    ''' <summary>
    ''' Maps an extension to an icon name from a fixed list, ignoring case and surrounding spaces: "
    ''' PDF" gives "pdf", while "txt" or an empty value gives the default "dok".
    ''' </summary>
    Function FileIconTest(ByVal FileType As String) As String
        Dim strIcon As String = "dok"
        If FileType <> "" Then
            Dim i As Integer
            Dim StrString As String = "vcard,doc,dok,dot,eps,gif,jpg,pdf,ppt,tif,xls,xlt,mpt,xml,zip"
            Dim Tokens As String() = StrString.Split(",".ToCharArray())
            For i = 0 To UBound(Tokens)
                If Tokens(i) = LCase(FileType.Trim()) Then
                    strIcon = Tokens(i)
                    Exit For
                End If
            Next
        End If

        Return strIcon
    End Function

    ''' <summary>
    ''' Backslashes are escaped first so the backslashes added by the later replacements are not
    ''' doubled; "O'Neil" becomes "O\'Neil", and &lt;, &gt; and % become \x escapes.
    ''' </summary>
    Private Function JsString(ByVal value As String) As String
        Return value.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace("<", "\x3c").Replace(">", "\x3e").Replace("%", "\x25").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function


    '=============================
    ' begin new sortGrid functions
    '=============================
    Protected Sub DocumentGrid_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGrid.RowCreated
        ' Marks the sorted header cell with "ASC" or "DESC" as its CSS class; it runs when the
        ' header row is created, after the sort handler has stored the new values.
        If (e.Row.RowType = DataControlRowType.Header) Then
            If String.Empty <> sortExpression Then
                e.Row.Cells(sortIndex).CssClass = sortDirection
            End If
        End If
    End Sub

    Protected Sub DocumentGrid_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles DocumentGrid.Sorting
        ' Sort expressions from the grid columns have the form "<index> <column>", e.g. "2
        ' CreationTime" gives index 2 and column "CreationTime".
        Dim sort() As String = e.SortExpression.Split(" "c)
        Dim sort1 As String = sort(1)

        If e.SortExpression <> String.Empty Then
            ' Clicking the column that is already sorted flips the direction; another column
            ' starts ascending.
            If sort1 = sortExpression Then
                If sortDirection = "DESC" Then
                    sortDirection = "ASC"
                Else
                    sortDirection = "DESC"
                End If
            Else
                sortDirection = "ASC"
            End If
        End If
        sortIndex = Convert.ToInt32(e.SortExpression.Split(" "c)(0))
        sortExpression = sort1

        ' False reuses the cached table, so only the sort order changes and the folder is not read
        ' again.
        InitGrid(False)
    End Sub

    Protected Sub DocumentGrid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles DocumentGrid.PageIndexChanging
        ' The new index is set before rebinding; InitGrid keeps it because it only resets the page
        ' on a rescan.
        DocumentGrid.PageIndex = e.NewPageIndex
        InitGrid(False)
    End Sub

    'DB
    Protected Sub DBDocumentGrid_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DBDocumentGrid.RowCreated
        If (e.Row.RowType = DataControlRowType.Header) Then
            If String.Empty <> sortDBExpression Then
                e.Row.Cells(sortIndex).CssClass = sortDirection
            End If
        End If
    End Sub


    Protected Sub DBDocumentGrid_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles DBDocumentGrid.Sorting
        ' The index is stored before the comparison; the column name is compared with
        ' sortDBExpression, not with the file-system sortExpression.
        sortIndex = Convert.ToInt32(e.SortExpression.Split(" "c)(0))
        Dim sort1 As String = e.SortExpression.Split(" "c)(1)

        If e.SortExpression <> String.Empty Then
            If sort1 = sortDBExpression Then
                If sortDirection = "DESC" Then
                    sortDirection = "ASC"
                Else
                    sortDirection = "DESC"
                End If
            Else
                sortDirection = "ASC"
            End If
        End If
        sortDBExpression = sort1
        InitGrid(False)
    End Sub

    Protected Sub DBDocumentGrid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles DBDocumentGrid.PageIndexChanging
        DBDocumentGrid.PageIndex = e.NewPageIndex
        ' The database branch ignores reloadFiles and queries the records again on every page
        ' change.
        InitGrid(False)
    End Sub

    '=============================
    ' end new sortGrid functions
    '=============================


    Public Sub Refresh()
        ' Clearing the cache makes the next InitGrid call scan the folder again even when
        ' reloadFiles is False.
        Me.dataTableFiles = Nothing
    End Sub

End Class
