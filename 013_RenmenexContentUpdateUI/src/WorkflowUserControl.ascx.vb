Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Renmenex.ContentUpdate.SchedulerTaskUpdater

''' <summary>
''' User control that lists workflow runs in a filterable, sortable, paged repeater and lets
''' permitted users mark a run executable or abort it after a confirmation panel. Page index and
''' sort state are carried in each link's CommandArgument, because the fields below hold their
''' initial values again on every request.
''' </summary>
Public Class WorkflowUserControl
    Inherits System.Web.UI.UserControl

    Dim CULabelling As Labelling.Labelling
    ''' <summary>
    ''' Zero-based page index. BindWorkflow sets it after a successful query, and the pager and row
    ''' links read it while data binding.
    ''' </summary>
    Dim CurrentPageIndex As Integer = 0
    ''' <summary>
    ''' This starting value is seen only until the first BindWorkflow call. The first load and the
    ''' refresh and search buttons all bind with WORKFLOWINFO.startdate, so the header arrow never
    ''' shows for this value.
    ''' </summary>
    Dim CurrentSortField As String = "filename"
    Dim CurrentSortDirection As String = "ASC"
    Dim PageSize As Integer = 20
    ''' <summary>
    ''' Filled on every load by HasExecutable. It decides whether each row shows the executable
    ''' link.
    ''' </summary>
    Dim isExecutable As Boolean
    Dim MaskLanguage As Integer


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A hidden control skips all database work, including the permission check and the initial
        ' bind.
        If Not Me.Visible Then Return


        MaskLanguage = Identity.UILanguageId

        ' Labelling and SetLabelling must run before any binding, because the item data bound
        ' handlers and MakeSortItem read CULabelling.
        CULabelling = New Labelling.Labelling(MaskLanguage)

        SetLabelling()

        ' Queried on every request, postbacks included, since the field does not survive between
        ' requests.
        isExecutable = HasExecutable()

        If Not Page.IsPostBack Then
            Dim page_id As Integer = 0
            ' A missing or non-numeric page_id leaves 0, which is then passed to the permission
            ' check.
            Integer.TryParse(Request.QueryString("page_id"), page_id)
            If Utility.CheckPermission(page_id) Then
                LoadSearchConditions()
                ' The initial view is the first page, sorted newest start date first.
                BindWorkflow(0, "WORKFLOWINFO.startdate", "DESC")
            Else
                ' Passing False does not end the response, so the rest of the page lifecycle still
                ' runs after the redirect is set.
                Response.Redirect("start.aspx", False)
            End If
        End If

    End Sub

    Protected Sub lnkPager_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lnkBtn As LinkButton = CType(sender, LinkButton)
        ' The argument has the form "pageIndex|base64(sortField)|base64(sortDirection)", as built
        ' by repPager_ItemDataBound or MakeSortItem. A non-numeric index falls back to page 0.
        Dim Args() As String = lnkBtn.CommandArgument.Split("|"c)
        Dim newPageIndex As Integer = 0
        Integer.TryParse(Args(0), newPageIndex)
        Dim newSortField As String = Utility.Base64Decode2(Args(1))
        Dim newSortDirection As String = Utility.Base64Decode2(Args(2))
        BindWorkflow(newPageIndex, newSortField, newSortDirection)
    End Sub

    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lnkBtn As LinkButton = CType(sender, LinkButton)
        ' Same three-field format as the pager. Here it comes from a header link built by
        ' MakeSortItem, so the direction is already toggled.
        Dim Args() As String = lnkBtn.CommandArgument.Split("|"c)
        Dim newPageIndex As Integer = 0
        Integer.TryParse(Args(0), newPageIndex)
        Dim newSortField As String = Utility.Base64Decode2(Args(1))
        Dim newSortDirection As String = Utility.Base64Decode2(Args(2))
        BindWorkflow(newPageIndex, newSortField, newSortDirection)
    End Sub

    Protected Sub repPager_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles repPager.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim lnkPage As LinkButton = CType(e.Item.FindControl("lnkPage"), LinkButton)
            ' ItemIndex is zero-based. The third page has ItemIndex 2, shows "3" and sends 2 back
            ' as the page index.
            lnkPage.Text = CStr(e.Item.ItemIndex + 1)
            ' The current sort is copied into each page link so that changing page keeps the
            ' order. Both values are base64 encoded because the argument is split on "|".
            lnkPage.CommandArgument = String.Format("{0}|{1}|{2}", e.Item.ItemIndex, Utility.Base64Encode(CurrentSortField), Utility.Base64Encode(CurrentSortDirection))
            If CurrentPageIndex = e.Item.ItemIndex Then
                ' The current page is disabled and shown bold, so it cannot be clicked again.
                lnkPage.Enabled = False
                lnkPage.Text = "<b style=""color:Black"" >" & lnkPage.Text & "</b>"
            End If
        End If
    End Sub

    Protected Sub repWorkFlow_OnItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles repWorkFlow.ItemDataBound

        Dim ltrContent As Literal = Nothing

        ' Only data rows are filled here. The header row is handled further down.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim workflowRow As DataRowView = CType(e.Item.DataItem, DataRowView)

            'Objektid
            If Not Convert.IsDBNull(workflowRow.Row("obj_id")) Then
                ltrContent = CType(e.Item.FindControl("ltrObjID"), Literal)
                ltrContent.Text = Server.HtmlEncode(workflowRow.Row("obj_id").ToString)
            End If

            ' Stays empty when the name is null, so ShowInfo then receives the encoding of an
            ' empty string.
            Dim objWorkflowname As String = ""
            If Not Convert.IsDBNull(workflowRow.Row("name")) Then
                ltrContent = CType(e.Item.FindControl("ltrWorkflowName"), Literal)
                objWorkflowname = workflowRow.Row("name").ToString
                ltrContent.Text = Server.HtmlEncode(objWorkflowname)
            End If

            If Not Convert.IsDBNull(workflowRow.Row("running")) Then
                ltrContent = CType(e.Item.FindControl("ltrStatus"), Literal)
                ltrContent.Text = Server.HtmlEncode(workflowRow.Row("running").ToString)
            End If

            If Not Convert.IsDBNull(workflowRow.Row("startdate")) Then
                ltrContent = CType(e.Item.FindControl("ltrStartDate"), Literal)
                Dim dtTemp As Date = CDate(workflowRow.Row("startdate"))
                ' The date format is fixed, with day first and a 24-hour clock, whatever the UI
                ' language.
                ltrContent.Text = dtTemp.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            If Not Convert.IsDBNull(workflowRow.Row("enddate")) Then
                ltrContent = CType(e.Item.FindControl("ltrEndDate"), Literal)
                Dim dtTemp As Date = CDate(workflowRow.Row("enddate"))
                ltrContent.Text = dtTemp.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            If Not Convert.IsDBNull(workflowRow.Row("username")) Then
                ltrContent = CType(e.Item.FindControl("ltrContactName"), Literal)
                ltrContent.Text = Server.HtmlEncode(workflowRow.Row("username").ToString)
            End If

            If Not Convert.IsDBNull(workflowRow.Row("contact_id")) Then
                ltrContent = CType(e.Item.FindControl("ltrContactID"), Literal)
                ltrContent.Text = Server.HtmlEncode(workflowRow.Row("contact_id").ToString)
            End If

            If Not Convert.IsDBNull(workflowRow.Row("firstname")) Then
                ltrContent = CType(e.Item.FindControl("ltrFirstName"), Literal)
                ltrContent.Text = Server.HtmlEncode(workflowRow.Row("firstname").ToString)
            End If

            If Not Convert.IsDBNull(workflowRow.Row("surname")) Then
                ltrContent = CType(e.Item.FindControl("ltrLastName"), Literal)
                ltrContent.Text = Server.HtmlEncode(workflowRow.Row("surname").ToString)
            End If

            Dim lnkInfo As HtmlAnchor = Nothing
            lnkInfo = CType(e.Item.FindControl("lnkInfo"), HtmlAnchor)

            lnkInfo.InnerText = CULabelling.getString("DetailsLabel")
            lnkInfo.HRef = "#"
            ' The details link runs client-side script and causes no postback. The workflow name
            ' is base64 encoded before it goes into the quoted script argument.
            lnkInfo.Attributes.Add("onclick", String.Format("javascript:ShowInfo('{0}', '{1}', '{2}');", workflowRow.Row("workflowInfo_id"), Identity.UILanguageId, Utility.Base64Encode(objWorkflowname)))

            Dim lnkExecutable As LinkButton = CType(e.Item.FindControl("lnkExecutable"), LinkButton)

            If isExecutable Then
                lnkExecutable.Text = CULabelling.getString("ExecutableLabel")
                ' The format is "obj_workflow_id|pageIndex|base64(field)|base64(dir)".
                ' lnkExecutable_Click reads the second field into workflowInfo_id and passes it to
                ' BindWorkflow as the page index, so the list stays on the same page.
                lnkExecutable.CommandArgument = String.Format("{0}|{1}|{2}|{3}", workflowRow.Row("obj_workflow_id"), CurrentPageIndex, Utility.Base64Encode(CurrentSortField), Utility.Base64Encode(CurrentSortDirection))
            Else
                lnkExecutable.Visible = False
            End If

            Dim lnkCancel As LinkButton = CType(e.Item.FindControl("lnkCancel"), LinkButton)

            If Identity.IsAdmin() Then
                ' Five fields:
                ' "obj_workflow_id|workflowInfo_id|pageIndex|base64(field)|base64(dir)".
                ' lnkCancel_Click hands this unchanged to btnAbort, and btnAbort_Click parses it
                ' in this order.
                lnkCancel.CommandArgument = String.Format("{0}|{1}|{2}|{3}|{4}", workflowRow.Row("obj_workflow_id"), workflowRow.Row("workflowInfo_id"), CurrentPageIndex, Utility.Base64Encode(CurrentSortField), Utility.Base64Encode(CurrentSortDirection))
                lnkCancel.Text = CULabelling.getString("CancelButton")
            Else
                lnkCancel.Visible = False
            End If

            Dim trRow As HtmlTableRow = CType(e.Item.FindControl("trRow"), HtmlTableRow)
            ' Alternating rows get the altrow CSS class for striping.
            If e.Item.ItemType = ListItemType.AlternatingItem Then
                trRow.Attributes.Add("class", "altrow")
            End If

        End If

        ' The header is bound during repWorkFlow.DataBind, after BindWorkflow has stored the new
        ' sort. That is why MakeSortItem sees the sort that is being shown.
        If e.Item.ItemType = ListItemType.Header Then
            Dim lnkHead As LinkButton = CType(e.Item.FindControl("lnkObjID"), LinkButton)
            ' The second argument is the sort expression sent to the stored procedure as
            ' @SortExpression. The third is the labelling key for the header text.
            MakeSortItem(lnkHead, "WORKFLOWINFO.obj_id", "ObjectIDLabel")

            lnkHead = CType(e.Item.FindControl("lnkWorkFlowName"), LinkButton)
            MakeSortItem(lnkHead, "name", "WorkflowLabel")

            lnkHead = CType(e.Item.FindControl("lnkStatus"), LinkButton)
            MakeSortItem(lnkHead, "WORKFLOWINFO.running", "RunningLabel")

            lnkHead = CType(e.Item.FindControl("lnkStartDate"), LinkButton)
            MakeSortItem(lnkHead, "WORKFLOWINFO.startdate", "StartDateLabel")

            lnkHead = CType(e.Item.FindControl("lnkEndDate"), LinkButton)
            MakeSortItem(lnkHead, "WORKFLOWINFO.enddate", "EndDateLabel")

            lnkHead = CType(e.Item.FindControl("lnkContactName"), LinkButton)
            MakeSortItem(lnkHead, "CU_CONTACT.username", "UserLabel")

            lnkHead = CType(e.Item.FindControl("lnkContactID"), LinkButton)
            MakeSortItem(lnkHead, "WORKFLOWINFO.contact_id", "ContactIDLabel")

            lnkHead = CType(e.Item.FindControl("lnkFirstName"), LinkButton)
            MakeSortItem(lnkHead, "NL_CONTACT.firstname", "FirstNameLabel")

            lnkHead = CType(e.Item.FindControl("lnkLastName"), LinkButton)
            MakeSortItem(lnkHead, "NL_CONTACT.surname", "LastNameLabel")

        End If
    End Sub

    Protected Sub lnkPopUpClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Hides the abort confirmation panel without aborting anything.
        divCancel.Visible = False
    End Sub

    Protected Sub btnClose_Click(sender As Object, e As System.EventArgs)
        divCancel.Visible = False
    End Sub

    Protected Sub lnkExecutable_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lnkBtn As LinkButton = CType(sender, LinkButton)
        Dim Args() As String = lnkBtn.CommandArgument.Split("|"c)
        Dim obj_workflow_id As Integer = 0
        Integer.TryParse(Args(0), obj_workflow_id)
        Dim workflowInfo_id As Integer = 0
        Integer.TryParse(Args(1), workflowInfo_id)
        Dim newSortField As String = Utility.Base64Decode2(Args(2))
        Dim newSortDirection As String = Utility.Base64Decode2(Args(3))
        ' The flag is written first and the list is re-read afterwards, so the row shows its
        ' updated state.
        SetToExecutable(obj_workflow_id)
        BindWorkflow(workflowInfo_id, newSortField, newSortDirection)
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lnkBtn As LinkButton = CType(sender, LinkButton)
        ' This only opens the confirmation panel. The actual abort happens in btnAbort_Click.
        divCancel.Visible = True
        ' The row's five-field argument moves to the confirm button, so the confirmation knows
        ' which run, page and sort to use.
        btnAbort.CommandArgument = lnkBtn.CommandArgument
    End Sub

    Protected Sub btnAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btn As Button = CType(sender, Button)
        Dim Args() As String = btn.CommandArgument.Split("|"c)
        Dim obj_workflow_id As Integer = 0
        Integer.TryParse(Args(0), obj_workflow_id)
        Dim workflowInfo_id As Integer = 0
        Integer.TryParse(Args(1), workflowInfo_id)
        Dim newPageIndex As Integer = 0
        Integer.TryParse(Args(2), newPageIndex)
        Dim newSortField As String = Utility.Base64Decode2(Args(3))
        Dim newSortDirection As String = Utility.Base64Decode2(Args(4))

        ' These stay Nothing unless rescheduling succeeds, and AbortWorkflow then passes them on
        ' as null values.
        Dim plannedDate As Date?
        Dim nextTask_id As Integer?
        Dim workflowTask_id As Integer?

        Dim objScheduler As New SchedulerTask

        ' Asks the scheduler for the next planned task of this object workflow in the current
        ' content language. When that works, the date and task IDs go into the abort call.
        If objScheduler.TryRescheduleTask(obj_workflow_id, Identity.ContentLanguageId) Then
            plannedDate = objScheduler.NextDate
            nextTask_id = objScheduler.NextTaskID
            workflowTask_id = objScheduler.WorkflowTaskID
        End If

        AbortWorkflow(obj_workflow_id, workflowInfo_id, plannedDate, nextTask_id, workflowTask_id)
        ' Rebinds on the same page and sort that the row showed when cancel was clicked.
        BindWorkflow(newPageIndex, newSortField, newSortDirection)
        divCancel.Visible = False
        ' Cleared only after AbortWorkflow has read the text as @debugInfo, so the next abort
        ' starts with an empty note.
        txtInformation.Text = ""
    End Sub

    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click
        ' Refresh and search both return to the first page, sorted by start date descending, so
        ' the current filters apply from the beginning.
        BindWorkflow(0, "WORKFLOWINFO.startdate", "DESC")
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As System.EventArgs)
        BindWorkflow(0, "WORKFLOWINFO.startdate", "DESC")
    End Sub

    Private Sub MakeSortItem(ByVal link As LinkButton, ByVal sortField As String, ByVal label As String)

        ' A column that is not the current sort always starts ascending.
        Dim newSortDirection As String = "ASC"
        Dim newText As String = CULabelling.getString(label)


        ' When this header is the current sort, the direction toggles and an arrow shows the
        ' current order. For example, current "WORKFLOWINFO.startdate" DESC makes the start date
        ' link send ASC and show the up arrow.
        If CurrentSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            If CurrentSortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                newSortDirection = "DESC"
                newText &= "<span sortdir=""down"" id=""asc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            Else
                newText &= "<span sortdir=""up"" id=""desc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            End If
        End If

        link.Text = newText
        ' The link keeps the current page index. A sort change therefore stays on that page
        ' instead of jumping to page 0.
        link.CommandArgument = String.Format("{0}|{1}|{2}", CurrentPageIndex, Utility.Base64Encode(sortField), Utility.Base64Encode(newSortDirection))
    End Sub

    Private Sub BindWorkflow(ByVal pageIndex As Integer, ByVal sortField As String, ByVal sortDirection As String)
        Dim myRow As DataRow = Nothing
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myReader As IDataReader = Nothing
        Try
            myConnection = New SqlClient.SqlConnection(Utility.ConnString)
            myConnection.Open()
            Dim myCommand As SqlClient.SqlCommand = Utility.CreateCommand(myConnection, "udsp_CU_Get_WorkFlow")
            ' Empty filter fields are sent as Nothing, so the procedure can treat them as no
            ' filter. That includes the "--select--" entry, whose value is an empty string.
            If txtObjectID.Text.Trim = "" Then
                Utility.AddInputParameter(myCommand, "@object_id", Nothing)
            Else
                Utility.AddInputParameter(myCommand, "@object_id", txtObjectID.Text.Trim)
            End If
            If drpWorkFlow.SelectedValue = "" Then
                Utility.AddInputParameter(myCommand, "@workflow_id", Nothing)
            Else
                Utility.AddInputParameter(myCommand, "@workflow_id", drpWorkFlow.SelectedValue)
            End If
            If drpContact.SelectedValue = "" Then
                Utility.AddInputParameter(myCommand, "@contact_id", Nothing)
            Else
                Utility.AddInputParameter(myCommand, "@contact_id", drpContact.SelectedValue)
            End If
            If txtSearchFor.Text.Trim = "" Then
                Utility.AddInputParameter(myCommand, "@searchFor", Nothing)
            Else
                ' Free-text search goes through the string parameter helper, while the other
                ' filters use the general one.
                Utility.AddInputStringParameter(myCommand, "@searchFor", txtSearchFor.Text.Trim)
            End If

            Utility.AddInputParameter(myCommand, "@NotNullableDebugInfo", chkIsNotNullDebugInfo.Checked)
            ' The current user's ID is passed as @login, so the procedure can limit rows to that
            ' user.
            Utility.AddInputParameter(myCommand, "@login", Utility.UserID(Request))
            Utility.AddInputParameter(myCommand, "@PageIndex", pageIndex)
            Utility.AddInputParameter(myCommand, "@PageSize", PageSize)
            Utility.AddInputParameter(myCommand, "@SortExpression", sortField)
            Utility.AddInputParameter(myCommand, "@SortDirection", sortDirection)
            ' Total matching row count across all pages. InitPager uses it to build the pager.
            Utility.AddOutputParameter(myCommand, "@RowAffected", 0)

            Dim infoTable As New DataTable
            myReader = myCommand.ExecuteReader
            infoTable.Load(myReader)
            ' SqlCommand output parameters are filled only after the reader is closed, so this
            ' close must come before @RowAffected is read.
            myReader.Close()

            Dim objCount As Object = myCommand.Parameters("@RowAffected").Value
            Dim totRows As Integer = 0
            ' A null or missing count is taken as 0, which gives a single page and hides the
            ' pager.
            If objCount IsNot Nothing AndAlso Not Convert.IsDBNull(objCount) Then
                totRows = Convert.ToInt32(objCount)
            End If

            ' The state is updated only after the query succeeds, and before DataBind, so the
            ' header and row handlers build their links from the new values.
            CurrentPageIndex = pageIndex
            CurrentSortField = sortField
            CurrentSortDirection = sortDirection

            repWorkFlow.DataSource = infoTable
            repWorkFlow.DataBind()
            InitPager(totRows)
        Catch ex As Exception
            Throw
        Finally
            If Not myReader Is Nothing Then
                myReader.Close()
            End If
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub

    Private Sub InitPager(ByVal totalRows As Integer)
        Dim totPages As Integer = 0
        ' Example with PageSize 20: 45 rows leave remainder 5 and give (45-5)/20+1 = 3 pages, 40
        ' rows give 2 pages, and 20 or fewer give 1 page.
        If totalRows <= PageSize Then
            totPages = 1
        ElseIf PageSize <= 0 Then
            totPages = 1
        Else
            Dim reminder As Integer = (totalRows Mod PageSize)
            If reminder = 0 Then
                totPages = CInt(totalRows / PageSize)
            Else
                totPages = CInt((totalRows - reminder) / PageSize + 1)
            End If
        End If
        If totPages > 1 Then
            ' The array holds only zeros. Its length sets the number of pager items, and
            ' repPager_ItemDataBound uses only ItemIndex.
            Dim numbers(totPages - 1) As Integer
            repPager.DataSource = numbers
            repPager.DataBind()
            repPager.Visible = True
        Else
            ' With a single page the pager is hidden entirely.
            repPager.Visible = False
        End If
    End Sub

    Private Sub AbortWorkflow(obj_workflow_id As Integer, workflowInfo_id As Integer, ByVal plannedDate As Date?, ByVal nextTask_id As Integer?, ByVal workflowTask_id As Integer?)

        Dim myConnection As SqlClient.SqlConnection = Nothing
        Try
            myConnection = New SqlClient.SqlConnection(Utility.ConnString)
            myConnection.Open()
            Dim myCommand As SqlClient.SqlCommand = Utility.CreateCommand(myConnection, "udsp_CU_Abort_WorkFlow")
            Utility.AddInputParameter(myCommand, "@obj_workflow_id", obj_workflow_id)
            ' The acting user's ID is recorded as @contact_id for the abort.
            Utility.AddInputParameter(myCommand, "@contact_id", Utility.UserID(Request))
            Utility.AddInputParameter(myCommand, "@workflowInfo_id", workflowInfo_id)
            Utility.AddInputStringParameter(myCommand, "@debugInfo", txtInformation.Text.Trim)
            Utility.AddInputParameter(myCommand, "@plannedDate", plannedDate)
            Utility.AddInputParameter(myCommand, "@next_task_id", nextTask_id)
            Utility.AddInputParameter(myCommand, "@workflow_task_id", workflowTask_id)
            myCommand.ExecuteNonQuery()

            ' Runs after the abort procedure has finished, so the workflow info is rebuilt from
            ' the detail rows that the procedure just changed.
            Utility.UpdateWorkflowInfoFromWorkflowInfoDetail(workflowInfo_id)

        Catch ex As Exception
            Throw
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub

    Private Sub SetToExecutable(obj_workflow_id As Integer)

        Dim myConnection As SqlClient.SqlConnection = Nothing
        Try
            myConnection = New SqlClient.SqlConnection(Utility.ConnString)
            myConnection.Open()
            Dim myCommand As SqlClient.SqlCommand = Utility.CreateCommand(myConnection, "udsp_CU_Update_OBJ_WORKFLOW_Executable")
            Utility.AddInputParameter(myCommand, "@obj_workflow_id", obj_workflow_id)
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the current user may mark workflows executable. Exceptions are swallowed and
    ''' give False.
    ''' </summary>
    Private Function HasExecutable() As Boolean
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim Executable As Boolean = False
        Try
            myConnection = New SqlClient.SqlConnection(Utility.ConnString)
            myConnection.Open()
            Dim myCommand As SqlClient.SqlCommand = Utility.CreateCommand(myConnection, "udsp_CU_GET_CU_CONTACT_Executable")
            Utility.AddInputParameter(myCommand, "@contact_id", Utility.UserID(Request))
            Dim result As Object = myCommand.ExecuteScalar()
            ' ExecuteScalar returns Nothing when there is no row, and Convert.ToBoolean turns that
            ' into False. A DBNull value keeps the default False.
            If Not Convert.IsDBNull(result) Then
                Executable = Convert.ToBoolean(result)
            End If
        Catch ex As Exception
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return Executable
    End Function

    ''' <summary>
    ''' Sets the static texts in the current UI language on every request, postbacks included.
    ''' </summary>
    Private Sub SetLabelling()
        ltrCancelQuestion.Text = CULabelling.getString("ConfirmAbortWorkflowLabel")
        btnAbort.Text = CULabelling.getString("AbortWorkflowLabel")
        btnClose.Text = CULabelling.getString("Close2Button")
        btnRefresh.Text = CULabelling.getString("RefreshLabel")
        lblWorkflow.Text = CULabelling.getString("WorkflowLabel")
        btnSearch.Text = CULabelling.getString("SearchLabel")
        lblContact.Text = CULabelling.getString("UserLabel")
        lblSearchFor.Text = CULabelling.getString("InfoLabel")
        lblObjectID.Text = CULabelling.getString("ObjectIDLabel")
        lblIsNotNullDebugInfo.Text = CULabelling.getString("IsNotNullDebugInfoLabel")
    End Sub

    Private Sub LoadWorkflow()

        drpWorkFlow.Items.Clear()

        drpWorkFlow.DataSource = GetWorkflows()
        drpWorkFlow.DataTextField = "name"
        drpWorkFlow.DataValueField = "workflow_id"
        ' If GetWorkflows failed it returns Nothing, and no workflow entries are added.
        drpWorkFlow.DataBind()

        Dim selector As String = "--" & CULabelling.getString("SelectLabel") & "--"
        ' Inserted after DataBind so it stays first. Its empty value is what BindWorkflow reads as
        ' "no workflow filter".
        drpWorkFlow.Items.Insert(0, New ListItem(selector, ""))
    End Sub

    Private Function GetWorkflows() As DataTable
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myReader As IDataReader = Nothing
        Dim infoTable As DataTable = Nothing
        Try
            myConnection = New SqlClient.SqlConnection(Utility.ConnString)
            myConnection.Open()
            Dim myCommand As SqlClient.SqlCommand = Utility.CreateCommand(myConnection, "udsp_CU_Get_WORKFLOWs")
            myReader = myCommand.ExecuteReader
            infoTable = New DataTable
            infoTable.Load(myReader)
        Catch ex As Exception
            ' Failures are logged rather than thrown. The method then returns Nothing, or a partly
            ' loaded table if loading failed midway.
            DevLog.WriteException(ex, "GetWorkflows")
        Finally
            If Not myReader Is Nothing Then
                myReader.Close()
            End If
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return infoTable
    End Function

    Private Sub LoadContact()

        drpContact.Items.Clear()

        drpContact.DataSource = GetContacts()
        drpContact.DataTextField = "username"
        drpContact.DataValueField = "contact_id"
        drpContact.DataBind()

        Dim selector As String = "--" & CULabelling.getString("SelectLabel") & "--"
        drpContact.Items.Insert(0, New ListItem(selector, ""))
    End Sub
    Private Function GetContacts() As DataTable
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myReader As IDataReader = Nothing
        Dim infoTable As DataTable = Nothing
        Try
            myConnection = New SqlClient.SqlConnection(Utility.ConnString)
            myConnection.Open()
            Dim myCommand As SqlClient.SqlCommand = Utility.CreateCommand(myConnection, "udsp_CU_Get_CU_CONTACTs")

            ' Only user ID 1 asks the procedure to include the administrator in the contact list.
            If (Utility.UserID(Request) = 1) Then
                'Administrator
                Utility.AddInputParameter(myCommand, "@isShowAdministrator", True)
            Else
                Utility.AddInputParameter(myCommand, "@isShowAdministrator", False)
            End If
            myReader = myCommand.ExecuteReader
            infoTable = New DataTable
            infoTable.Load(myReader)
        Catch ex As Exception
            ' As in GetWorkflows, errors are logged and the result may be Nothing.
            DevLog.WriteException(ex, "GetContacts")
        Finally
            If Not myReader Is Nothing Then
                myReader.Close()
            End If
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return infoTable
    End Function

    ''' <summary>
    ''' Called only on the first, non-postback load, so posted selections are not cleared by a
    ''' rebind.
    ''' </summary>
    Private Sub LoadSearchConditions()
        LoadWorkflow()
        LoadContact()
    End Sub
End Class
