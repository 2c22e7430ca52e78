' Shows a grid of an object's roles against its events, where each cell names the workflow used
' for that event and role, and lets one role row be edited and saved. Page_Load builds the shared
' Obj, labels and workflow list on every request. The grid is bound on the first view and rebound
' after each edit, cancel or update command. A hidden first row carries the event IDs that the
' update step reads back. Edit-mode drop-down lists are built during data binding, and their
' chosen values are read straight from the posted form.
Imports Renmenex.Labelling

Public Class SelectWorkflow
    Inherits System.Web.UI.Page
    Public Obj As Obj
    Public CUWorkflows As Workflows
    Public EventRoleTable As DataTable
    Private MaskLanguage As String
    Private CULabelling As Labelling.Labelling
#Region " Vom Web Form Designer generierter Code "

    'Wird vom Web Form-Designer benötigt.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Für den Web Form-Designer ist folgender Methodenaufruf erforderlich.
        'Nicht mit dem Code-Editor ändern.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Falls back to language "0" when reading the identity's UI language throws, since the
        ' empty Catch swallows the error.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Labelling.Labelling(CInt(MaskLanguage))

        ' A new Obj is built on every request, including postbacks, and given to the ObjectInfo
        ' control; the handlers below read it through this field.
        Obj = New Obj
        Dim curObjectInfo As ObjectInfo = Page.FindControl("ObjectInfo1")
        curObjectInfo.Obj = Obj

        If Not InheritanceCheckBox Is Nothing Then
            InheritanceCheckBox.Text = String.Format(CULabelling.getString("InheritWorkflow"), _
                                                     "(class " & CStr(Obj.ClassId) & ")")
        End If

        Dim admin As New WorkflowAdmin
        CUWorkflows = admin.Workflows
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        ' Postbacks skip this, because the edit, cancel and update handlers already rebind the
        ' grid themselves.
        If Not Page.IsPostBack Then
            LoadEventRoleGrid()
        End If

    End Sub

    Private Sub LoadEventRoleGrid()
        EventRoleTable = CreatRoleEventTable(Obj)
        EventRoleGrid.DataSource = EventRoleTable
        EventRoleGrid.DataBind()
        ' The first data row holds only event IDs; it is hidden rather than removed because the
        ' update handler reads each event ID from its cells.
        EventRoleGrid.Items(0).Visible = False

    End Sub

    Private Function CreatRoleEventTable(ByVal obj As CUContent.Obj) As DataTable
        Dim roles As New Roles
        Dim EventRoleTable As New DataTable

        ' column is where the first event ID goes in the ID row: 2 after RoleID and Role, or 3
        ' when a Monitoring column is inserted.
        Dim column As Integer = 2
        EventRoleTable.Columns.Add("RoleID")
        EventRoleTable.Columns.Add("Role")

        Dim start As Integer = 1
        If obj.Events.IsEventExist(CUContent.CUEvent.CU_EVENT.EVENT_CU_CONTENT_MONITORING) Then
            start += 1
            EventRoleTable.Columns.Add("Monitoring")
            column = 3
        End If

        ' The upper bound Events.Count + start gives one slot per table column; e.g. three events
        ' with monitoring give start 2 and six slots for RoleID, Role, Monitoring and three event
        ' columns.
        Dim row(obj.Events.Count + start) As Object

        For Each curEvent As CUContent.CUEvent In obj.Events
            EventRoleTable.Columns.Add(curEvent.Name)
            row(column) = curEvent.Id
            column += 1
        Next
        EventRoleTable.Rows.Add(row)

        Dim standardrole As New Role(-1, "Standard", 1)
        roles.Add(standardrole)
        For Each curole As CUContent.Role In roles
            CreateRow(EventRoleTable, curole)
        Next
        Return EventRoleTable
    End Function

    Private Sub CreateRow(ByVal dt As DataTable, ByVal curole As Role)

        Dim sArray(dt.Columns.Count - 1) As String
        Dim col As Integer = 1
        sArray(0) = CStr(curole.Id)
        sArray(1) = curole.Name
        ' col is advanced before each write, so it starts one before the first event column: 1, or
        ' 2 when Monitoring takes index 2, matching the ID row.
        If obj.Events.IsEventExist(CUContent.CUEvent.CU_EVENT.EVENT_CU_CONTENT_MONITORING) Then
            'Monitoring
            col += 1
        End If

        For Each cuEvent As CUContent.CUEvent In obj.Events
            col += 1
            ' The same event objects serve every row, so RoleId is reassigned for each role before
            ' its Workflow is read.
            cuEvent.RoleId = curole.Id
            sArray(col) = cuEvent.Workflow.Name
            ' The Monitoring column shows On or Off only when a workflow with a positive Id is
            ' assigned; otherwise it stays empty and edit mode offers no drop-down for it.
            If cuEvent.Id = CUContent.CUEvent.CU_EVENT.EVENT_CU_CONTENT_MONITORING Then
                'Monitoring
                If cuEvent.Workflow.Id > 0 Then
                    If cuEvent.Workflow.DisableMonitoring Then
                        sArray(2) = "Off"
                    Else
                        sArray(2) = "On"
                    End If
                End If
            End If
        Next
        dt.Rows.Add(sArray)
    End Sub

    Private Sub EventRoleGrid_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles EventRoleGrid.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
        End If

        If e.Item.ItemType = ListItemType.EditItem Then

            ' Role id and name stay read-only while the row is edited.
            ' Mono's DataGrid generates the DataKeyField column (RoleID) read-only: its cell holds the text already.
            If e.Item.Cells(1).HasControls() Then e.Item.Cells(1).Text = (DirectCast(e.Item.Cells(1).Controls(0), TextBox)).Text
            e.Item.Cells(2).Text = (DirectCast(e.Item.Cells(2).Controls(0), TextBox)).Text

            ' Grid cells sit one position right of the table columns (cell 1 holds RoleID), so
            ' event cells begin at 3, or at 4 when cell 3 holds Monitoring.
            Dim col As Integer = 3



            If obj.Events.IsEventExist(CUContent.CUEvent.CU_EVENT.EVENT_CU_CONTENT_MONITORING) Then

                col += 1
                'add monitoring
                Dim cbox As TextBox = DirectCast(e.Item.Cells(3).Controls(0), TextBox)
                e.Item.Cells(3).Controls.RemoveAt(0)

                If Not String.IsNullOrEmpty(cbox.Text) Then
                    Dim ddlist As New DropDownList
                    With ddlist
                        .EnableViewState = True
                        .ID = "wf_m"
                        ' Item values are the DisableMonitoring flags that the update handler
                        ' passes to Boolean.Parse, so "On" posts False.
                        .Items.Add(New ListItem("On", "False"))
                        .Items.Add(New ListItem("Off", "True"))
                        .Items.FindByText(cbox.Text).Selected = True
                    End With
                   
                    e.Item.Cells(3).Controls.Add(ddlist)
                End If

            End If


            For j As Integer = col To e.Item.Cells.Count - 1
                Dim ddlist As New DropDownList
                With ddlist
                    .EnableViewState = True
                    ' IDs such as wf4 carry the cell index, which the update handler rebuilds to
                    ' find each posted value.
                    .ID = "wf" & j
                    .DataTextField = "Name"
                    .DataValueField = "Id"
                    .DataSource = CUWorkflows
                    .DataBind()
                    ' The blank entry posts "0", so clearing a cell saves a workflow Id of 0.
                    .Items.Add(New ListItem("", "0"))
                    ' The cell text must equal a workflow name or be empty; FindByText returns
                    ' Nothing otherwise.
                    ' Mono's BoundColumn puts "&nbsp;" into the edit box of an empty value.
                    .Items.FindByText(DirectCast(e.Item.Cells(j).Controls(0), TextBox).Text.Replace("&nbsp;", "")).Selected = True
                End With
                e.Item.Cells(j).Controls.RemoveAt(0)
                e.Item.Cells(j).Controls.Add(ddlist)
            Next
        End If

    End Sub

    Private Sub EventRoleGrid_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles EventRoleGrid.EditCommand
        ' The edit index counts the hidden ID row, so role rows start at index 1.
        EventRoleGrid.EditItemIndex = e.Item.ItemIndex
        LoadEventRoleGrid()
    End Sub

    Private Sub EventRoleGrid_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles EventRoleGrid.CancelCommand
        EventRoleGrid.EditItemIndex = -1
        LoadEventRoleGrid()
    End Sub

    Private Sub EventRoleGrid_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles EventRoleGrid.UpdateCommand
        Dim cuWorkflow As New Workflow
        cuWorkflow.RoleId = CInt(EventRoleGrid.DataKeys.Item(e.Item.ItemIndex))
        cuWorkflow.ObjId = obj.Id
        'monitoring enable 
        Dim objcontrolId

        If obj.Events.IsEventExist(CUContent.CUEvent.CU_EVENT.EVENT_CU_CONTENT_MONITORING) Then
            ' The posted field name is rebuilt from the item's ClientID because the drop-downs
            ' exist only after data binding, which this postback does not repeat before the
            ' handler runs.
            objcontrolId = e.Item.ClientID.Replace("_", "$") & "$" & "wf_m"

            If Request.Form.Item(objcontrolId) <> "" Then
                cuWorkflow.DisableMonitoring = Boolean.Parse(Request.Form.Item(objcontrolId))

            End If
        End If


        Dim d As Integer

        ' Starting at 3 also reaches the Monitoring cell, but its drop-down is named wf_m, so no
        ' wf3 value is posted and that cell is skipped.
        For d = 3 To e.Item.Cells.Count - 1
            Dim s As String
            s = e.Item.ClientID.Replace("_", "$") & "$" & "wf" & d
            If Request.Form.Item(s) <> "" Then
                ' ObjId is reset because the inheritance loop below leaves it set to the last
                ' child.
                cuWorkflow.ObjId = obj.Id
                ' The event ID comes from the hidden first row at the same cell index.
                cuWorkflow.EventId = CInt(EventRoleGrid.Items(0).Cells(d).Text)
                cuWorkflow.Id = CInt(Request.Form.Item(s))

                cuWorkflow.Save()

                'Insert Workflow for all Child-Obj
                If Not InheritanceCheckBox Is Nothing AndAlso InheritanceCheckBox.Checked Then

                    ' Each child object gets the same role, event and workflow, saved separately
                    ' through the reused Workflow instance.
                    For Each childObj As Obj In obj.GetChildObjects(obj.ClassId)
                        cuWorkflow.RoleId = CInt(EventRoleGrid.DataKeys.Item(e.Item.ItemIndex))
                        cuWorkflow.ObjId = childObj.Id

                        cuWorkflow.EventId = CInt(EventRoleGrid.Items(0).Cells(d).Text)

                        cuWorkflow.Id = CInt(Request.Form.Item(s))
                        cuWorkflow.Save()
                    Next
                End If
            End If
        Next
        EventRoleGrid.EditItemIndex = -1
        LoadEventRoleGrid()
    End Sub
End Class
