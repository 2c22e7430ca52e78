Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.Labelling
Imports Renmenex.Utility

Partial Public Class CUSettings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders an admin page for the CU_SETTINGS table, where each row holds an ID, a key and a
    ''' value, and lets users list, sort, insert, edit and delete those rows through a GridView and
    ''' two panels. Sorting state lives in ViewState and is shared by BindGrid, LoadCUSettings and
    ''' the header links, so every rebind keeps the current order. Inserts and updates first ask
    ''' IsUniqueKey for conflicts; delete goes through a confirmation panel. Every successful write
    ''' also drops the application-wide "CUSettings" entry. Labels come from CULabelling, so
    ''' Page_Load must create it before any handler runs.
    ''' </summary>
    Dim CULabelling As Global.Renmenex.Labelling.Labelling
    Dim MaskLanguage As String
    Public ErrorID As String
    Public ErrorKey As String
    Public ErrorValue As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Language "0" is the fallback whenever reading the user's UI language throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
            MaskLanguage = "0"
        End Try
        CULabelling = New Global.Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        ' Captions are set on every request, postbacks included, so they always match the language
        ' just read.
        Labelling()
        ErrorKey = String.Empty
        ErrorValue = String.Empty
        lblMessage.Text = String.Empty
        ' The tab is added on each request because the tab bar's items are rebuilt per request
        ' here.
        MaskTabbar1.AddTab("Settings", "CUSettings.aspx")
        MaskTabbar1.SelectedTab = 0

        ' The grid is loaded only on the first request; on postbacks the event handlers rebind it
        ' themselves.
        If Not Page.IsPostBack Then
            BindGrid("cu_settings_id", "ASC")
            txtInsKey.Text = ""
            txtInsValue.Text = ""
        End If
        Dim UserID As Integer = 0
        UserID = Identity.ContactId
        Dim currentUser As User = New User(UserID)

        ' The first two grid columns and the insert button are shown only to users who are both
        ' administrators and internal; this is re-evaluated on every request.
        If (currentUser.Role.IsAdministrator And currentUser.Internal) Then
            grdCUSettings.Columns(0).Visible = True
            grdCUSettings.Columns(1).Visible = True
            btnInsertEntry.Visible = True
        Else
            grdCUSettings.Columns(0).Visible = False
            grdCUSettings.Columns(1).Visible = False
            btnInsertEntry.Visible = False
        End If
    End Sub

    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("SettingManagementLabel")
        btnInsertEntry.Text = CULabelling.getString("NewEntryButton")
        lblNewSetting.InnerText = CULabelling.getString("NewSettingLabel")
        lblID.Text = CULabelling.getString("IDLabel")
        lblKey.Text = CULabelling.getString("KeyLabel")
        lblValue.Text = CULabelling.getString("ValueLabel")
        btnSave.Text = CULabelling.getString("SaveButton")
        btnCancel.Text = CULabelling.getString("CancelButton")
        lblDeleteSetting.InnerText = CULabelling.getString("ConfirmDeleteLabel")
        lblIDLabel.Text = CULabelling.getString("IDLabel")
        lblKeyLabel.Text = CULabelling.getString("KeyLabel")
        lblValueLabel.Text = CULabelling.getString("ValueLabel")
        butDeleteDelete.Text = CULabelling.getString("DeleteButton")
        butDeleteCancel.Text = CULabelling.getString("CancelButton")
    End Sub

#Region "Grid view "

    Private Sub grdCUSettings_EditCommand(ByVal source As Object, ByVal e As GridViewEditEventArgs) Handles grdCUSettings.RowEditing
        ' The grid is rebound with the new EditIndex before Rows is read, so the row at
        ' NewEditIndex is rendered with its edit template and holds the delete button to hide.
        grdCUSettings.DataSource = LoadCUSettings()
        grdCUSettings.EditIndex = e.NewEditIndex
        grdCUSettings.DataBind()
        Dim editRow As GridViewRow = grdCUSettings.Rows(e.NewEditIndex)
        Dim edit As Control = editRow.FindControl("butDelete")
        edit.Visible = False
        ' The insert panel is hidden so that an insert and an inline edit aren't open at the same
        ' time.
        pnlInsertSetting.Visible = False
    End Sub

    Private Sub grdCUSettings_CancelCommand(ByVal source As Object, ByVal e As GridViewCancelEditEventArgs) Handles grdCUSettings.RowCancelingEdit
        CancelEdit()
    End Sub

    Private Sub grdCUSettings_UpdateCommand(ByVal source As Object, ByVal e As GridViewUpdateEventArgs) Handles grdCUSettings.RowUpdating
        ' Validation and saving happen in Update; on failure the row stays in edit mode because
        ' EditIndex is left unchanged.
        Dim editRow As GridViewRow = grdCUSettings.Rows(e.RowIndex)
        Update(editRow)
    End Sub

    ''' <summary>
    ''' Reloads the data with no row in edit mode; the insert, sort and cancel paths all use it to
    ''' close any open edit row.
    ''' </summary>
    Private Sub CancelEdit()
        grdCUSettings.DataSource = LoadCUSettings()
        grdCUSettings.EditIndex = -1
        grdCUSettings.DataBind()
    End Sub

    Private Sub grdCUSettings_ItemDataBound(ByVal source As Object, ByVal e As GridViewRowEventArgs) Handles grdCUSettings.RowDataBound
        ' Only the header row gets sort links. Each link shows the localized caption plus an arrow
        ' for the column currently sorted, and it carries the direction to use on the next click.
        If e.Row.RowType = DataControlRowType.Header Then
            Dim lnkID As LinkButton = CType(e.Row.FindControl("lnkID"), LinkButton)
            MakeSortItem(lnkID, "cu_settings_id", CurrentSortExpression, CurrentSortDirection, "IDLabel")

            Dim lnkKey As LinkButton = CType(e.Row.FindControl("lnkKey"), LinkButton)
            MakeSortItem(lnkKey, "cu_key", CurrentSortExpression, CurrentSortDirection, "KeyLabel")

            Dim lnkValue As LinkButton = CType(e.Row.FindControl("lnkValue"), LinkButton)
            MakeSortItem(lnkValue, "cu_value", CurrentSortExpression, CurrentSortDirection, "ValueLabel")
        End If
    End Sub

    ''' <summary>
    ''' Nothing is deleted here. The row's values are copied into the confirmation panel, and
    ''' butDeleteDelete_Click later deletes using the ID shown in lblIDValue.
    ''' </summary>
    Private Sub grdCUSettings_DeleteCommand(ByVal source As Object, ByVal e As GridViewDeleteEventArgs) Handles grdCUSettings.RowDeleting
        Dim editRow As GridViewRow = grdCUSettings.Rows(e.RowIndex)
        Dim id As String = CType(editRow.FindControl("hdID"), HiddenField).Value
        Dim key As String = CType(editRow.FindControl("SettingKey"), Label).Text
        Dim value As String = CType(editRow.FindControl("SettingValue"), Label).Text
        pnlDelete.Visible = True
        lblIDValue.Text = id
        lblKeyValue.Text = key
        lblValueValue.Text = value
    End Sub

#End Region

#Region "Sort object"

    ''' <summary>
    ''' Kept in ViewState so the sort column survives postbacks. BindGrid stores it before it binds,
    ''' so the header links built during that bind read the current value.
    ''' </summary>
    Private Property CurrentSortExpression() As String
        Get
            Return CStr(ViewState("_CurrentSortExpression_"))
        End Get
        Set(ByVal value As String)
            ViewState("_CurrentSortExpression_") = value
        End Set
    End Property

    Private Property CurrentSortDirection() As String
        Get
            Return CStr(ViewState("_CurrentSortDirection_"))
        End Get
        Set(ByVal value As String)
            ViewState("_CurrentSortDirection_") = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a header link. When the link's field is already sorted ascending, the link gets a
    ''' "down" arrow and requests DESC. Every other case requests ASC: the field is sorted
    ''' descending (with an "up" arrow), or it isn't the sort field at all (no arrow). Example: with
    ''' the grid sorted by cu_key ASC, the Key link gets the down arrow and "cu_key"/"DESC", while
    ''' the ID link shows no arrow and requests "cu_settings_id"/"ASC".
    ''' </summary>
    Private Sub MakeSortItem(ByVal link As LinkButton, ByVal sortField As String, ByVal currSortField As String, ByVal currSortDirection As String, ByVal label As String)
        ' set the initial sort direction and sort field
        Dim sortDirection As String = "ASC"
        Dim sortField1 As String
        sortField1 = CULabelling.getString(label)

        ' if this is the first sorting, default to ascending
        If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            ' reverse the previous sort direction if it already
            ' sorts on the given field
            If currSortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                sortDirection = "DESC"
                sortField1 += "<span sortdir=""down"" id=""asc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            Else
                sortField1 += "<span sortdir=""up"" id=""desc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            End If
        End If
        link.Text = sortField1

        ' The field and direction are each passed through Base64Encode and joined with "|".
        ' Sort_Click splits on that separator and decodes the two parts in the same order.
        link.CommandArgument = String.Format("{0}|{1}", Base64Encode(sortField), Base64Encode(sortDirection))
    End Sub

    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim linkButton As LinkButton = CType(sender, LinkButton)
        Dim sortTokens As String() = linkButton.CommandArgument.Split("|"c)
        Dim sortField As String = Base64Decode2(sortTokens(0))
        Dim sortDirection As String = Base64Decode2(sortTokens(1))
        ' BindGrid stores the new sort in ViewState. CancelEdit then reloads with that sort and
        ' closes any row left in edit mode.
        BindGrid(sortField, sortDirection)
        CancelEdit()
    End Sub

