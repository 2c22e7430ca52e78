' Shows a paged, sortable list of workflow runs that can be filtered by workflow, contact, object
' id, free text, start and end date ranges and a debug-info flag. On the first request, Page_Load
' checks the page permission, fills the workflow and contact dropdowns, and binds page 0 sorted by
' start date descending. Every later rebind (search, header click, pager change) goes through
' BindWorkflowInfo, which calls a stored procedure and then writes the page, sort field and
' direction to the paginator. Header binding reads those values back to build sort links whose
' CommandArgument ItemCommand decodes on click, so the paginator carries the list state between
' these methods.
Imports System.Web.UI.WebControls
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports System.Web.UI
Imports System.Web
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports Renmenex.Labelling
Public Class WorkflowOverviewUserControl
    Inherits System.Web.UI.UserControl

    Protected WithEvents lblObjectID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtObjectID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWorkflow As Global.System.Web.UI.WebControls.Label
    Protected WithEvents drpWorkFlow As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblContact As Global.System.Web.UI.WebControls.Label
    Protected WithEvents drpContact As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblFromDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFromStartDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents lblBis1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtToStartDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents lblToDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFromEndDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtToEndDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents lblSearchFor As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSearchFor As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkIsNotNullDebugInfo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblIsNotNullDebugInfo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Holds the current page, sort field, sort direction and page size. BindWorkflowInfo writes
    ''' them, and the header row and the page-change handler read them back.
    ''' </summary>
    Protected WithEvents pagWorkflowList As Paginator
    Protected WithEvents repWorkFlow As Global.System.Web.UI.WebControls.Repeater

    ''' <summary>
    ''' Created anew in Page_Load on each visible request and Nothing before that, so every method
    ''' that calls getString must run after Page_Load.
    ''' </summary>
    Private CULabelling As Labelling.Labelling


    ''' <summary>
    ''' Runs on every load, postbacks included, so the static captions are always reset to the
    ''' current UI language.
    ''' </summary>
    Private Sub SetLabelling()
        lblWorkflow.Text = CULabelling.getString("WorkflowLabel")
        btnSearch.Text = CULabelling.getString("SearchLabel")
        lblContact.Text = CULabelling.getString("UserLabel")
        lblFromDate.Text = CULabelling.getString("StartDateLabel")
        lblToDate.Text = CULabelling.getString("EndDateLabel")
        lblSearchFor.Text = CULabelling.getString("InfoLabel")
        lblObjectID.Text = CULabelling.getString("ObjectIDLabel")
        lblIsNotNullDebugInfo.Text = CULabelling.getString("IsNotNullDebugInfoLabel")

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A hidden control skips all work, including creating CULabelling, so nothing that needs
        ' labels can run for it in that request.
        If Visible = False Then
            Exit Sub
        End If

        Dim langId As Integer = Renmenex.ContentUpdate.Identity.UILanguageId
        ' Labelling ...

        CULabelling = New Renmenex.Labelling.Labelling(langId)

        SetLabelling()

        ' The dropdowns are filled and the list is bound only on the first request. On postbacks
        ' the existing dropdown items and selections stay as they are, so the chosen filters
        ' survive.
        If Page.IsPostBack = False Then

            Dim pageAll As Integer = 0
            ' A missing or non-numeric page_id leaves pageAll at 0, and the permission check is
            ' made with that value.
            Integer.TryParse(Request.QueryString("page_id"), pageAll)

            If Utility.CheckPermission(pageAll) = True Then
                LoadSearchConditions()
                BindWorkflowInfo(0, "WORKFLOWINFO.startdate", "DESC")
            Else
                ' Passing False does not end the response at once, so the Return is what stops
                ' further work in this handler.
                Response.Redirect("start.aspx", False)
                Return
            End If

        End If
    End Sub
    ''' <summary>
    ''' Click handler for the header sort links. Their CommandArgument was built by MakeSortItem
    ''' during header binding.
    ''' </summary>
    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As LinkButton = CType(sender, LinkButton)
        ItemCommand(target.CommandArgument)
    End Sub

    ''' <summary>
    ''' A new search always starts at page 0 with the default start-date-descending order, dropping
    ''' any sort the user had picked.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
        BindWorkflowInfo(0, "WORKFLOWINFO.startdate", "DESC")
    End Sub

    Private Sub ItemCommand(ByVal cmdArg As String)
        ' Expects three '|'-separated parts: page index, encoded sort field and encoded direction,
        ' as written by MakeSortItem.
        Dim [paramarray]() As String = cmdArg.Split(CType("|", Char))
        Dim iPageIndex As Integer = 0
        ' A page part that is not numeric leaves the index at 0.
        Integer.TryParse([paramarray](0), iPageIndex)

        ' The decoded values are not checked here. BindWorkflowInfo maps a field outside
        ' SortFields to the start date column and any direction but ASC to DESC.
        Dim sortField As String = Utility.Base64Decode2([paramarray](1))
        Dim sortDirection As String = Utility.Base64Decode2([paramarray](2))

        BindWorkflowInfo(iPageIndex, sortField, sortDirection)
    End Sub

    ''' <summary>
    ''' Changing the page keeps the sort the paginator already holds.
    ''' </summary>
    Private Sub pagWorkflowList_onPageIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pagWorkflowList.onPageIndexChanged
        BindWorkflowInfo(pagWorkflowList._CurrentPage, pagWorkflowList._SortField, pagWorkflowList._SortDirection)
    End Sub

    ''' <summary>
    ''' For data rows, fills each literal from its column and leaves a literal untouched when its
    ''' column is DBNull. For the header row, builds the sortable column links from the paginator's
    ''' current state.
    ''' </summary>
    Protected Sub repWorkFlow_OnItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles repWorkFlow.ItemDataBound
        Dim l As Literal = Nothing
        Dim strWorkflowName As String = ""
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim rowv As DataRowView = CType(e.Item.DataItem, DataRowView)

            If Convert.IsDBNull(rowv.Row("obj_id")) = False Then
                l = CType(e.Item.FindControl("ltrObjID"), Literal)
                l.Text = rowv.Row("obj_id").ToString()
            End If

            If Convert.IsDBNull(rowv.Row("name")) = False Then
                ' strWorkflowName stays empty when the name is DBNull, so ShowInfo then receives
                ' an encoded empty string.
                strWorkflowName = rowv.Row("name").ToString()
                l = CType(e.Item.FindControl("ltrWorkflowName"), Literal)
                l.Text = strWorkflowName
            End If

            If Convert.IsDBNull(rowv.Row("running")) = False Then
                l = CType(e.Item.FindControl("ltrStatus"), Literal)
                l.Text = rowv.Row("running").ToString
            End If

            If Convert.IsDBNull(rowv.Row("startdate")) = False Then
                l = CType(e.Item.FindControl("ltrStartDate"), Literal)
                ' Printed as day.month.four-digit-year and 24-hour time with seconds, independent
                ' of the UI language.
                Dim dstartdate As DateTime = CDate(rowv.Row("startdate"))
                l.Text = dstartdate.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            If Convert.IsDBNull(rowv.Row("enddate")) = False Then
                l = CType(e.Item.FindControl("ltrEndDate"), Literal)
                Dim denddate As DateTime = CDate(rowv.Row("enddate"))
                l.Text = denddate.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            If Convert.IsDBNull(rowv.Row("username")) = False Then
                l = CType(e.Item.FindControl("ltrContactName"), Literal)
                l.Text = rowv.Row("username").ToString()
            End If

            If Convert.IsDBNull(rowv.Row("contact_id")) = False Then
                l = CType(e.Item.FindControl("ltrContactID"), Literal)
                l.Text = rowv.Row("contact_id").ToString()
            End If

            If Convert.IsDBNull(rowv.Row("firstname")) = False Then
                l = CType(e.Item.FindControl("ltrFirstName"), Literal)
                l.Text = rowv.Row("firstname").ToString()
            End If

            If Convert.IsDBNull(rowv.Row("surname")) = False Then
                l = CType(e.Item.FindControl("ltrLastName"), Literal)
                l.Text = rowv.Row("surname").ToString()
            End If

            Dim lnkInfo As HtmlControls.HtmlAnchor = Nothing
            lnkInfo = CType(e.Item.FindControl("lnkInfo"), HtmlControls.HtmlAnchor)
            lnkInfo.InnerText = CULabelling.getString("DetailsLabel")
            lnkInfo.HRef = "#"
            ' The link runs client-side ShowInfo with the row's workflowInfo_id, the UI language
            ' id and the encoded workflow name. The name is passed encoded rather than as raw text
            ' inside the quoted script argument. A DBNull workflowInfo_id formats as an empty
            ' string.
            lnkInfo.Attributes.Add("onclick", String.Format("javascript:ShowInfo('{0}', '{1}', '{2}');", rowv.Row("workflowInfo_id"), Renmenex.ContentUpdate.Identity.UILanguageId, Utility.Base64Encode(strWorkflowName)))

            Dim tr As HtmlControls.HtmlTableRow = CType(e.Item.FindControl("trRow"), HtmlControls.HtmlTableRow)
            ' Only alternating rows get the altrow class; normal rows keep the markup's styling.
            If e.Item.ItemType = ListItemType.AlternatingItem Then
                tr.Attributes.Add("class", "altrow")
            End If

        ElseIf e.Item.ItemType = ListItemType.Header Then
            ' The header binds during DataBind in BindWorkflowInfo, after the paginator has
            ' received the new page and sort. The arrows and links therefore show the sort just
            ' applied.
            Dim curPageIndex As Integer = pagWorkflowList._CurrentPage
            Dim currSortField As String = pagWorkflowList._SortField
            Dim currSortDirection As String = pagWorkflowList._SortDirection
            Dim link As LinkButton = CType(e.Item.FindControl("lnkObjID"), LinkButton)
            MakeSortItem(link, curPageIndex, "WORKFLOWINFO.obj_id", currSortField, currSortDirection, "ObjectIDLabel")

            link = CType(e.Item.FindControl("lnkWorkFlowName"), LinkButton)
            MakeSortItem(link, curPageIndex, "WORKFLOW.name", currSortField, currSortDirection, "WorkflowLabel")

            link = CType(e.Item.FindControl("lnkStatus"), LinkButton)
            MakeSortItem(link, curPageIndex, "WORKFLOWINFO.running", currSortField, currSortDirection, "RunningLabel")

            link = CType(e.Item.FindControl("lnkStartDate"), LinkButton)
            MakeSortItem(link, curPageIndex, "WORKFLOWINFO.startdate", currSortField, currSortDirection, "StartDateLabel")

            link = CType(e.Item.FindControl("lnkEndDate"), LinkButton)
            MakeSortItem(link, curPageIndex, "WORKFLOWINFO.enddate", currSortField, currSortDirection, "EndDateLabel")

            link = CType(e.Item.FindControl("lnkContactName"), LinkButton)
            MakeSortItem(link, curPageIndex, "CU_CONTACT.username", currSortField, currSortDirection, "UserLabel")

            link = CType(e.Item.FindControl("lnkContactID"), LinkButton)
            MakeSortItem(link, curPageIndex, "WORKFLOWINFO.contact_id", currSortField, currSortDirection, "ContactIDLabel")

            link = CType(e.Item.FindControl("lnkFirstName"), LinkButton)
            MakeSortItem(link, curPageIndex, "NL_CONTACT.firstname", currSortField, currSortDirection, "FirstNameLabel")

            link = CType(e.Item.FindControl("lnkLastName"), LinkButton)
            MakeSortItem(link, curPageIndex, "NL_CONTACT.surname", currSortField, currSortDirection, "LastNameLabel")
        End If

    End Sub
    ''' <summary>
    ''' Builds one header link so that clicking it sorts by sortField while staying on the current
    ''' page. On the active column it flips the direction and adds an arrow span. Example: the list
    ''' is sorted by WORKFLOWINFO.startdate ASC. The start date link then gets direction DESC and a
    ''' span with sortdir "down". Every other column gets ASC with no arrow.
    ''' </summary>
    Private Sub MakeSortItem(ByVal link As LinkButton, ByVal pageIndex As Integer, ByVal sortField As String, _
                             ByVal currSortField As String, ByVal currSortDirection As String, ByVal label As String)
        Dim sDirection As String = "ASC"
        Dim HeaderName As String = CULabelling.getString(label)
        ' Compared without case, so a stored field that differs only in casing still marks this
        ' column as active.
        If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            If currSortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                sDirection = "DESC"
                HeaderName += "<span sortdir=""down"" id=""asc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            Else
                HeaderName += "<span sortdir=""up"" id=""desc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            End If
        End If
        link.Text = HeaderName
        ' The format must match the split in ItemCommand: index, then encoded field, then encoded
        ' direction.
        link.CommandArgument = String.Format("{0}|{1}|{2}", pageIndex, Utility.Base64Encode(sortField), Utility.Base64Encode(sDirection))
    End Sub

    ''' <summary>
    ''' The nine sortable columns, the same ones the header offers. NormalizeSortField only passes
    ''' these exact strings to the stored procedure as the sort expression.
    ''' </summary>
    Private Shared ReadOnly SortFields() As String = {"WORKFLOWINFO.obj_id", "WORKFLOW.name", "WORKFLOWINFO.running", _
                                                       "WORKFLOWINFO.startdate", "WORKFLOWINFO.enddate", "CU_CONTACT.username", _
                                                       "WORKFLOWINFO.contact_id", "NL_CONTACT.firstname", "NL_CONTACT.surname"}

    ''' <summary>
    ''' Returns the listed spelling of a matching field, whatever its input casing. An unknown value
    ''' or Nothing falls back to the start date column.
    ''' </summary>
    Private Function NormalizeSortField(ByVal sortField As String) As String
        For Each field As String In SortFields
            If String.Equals(field, sortField, StringComparison.OrdinalIgnoreCase) Then
                Return field
            End If
        Next
        Return "WORKFLOWINFO.startdate"
    End Function

    ''' <summary>
    ''' Only a case-insensitive "ASC" stays ascending. Anything else, including Nothing or an empty
    ''' string, becomes DESC.
    ''' </summary>
    Private Function NormalizeSortDirection(ByVal sortDirection As String) As String
        If String.Equals(sortDirection, "ASC", StringComparison.OrdinalIgnoreCase) Then
            Return "ASC"
        End If
        Return "DESC"
    End Function

    ''' <summary>
    ''' Runs the paged search with the current filter controls, then stores the page and sort on the
    ''' paginator and binds the repeater and pager. Every listing path in the control ends here.
    ''' </summary>
    Private Sub BindWorkflowInfo(ByVal pageIndex As Integer, ByVal sortField As String, ByVal sortDirection As String)

        ' Normalizing first means the paginator and the header links only ever hold listed fields
        ' and ASC or DESC.
        sortField = NormalizeSortField(sortField)
        sortDirection = NormalizeSortDirection(sortDirection)

        Dim oRow As DataRow = Nothing
        Dim sqlConn As SqlConnection = Nothing
        Dim rdr As IDataReader = Nothing

        Try
            sqlConn = New SqlConnection(Utility.ConnString)
            sqlConn.Open()

            Dim sqlcmd As SqlCommand = Utility.CreateCommand(sqlConn, "udsp_CU_Get_WorkFlowInfos")

            ' The empty value belongs to the "--Select--" item that LoadWorkflow inserts, so it
            ' means "no workflow filter".
            If drpWorkFlow.SelectedValue = "" Then
                Utility.AddInputParameter(sqlcmd, "@workflow_id", Nothing)
            Else
                Utility.AddInputParameter(sqlcmd, "@workflow_id", drpWorkFlow.SelectedValue)
            End If

            If drpContact.SelectedValue = "" Then
                Utility.AddInputParameter(sqlcmd, "@contact_id", Nothing)
            Else
                Utility.AddInputParameter(sqlcmd, "@contact_id", drpContact.SelectedValue)
            End If

            ' Input is trimmed, so a value of only spaces counts as no filter.
            If txtObjectID.Text.Trim = "" Then
                Utility.AddInputParameter(sqlcmd, "@object_id", Nothing)
            Else
                Utility.AddInputParameter(sqlcmd, "@object_id", txtObjectID.Text.Trim)
            End If

            If txtSearchFor.Text.Trim = "" Then
                Utility.AddInputParameter(sqlcmd, "@searchFor", Nothing)
            Else
                Utility.AddInputParameter(sqlcmd, "@searchFor", txtSearchFor.Text.Trim)
            End If

            ' Accepts a day.month date with either a two- or four-digit year and nothing else,
            ' such as a time part.
            Dim formats() As String = {"dd.MM.yy", "dd.MM.yyyy"}

            If txtFromStartDate.Value <> "" Then
                Dim result As DateTime
                ' A Nothing provider uses the current culture. The return value is ignored: a
                ' failed parse leaves result at DateTime.MinValue, which the next line tests.
                ' Invalid text is sent as no filter and the box is cleared, so the user sees the
                ' value was dropped.
                DateTime.TryParseExact(txtFromStartDate.Value, formats, Nothing, _
                                       Globalization.DateTimeStyles.None, result)
                If result = DateTime.MinValue Then
                    Utility.AddInputDateParameter(sqlcmd, "@fromStartDate", Nothing)
                    txtFromStartDate.Value = ""
                Else
                    Utility.AddInputDateParameter(sqlcmd, "@fromStartDate", result)
                End If
            Else
                ' An empty box goes through AddInputParameter, while rejected text goes through
                ' AddInputDateParameter, both with Nothing.
                Utility.AddInputParameter(sqlcmd, "@fromStartDate", Nothing)
            End If

            If txtToStartDate.Value <> "" Then
                Dim result As DateTime
                DateTime.TryParseExact(txtToStartDate.Value, formats, Nothing, _
                                       Globalization.DateTimeStyles.None, result)
                If result = DateTime.MinValue Then
                    Utility.AddInputDateParameter(sqlcmd, "@toStartDate", Nothing)
                    txtToStartDate.Value = ""
                Else
                    Utility.AddInputDateParameter(sqlcmd, "@toStartDate", result)
                End If
            Else
                Utility.AddInputParameter(sqlcmd, "@toStartDate", Nothing)
            End If

            If txtFromEndDate.Value <> "" Then
                Dim result As DateTime
                DateTime.TryParseExact(txtFromEndDate.Value, formats, Nothing, _
                                       Globalization.DateTimeStyles.None, result)
                If result = DateTime.MinValue Then
                    Utility.AddInputDateParameter(sqlcmd, "@fromEndDate", Nothing)
                    txtFromEndDate.Value = ""
                Else
                    Utility.AddInputDateParameter(sqlcmd, "@fromEndDate", result)
                End If
            Else
                Utility.AddInputParameter(sqlcmd, "@fromEndDate", Nothing)
            End If

            If txtToEndDate.Value <> "" Then
                Dim result As DateTime
                DateTime.TryParseExact(txtToEndDate.Value, formats, Nothing, _
                                       Globalization.DateTimeStyles.None, result)
                If result = DateTime.MinValue Then
                    Utility.AddInputDateParameter(sqlcmd, "@toEndDate", Nothing)
                    txtToEndDate.Value = ""
                Else
                    Utility.AddInputDateParameter(sqlcmd, "@toEndDate", result)
                End If
            Else
                Utility.AddInputParameter(sqlcmd, "@toEndDate", Nothing)
            End If

            ' Sends the requesting user's id, so the procedure receives who is asking along with
            ' the filters.
            Utility.AddInputParameter(sqlcmd, "@login", Utility.UserID(Request))
            Utility.AddInputParameter(sqlcmd, "@PageIndex", pageIndex)
            Utility.AddInputParameter(sqlcmd, "@PageSize", pagWorkflowList._PageSize)
            Utility.AddInputParameter(sqlcmd, "@SortExpression", sortField)
            Utility.AddInputParameter(sqlcmd, "@SortDirection", sortDirection)
            Utility.AddInputParameter(sqlcmd, "@NotNullableDebugInfo", chkIsNotNullDebugInfo.Checked)

            ' The procedure returns the total number of matching rows in this output parameter,
            ' which the pager needs in order to count pages.
            Utility.AddOutputParameter(sqlcmd, "@RowAffected", 0)

            Dim dsWorkflowInfo As DataTable = New DataTable()
            rdr = sqlcmd.ExecuteReader()
            dsWorkflowInfo.Load(rdr)
            ' The reader is closed before the output parameter is read, because ADO.NET fills
            ' output parameters only once the reader is closed.
            rdr.Close()
            Dim rowsAffected As Object = sqlcmd.Parameters("@RowAffected").Value
            Dim totalNumberOfRecords As Integer = 0
            ' A missing or DBNull total is treated as 0 records.
            If rowsAffected IsNot Nothing AndAlso Not Convert.IsDBNull(rowsAffected) Then
                totalNumberOfRecords = Convert.ToInt32(rowsAffected)
            End If

            ' These must be set before DataBind, because header binding reads them to mark the
            ' active sort.
            pagWorkflowList._CurrentPage = pageIndex
            pagWorkflowList._SortField = sortField
            pagWorkflowList._SortDirection = sortDirection
            repWorkFlow.DataSource = dsWorkflowInfo
            repWorkFlow.DataBind()

            ' The total is set before Refresh so the pager draws its page links from the new
            ' count.
            pagWorkflowList._TotalRecord = totalNumberOfRecords

            pagWorkflowList.Refresh(pageIndex)

        Catch ex As Exception
            ' Rethrows unchanged, so a database error reaches the page. The Finally block still
            ' closes the reader and connection.
            Throw
        Finally
            If (rdr IsNot Nothing) Then
                rdr.Close()
            End If
            If (sqlConn IsNot Nothing) Then
                sqlConn.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Loads the workflow list for the dropdown. Errors are logged, not raised. If opening or
    ''' executing fails, the result is Nothing because dt is only created after ExecuteReader.
    ''' </summary>
    Private Function GetWorkflows() As DataTable
        Dim sqlConn As SqlConnection = Nothing
        Dim rdr As IDataReader = Nothing
        Dim dt As DataTable = Nothing
        Try
            sqlConn = New SqlConnection(Utility.ConnString)
            sqlConn.Open()

            Dim sqlcmd As SqlCommand = Utility.CreateCommand(sqlConn, "udsp_CU_Get_WORKFLOWs")

            rdr = sqlcmd.ExecuteReader()
            dt = New DataTable()
            dt.Load(rdr)

        Catch ex As Exception
            DevLog.WriteException(ex, "GetWorkflows")
        Finally
            If (rdr IsNot Nothing) Then
                rdr.Close()
            End If
            If (sqlConn IsNot Nothing) Then
                sqlConn.Close()
            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Loads the contact list for the dropdown, with the same logging and Nothing-on-failure
    ''' behaviour as GetWorkflows.
    ''' </summary>
    Private Function GetContacts() As DataTable

        Dim sqlConn As SqlConnection = Nothing
        Dim rdr As IDataReader = Nothing
        Dim dt As DataTable = Nothing
        Try
            sqlConn = New SqlConnection(Utility.ConnString)
            sqlConn.Open()

            Dim sqlcmd As SqlCommand = Utility.CreateCommand(sqlConn, "udsp_CU_Get_CU_CONTACTs")

            ' Only the user whose id is 1 asks the procedure to include administrator contacts.
            If Utility.UserID(Request) = 1 Then
                Utility.AddInputParameter(sqlcmd, "@isShowAdministrator", True)
            Else
                Utility.AddInputParameter(sqlcmd, "@isShowAdministrator", False)
            End If

            rdr = sqlcmd.ExecuteReader()
            dt = New DataTable()
            dt.Load(rdr)

        Catch ex As Exception
            DevLog.WriteException(ex, "GetContacts")
        Finally
            If (rdr IsNot Nothing) Then
                rdr.Close()
            End If
            If (sqlConn IsNot Nothing) Then
                sqlConn.Close()
            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Rebinds the workflow dropdown and then puts the empty-valued select item first, which
    ''' BindWorkflowInfo reads as no filter. The insert comes after DataBind, because binding would
    ''' otherwise replace it.
    ''' </summary>
    Private Sub LoadWorkflow()
        drpWorkFlow.Items.Clear()
        drpWorkFlow.DataSource = GetWorkflows()
        drpWorkFlow.DataTextField = "name"
        drpWorkFlow.DataValueField = "workflow_id"
        drpWorkFlow.DataBind()
        Dim SelectLabel As String = "--" + CULabelling.getString("SelectLabel") + "--"
        drpWorkFlow.Items.Insert(0, New System.Web.UI.WebControls.ListItem(SelectLabel, ""))
    End Sub

    ''' <summary>
    ''' Same pattern as LoadWorkflow: contacts are shown by username with contact_id as the value,
    ''' and the empty-valued select item goes at index 0.
    ''' </summary>
    Private Sub LoadContact()
        drpContact.Items.Clear()
        drpContact.DataSource = GetContacts()
        drpContact.DataTextField = "username"
        drpContact.DataValueField = "contact_id"
        drpContact.DataBind()
        Dim SelectLabel As String = "--" + CULabelling.getString("SelectLabel") + "--"
        drpContact.Items.Insert(0, New System.Web.UI.WebControls.ListItem(SelectLabel, ""))
    End Sub

    ''' <summary>
    ''' Called only on the first permitted request, before the first BindWorkflowInfo, so both
    ''' filters start at their select items.
    ''' </summary>
    Private Sub LoadSearchConditions()
        LoadWorkflow()
        LoadContact()
    End Sub

End Class