#End Region

#Region "BtnInsert, Save, Cancel"

    Private Sub btnInsertEntry_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInsertEntry.Click
        lblMessage.Text = ""
        pnlInsertSetting.Visible = True
        ' Any inline edit is closed and the form fields are cleared before the insert panel is
        ' used.
        CancelEdit()
        SetDefault()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        pnlInsertSetting.Visible = False
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        ' Starting at -1 lets the id <= 0 check below catch both an empty field and text that
        ' fails to parse, because TryParse sets id to 0 on failure. Example: "abc" gives id 0,
        ' sets ErrorID and exits; "7" with an empty key sets only ErrorKey and exits.
        Dim id As Integer = -1
        Dim key As String = txtInsKey.Text.Trim()
        Dim value As String = txtInsValue.Text.Trim()
        If String.IsNullOrEmpty(txtInsID.Text.Trim()) Then
            ErrorID = CULabelling.getString("RequiredFieldLabel")
        End If
        If (Not Integer.TryParse(txtInsID.Text.Trim(), id) Or id <= 0) Then
            ErrorID = CULabelling.getString("RequiredFieldLabel")
        End If
        If String.IsNullOrEmpty(key) Then
            ErrorKey = CULabelling.getString("RequiredFieldLabel")
        End If
        If (id <= 0 Or String.IsNullOrEmpty(key)) Then
            Exit Sub
        End If
        ' The empty oldId marks this as an insert. The checker's result is empty when there is no
        ' conflict; otherwise it contains "key", "id" or both, and each match sets its own error
        ' message.
        Dim result As String = IsUniqueKey(CStr(id), key, String.Empty)
        If result = String.Empty Then
            InsertCUSettings(id, key, value)
            ' The grid is rebound with the stored sort, so the new row appears in the order the
            ' user chose.
            BindGrid(CurrentSortExpression, CurrentSortDirection)
            lblMessage.Text = CULabelling.getString("MessageSaveLabel")
            SetDefault()
            pnlInsertSetting.Visible = False
        Else
            If result.IndexOf("key") >= 0 Then
                ErrorKey = String.Format(CULabelling.getString("KeyExistedLabel"), CULabelling.getString("KeyLabel"))
            End If
            If result.IndexOf("id") >= 0 Then
                ErrorID = String.Format(CULabelling.getString("KeyExistedLabel"), CULabelling.getString("IDLabel"))
            End If
        End If
    End Sub

    Private Sub SetDefault()
        txtInsID.Text = ""
        txtInsKey.Text = ""
        txtInsValue.Text = ""
        txtInsID.Focus()
    End Sub

#End Region

#Region "Load info"

    Private Sub BindGrid(ByVal sortExpression As String, ByVal sortDirection As String)
        CurrentSortExpression = sortExpression
        CurrentSortDirection = sortDirection
        Dim dt As DataTable = LoadCUSettings()
        grdCUSettings.DataSource = dt
        grdCUSettings.DataBind()
    End Sub


    ''' <summary>
    ''' The new ID comes from the editable text box, and the ID as it was before the edit comes from
    ''' the hidden field hdID. Passing both lets an update change the ID itself and lets the
    ''' uniqueness check ignore the row being edited. Error messages here start with a line break,
    ''' unlike the insert path.
    ''' </summary>
    Private Sub Update(ByVal editRow As GridViewRow)
        Dim id As String = CType(editRow.FindControl("txtID"), TextBox).Text
        Dim key As String = CType(editRow.FindControl("txtKey"), TextBox).Text
        Dim value As String = CType(editRow.FindControl("txtValue"), TextBox).Text
        Dim oldId As String = CType(editRow.FindControl("hdID"), HiddenField).Value
        id = id.Trim()
        key = key.Trim()
        value = value.Trim()
        Dim inID As Integer = -1
        ' TryParse leaves inID at 0 on failure, so non-numeric, empty and non-positive IDs all
        ' give the same required-field message.
        If (Not Integer.TryParse(id, inID) Or inID <= 0) Then
            ErrorID = "<br />" + CULabelling.getString("RequiredFieldLabel")
        End If
        If String.IsNullOrEmpty(key) Then
            ErrorKey = "<br />" + CULabelling.getString("RequiredFieldLabel")
        End If
        If (inID <= 0 Or String.IsNullOrEmpty(key)) Then
            Exit Sub
        End If
        Dim result As String = IsUniqueKey(id, key, oldId)
        If result = String.Empty Then
            UpdateCUSettings(id, key, value, oldId)
            ' EditIndex is cleared before BindGrid so the reloaded grid leaves edit mode.
            grdCUSettings.EditIndex = -1
            BindGrid(CurrentSortExpression, CurrentSortDirection)
            ClearCurrentCUSetting()
        Else

            If result.IndexOf("key") >= 0 Then
                ErrorKey = "<br />" + String.Format(CULabelling.getString("KeyExistedLabel"), CULabelling.getString("KeyLabel"))
            End If
            If result.IndexOf("id") >= 0 Then
                ErrorID = "<br />" + String.Format(CULabelling.getString("KeyExistedLabel"), CULabelling.getString("IDLabel"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the update procedure with the new ID, key and value, matched by the old ID. Exceptions
    ''' are rethrown, and the Finally block still closes the connection.
    ''' </summary>
    Private Sub UpdateCUSettings(ByVal id As String, ByVal key As String, ByVal value As String, ByVal oldId As String)
        Dim con As SqlConnection = Nothing
        Try
            con = New SqlConnection(ConnString)
            con.Open()
            Dim cmd As SqlCommand = CreateCommand(con, "udsp_CU_Update_CU_Settings")
            AddInputParameter(cmd, "@cu_settings_id", id)
            AddInputParameter(cmd, "@cu_key", key)
            AddInputParameter(cmd, "@cu_value", value)
            AddInputParameter(cmd, "@old_cu_settings_id", oldId)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            If (con IsNot Nothing) Then
                con.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row through a stored procedure, then clears the application-wide entry, but only
    ''' after the command succeeds, since an exception skips that call.
    ''' </summary>
    Private Sub InsertCUSettings(ByVal id As Integer, ByVal key As String, ByVal value As String)
        Dim con As SqlConnection = Nothing
        Try
            con = New SqlConnection(ConnString)
            con.Open()
            Dim cmd As SqlCommand = CreateCommand(con, "udsp_CU_Insert_CU_Settings")
            AddInputParameter(cmd, "@cu_settings_id", id)
            AddInputParameter(cmd, "@cu_key", key)
            AddInputParameter(cmd, "@cu_value", value)
            cmd.ExecuteNonQuery()
            ClearCurrentCUSetting()
        Catch ex As Exception
            Throw
        Finally
            If (con IsNot Nothing) Then
                con.Close()
            End If
        End Try
    End Sub

    Private Function LoadCUSettings() As DataTable
        Dim con As SqlConnection = Nothing
        Dim rd As SqlDataReader = Nothing
        Try
            con = New SqlConnection(ConnString)
            con.Open()
            ' Only cu_key and cu_value are accepted from ViewState as sort columns, and any other
            ' value falls back to cu_settings_id. The direction becomes DESC only for a
            ' case-insensitive "DESC" and is ASC otherwise, so the ORDER BY text can only be one
            ' of these fixed names.
            Dim sortColumn As String = "cu_settings_id"
            If CurrentSortExpression = "cu_key" OrElse CurrentSortExpression = "cu_value" Then
                sortColumn = CurrentSortExpression
            End If
            Dim sortOrder As String = "ASC"
            If String.Equals(CurrentSortDirection, "DESC", StringComparison.OrdinalIgnoreCase) Then
                sortOrder = "DESC"
            End If
            Dim cmd As SqlCommand = New SqlCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = String.Format("Select [cu_settings_id], [cu_key], [cu_value] From CU_SETTINGS Order By {0} {1}", sortColumn, sortOrder)
            cmd.Connection = con
            rd = cmd.ExecuteReader()
            Dim dt As New DataTable
            ' DataTable.Load reads the whole result set, so the reader and connection can be
            ' closed in Finally before the table is used.
            dt.Load(rd)
            Return dt
        Catch ex As Exception
            Throw
        Finally
            If rd IsNot Nothing Then
                rd.Close()
            End If
            If (con IsNot Nothing) Then
                con.Close()
            End If
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns an empty string when the check finds no conflict. That covers a DBNull result, and
    ''' also a missing row, because Convert.ToString of Nothing gives an empty string. An empty
    ''' oldId is sent as Nothing, which marks an insert rather than an update.
    ''' </summary>
    Public Shared Function IsUniqueKey(ByVal id As String, ByVal key As String, ByVal oldId As String) As String
        Dim result As String = String.Empty
        Dim con As SqlConnection = Nothing
        Try
            con = New SqlConnection(ConnString)
            con.Open()
            Dim cmd As SqlCommand = CreateCommand(con, "udsp_CU_Check_CU_Settings")
            AddInputParameter(cmd, "@cu_settings_id", id)
            AddInputParameter(cmd, "@cu_key", key)
            If Not String.IsNullOrEmpty(oldId) Then
                AddInputParameter(cmd, "@old_cu_settings_id", oldId)
            Else
                AddInputParameter(cmd, "@old_cu_settings_id", Nothing)
            End If
            Dim res As Object = cmd.ExecuteScalar()
            If Not (Convert.IsDBNull(res)) Then
                result = Convert.ToString(res)
            End If
        Catch ex As Exception
            Throw
        Finally
            If (con IsNot Nothing) Then
                con.Close()
            End If
        End Try
        Return result
    End Function


    Private Sub butDeleteDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDeleteDelete.Click
        Dim con As SqlConnection = Nothing
        Try
            con = New SqlConnection(ConnString)
            con.Open()
            Dim cmd As SqlCommand = CreateCommand(con, "udsp_CU_Delete_CU_Settings")
            ' The ID comes from the confirmation panel's label, which the grid's RowDeleting
            ' handler filled, so the row deleted is the one the user confirmed.
            AddInputParameter(cmd, "@cu_settings_id", lblIDValue.Text)
            cmd.ExecuteNonQuery()
            ClearCurrentCUSetting()
            lblMessage.Text = CULabelling.getString("MessageDeleteLabel")
            BindGrid(CurrentSortExpression, CurrentSortDirection)
        Catch ex As Exception
            Throw
        Finally
            If (con IsNot Nothing) Then
                con.Close()
            End If
        End Try
        ' The panel is hidden only after a successful delete, since an exception is rethrown
        ' before this line is reached.
        pnlDelete.Visible = False
    End Sub

    Private Sub butDeleteCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDeleteCancel.Click
        pnlDelete.Visible = False
    End Sub

#End Region

#Region "Remove setting "

    ''' <summary>
    ''' Removes the application-wide "CUSettings" entry inside Lock/UnLock so concurrent requests
    ''' don't touch application state during the removal. Insert, update and delete each call this
    ''' after their write.
    ''' </summary>
    Private Sub ClearCurrentCUSetting()
        HttpContext.Current.Application.Lock()
        HttpContext.Current.Application.Remove("CUSettings")
        HttpContext.Current.Application.UnLock()
    End Sub

#End Region


End Class
