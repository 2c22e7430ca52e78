Imports Renmenex.ContentUpdate.UI.CUControls
Imports System.Collections.Specialized
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the contact edit form. Page_Load fills the role list, group checkboxes, language
''' lists, personal fields and permission rows on the first request only. btnUpdate_Click writes the
''' posted choices back through SaveContact, with the two custom validators deciding Page.IsValid.
''' </summary>
Public Class EditCUContact
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' UI language id of the logged-in user; it picks the label language and falls back to 0 when
    ''' Identity.UILanguageId throws.
    ''' </summary>
    Private MaskLanguage As Integer
    Private CULabelling As Labelling.Labelling
    ''' <summary>
    ''' Comma-separated list of permission column names built by GetColumns. It is filled only on
    ''' the first request, and GetPermissions returns nothing while it is empty.
    ''' </summary>
    Private Columns As String = String.Empty
    ''' <summary>
    ''' Contact being edited, taken from the ContactID query value. Int32.TryParse leaves it 0 when
    ''' the value is missing or not numeric.
    ''' </summary>
    Private ContactID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MaskLanguage = 0
        Try
            MaskLanguage = Identity.UILanguageId
        Catch

        End Try

        HFSelectedMaskLanguage.Value = MaskLanguage
        ' Built before Labelling() and kept in a field because the validators, repeater binding
        ' and SaveContact read labels from it later in the same request.
        CULabelling = New Labelling.Labelling(MaskLanguage)
        Labelling()

        Int32.TryParse(Request.QueryString("ContactID"), ContactID)

        Dim FromCookie As String = "0"
        FromCookie = Identity.ContactId

        ' Record of the logged-in user, built from the id held by Identity. Its Internal flag and
        ' role decide which roles, groups and permission columns are offered.
        Dim IsInternal = New User(CInt(FromCookie))
        Dim TabID As Integer = 2
        Int32.TryParse(Request.QueryString("tab"), TabID)
        ' The tab bar is rebuilt on every request, postbacks included, so it is not placed inside
        ' the IsPostBack block.
        CUContact.InitCUContactTabs(MaskTabbar1, CULabelling, Request.QueryString("ContactID"), TabID, FromCookie)

        ' Controls are bound only on the first request. On a postback, view state keeps the lists
        ' and the repeater rows, so the values the user posted are still there when
        ' btnUpdate_Click reads them.
        If Not Page.IsPostBack Then
            Dim editUser = New User()
            editUser.Load(ContactID)
            LoadRoles(IsInternal, editUser)
            'only internal user or administrator who is internal can change his own role
            If Not IsInternal.Internal Then
                ' For a non-internal login the role list is locked when an administrator edits
                ' their own record or when the target is an administrator. For example, a
                ' non-internal administrator editing any administrator sees a disabled list, while
                ' editing a normal user leaves it enabled.
                If ((IsInternal.Role.IsAdministrator AndAlso IsInternal.Id = editUser.Id) Or editUser.Role.IsAdministrator) Then
                    drpRole.Enabled = False
                End If
            End If

            ' Order matters: LoadPersonalInfo selects items in drpRole, the language lists and the
            ' repGroup checkboxes, so roles, groups and languages must be bound before it.
            LoadGroup(IsInternal)
            LoadLanguages()
            LoadPersonalInfo(editUser)
            ' GetColumns must run before LoadPermissions, because GetPermissions reads the Columns
            ' field and yields an empty list while it is still empty.
            Columns = GetColumns(IsInternal.Internal)
            LoadPermissions(ContactID)
        End If
    End Sub

#Region "Labelling"
    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("UserManagementLabel")
        h2InfoLabel.InnerHtml = CULabelling.getString("ContactInformationLabel")
        h2AccessRightLabel.InnerHtml = CULabelling.getString("AccessRightLabel")
        h2UserDataLabel.InnerHtml = CULabelling.getString("UserDataLabel")

        lblContactID.Text = CULabelling.getString("ContactIDLabel")
        lblUsername.Text = CULabelling.getString("UsernameLabel")
        lblPassword.Text = CULabelling.getString("PasswordLabel")
        lblConfirmPassword.Text = CULabelling.getString("ConfirmPasswordLabel")

        lblRole.Text = CULabelling.getString("RoleLabel")
        lblGroup.Text = CULabelling.getString("GroupsLabel")

        lblFirstName.Text = CULabelling.getString("FirstNameLabel")
        lblLastName.Text = CULabelling.getString("LastNameLabel")
        lblEmail.Text = "E-Mail"
        lblUILanguage.Text = CULabelling.getString("ProgramLanguageLabel")
        lblContentLanguage.Text = CULabelling.getString("ContentLanguageLabel")
        lblActive.Text = CULabelling.getString("ActiveLabel")

        rfvUsername.ErrorMessage = CULabelling.getString("MinUsernameLengthLabel") & " 4"

        h2Permission.InnerHtml = CULabelling.getString("PermissionLabel")
        btnUpdate.Text = CULabelling.getString("SaveButton")
        btnCancel.Text = CULabelling.getString("CancelButton")
    End Sub
#End Region

#Region "Roles"
    ''' <summary>
    ''' Binds drpRole with role names as text and role ids as values. LoadPersonalInfo later matches
    ''' RoleId against those values.
    ''' </summary>
    Private Sub LoadRoles(ByVal loginUser As User, ByVal editUser As User)
        drpRole.DataSource = GetRoles(loginUser, editUser)
        drpRole.DataTextField = "Name"
        drpRole.DataValueField = "ID"
        drpRole.DataBind()
    End Sub

    ''' <summary>
    ''' Returns the active roles (status = 1) that may be offered for the edited user. Reader errors
    ''' are rethrown after the Finally block closes the reader.
    ''' </summary>
    Public Function GetRoles(ByVal loginUser As User, ByVal user As User) As List(Of Role)
        Dim sql As String
        Dim dataReader As SqlClient.SqlDataReader = Nothing
        Dim lstRoles = New List(Of Role)()

        Try
            ' The administrator role stays in the list when the login is internal, when an
            ' administrator edits their own record, or when the target already is an
            ' administrator. In the last case the target's current role can still be found and
            ' selected by LoadPersonalInfo.
            If (loginUser.Internal Or (loginUser.Role.IsAdministrator AndAlso loginUser.Id = user.Id) Or user.Role.IsAdministrator) Then
                sql = "SELECT role_id, rolename, status FROM  ROLE WHERE status = 1"
            Else
                ' Otherwise rows named administrator are left out. LOWER makes the match ignore
                ' case.
                sql = "SELECT role_id, rolename, status FROM  ROLE WHERE status = 1 and LOWER(rolename) <> 'administrator'"
            End If

            dataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)
            Dim newRole As Role
            While dataReader.Read()
                newRole = New Role(CInt(dataReader("role_id")), dataReader("rolename").ToString(), CInt(dataReader("status")))
                lstRoles.Add(newRole)
            End While
        Catch
            Throw

        Finally
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try

        Return lstRoles
    End Function
#End Region

#Region "Groups"
    ''' <summary>
    ''' Binds repGroup to the groups the logged-in user may assign. repGroup_ItemDataBound turns
    ''' each group into a named checkbox.
    ''' </summary>
    Private Sub LoadGroup(ByVal currentUser As User)
        repGroup.DataSource = GetGroups(currentUser)
        repGroup.DataBind()
    End Sub

#End Region

#Region "Languages"
    Private Sub LoadLanguages()
        ' One table feeds both drop-downs, so UI and content language offer the same active
        ' languages, ordered by language_id.
        Dim data As DataTable = GetLanguages()

        drpUILanguage.Items.Clear()
        drpUILanguage.DataSource = data
        drpUILanguage.DataTextField = "name"
        drpUILanguage.DataValueField = "language_id"
        drpUILanguage.DataBind()

        drpContentLanguage.Items.Clear()
        drpContentLanguage.DataSource = data
        drpContentLanguage.DataTextField = "name"
        drpContentLanguage.DataValueField = "language_id"
        drpContentLanguage.DataBind()
    End Sub

    ''' <summary>
    ''' Internal logins get the list built by Groups(True). All others get the list built by
    ''' LoadNormal.
    ''' </summary>
    Private Function GetGroups(ByVal currentUser As User)
        Dim groupList As Groups
        If currentUser.Internal Then
            groupList = New Groups(True)
        Else
            groupList = New Groups()
            groupList.LoadNormal()
        End If
        Return groupList
    End Function

    ''' <summary>
    ''' Any query error is swallowed, and the empty table then leaves both language drop-downs with
    ''' no items.
    ''' </summary>
    Private Function GetLanguages() As DataTable
        Dim sql As String
        Dim dataReader As SqlClient.SqlDataReader = Nothing
        Dim retData As DataTable = New DataTable()

        Try
            sql = "SELECT language_id, name FROM [LANGUAGE] WHERE active = '1' ORDER BY language_id"
            dataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql)
            retData.Load(dataReader)
        Catch

        Finally
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try

        Return retData
    End Function
#End Region

#Region "Permissions"
    ''' <summary>
    ''' Reads the contact's permission values and returns a list of one-entry collections, one per
    ''' column per row. repPermission_ItemDataBound reads each entry through AllKeys(0) and nvc(0).
    ''' </summary>
    Private Function GetPermissions(ByVal contact_id As Integer) As List(Of NameValueCollection)
        Dim connection As System.Data.SqlClient.SqlConnection = Nothing
        Dim dataReader As SqlClient.SqlDataReader = Nothing
        Dim Result = New List(Of NameValueCollection)()

        ' An empty column list would produce invalid SQL, so the method returns the empty list
        ' instead of querying.
        If String.IsNullOrEmpty(Columns) Then
            Return Result
        End If

        Try
            connection = New SqlClient.SqlConnection(Utility.ConnString)
            connection.Open()

            Dim command = New SqlClient.SqlCommand()
            command.Connection = connection
            command.CommandType = CommandType.Text
            ' The column list is placed directly into the SELECT text; only the contact id goes in
            ' as a parameter.
            command.CommandText = String.Format("SELECT {0} FROM CU_CONTACT WHERE contact_id = @contact_id", Columns)
            Utility.AddInputParameter(command, "@contact_id", contact_id)

            dataReader = command.ExecuteReader()
            'get colums from select command
            Dim arrCols As String() = Columns.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            While dataReader.Read()
                Dim value As Object, key As String
                For i As Integer = 0 To arrCols.Length - 1
                    Dim boolValue As Boolean
                    Dim isValue As Boolean = True
                    Dim intValue As Integer = 0
                    key = arrCols(i).Trim()
                    value = dataReader.GetValue(dataReader.GetOrdinal(key))
                    ' Byte columns are kept as integers for the drop-down permissions. A null byte
                    ' value adds no entry at all.
                    If dataReader.GetFieldType(dataReader.GetOrdinal(key)) Is GetType(Byte) Then
                        If Not Convert.IsDBNull(value) Then
                            If Int32.TryParse(value, intValue) Then
                                Dim nvc As New NameValueCollection
                                nvc.Add(key, intValue)
                                Result.Add(nvc)
                            End If
                        End If
                    Else
                        If Not Convert.IsDBNull(value) Then
                            ' Other columns are treated as flags. A Boolean value becomes the text
                            ' True or False. A value that cannot be parsed sets isValue to False,
                            ' and that column is skipped.
                            isValue = Boolean.TryParse(value, boolValue)
                        Else
                            ' A null flag counts as False, so the row still appears, with its
                            ' checkbox unchecked.
                            boolValue = False
                        End If

                        ' For example, if a byte column deletePage holds 2 and a flag column
                        ' editPage holds 1, the result holds {deletePage: 2} and {editPage: True}.
                        If isValue Then
                            Dim nvc As New NameValueCollection
                            nvc.Add(key, boolValue.ToString())
                            Result.Add(nvc)
                        End If
                    End If
                Next
            End While
        Catch
            Throw

        Finally
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try

        Return Result
    End Function

#End Region

#Region "Personal Info"
    ''' <summary>
    ''' Copies the loaded user into the form fields. Each drop-down selection is made only when a
    ''' list item with the stored id exists, so an unknown id leaves the list's default choice.
    ''' </summary>
    Private Sub LoadPersonalInfo(ByVal editUser As User)
        txtUsrname.Text = editUser.UserName.Trim()

        Dim item As ListItem = drpRole.Items.FindByValue(editUser.RoleId.ToString())
        If item IsNot Nothing Then
            item.Selected = True
        End If

        txtContactID.Text = editUser.Id.ToString()
        txtFirstName.Text = editUser.FirstName.Trim()
        txtLastName.Text = editUser.LastName.Trim()
        txtEmail.Text = editUser.Email.Trim()

        item = drpUILanguage.Items.FindByValue(editUser.UILanguageId.ToString())
        If item IsNot Nothing Then
            item.Selected = True
        End If

        item = drpContentLanguage.Items.FindByValue(editUser.ContentLanguageId.ToString())
        If item IsNot Nothing Then
            item.Selected = True
        End If

        chkActive.Checked = editUser.Active

        ' Each group checkbox is compared with every group the user belongs to. Exit For stops the
        ' inner loop at the first match, and checkboxes with no match stay unchecked.
        Dim userGroups = New Groups(editUser)
        For Each rpItem As System.Web.UI.WebControls.RepeaterItem In repGroup.Items
            For Each grp As Renmenex.ContentUpdate.Group In userGroups
                Dim chkGroup As System.Web.UI.HtmlControls.HtmlInputCheckBox = CType(rpItem.FindControl("chkGroup"), System.Web.UI.HtmlControls.HtmlInputCheckBox)
                If chkGroup IsNot Nothing AndAlso chkGroup.Value = grp.Id.ToString() Then
                    chkGroup.Checked = True
                    Exit For
                End If
            Next
        Next
    End Sub
#End Region

#Region "Save Personal Info"

    ''' <summary>
    ''' Builds the comma-separated permission column list in the order of the position column.
    ''' Non-internal logins get only permissions with internal=0.
    ''' </summary>
    Private Function GetColumns(ByVal internal As Boolean) As String
        Dim cmd As SqlClient.SqlDataReader = Nothing
        Dim retVal As String = String.Empty
        Dim cmdCheckColumnExist As SqlClient.SqlDataReader = Nothing

        Try
            Dim sSql As String = String.Format("SELECT permission_name FROM CU_PERMISSION {0} Order By position ASC", IIf(internal, "", "where internal=0"))
            cmd = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sSql)
            ' This second reader returns the CU_CONTACT columns for contact_id 0. Each permission
            ' name is kept only when UtilCommon.IsExistedColumn accepts it against this reader.
            cmdCheckColumnExist = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, "SELECT * FROM CU_CONTACT WHERE contact_id=0")
            Do While cmd.Read()
                If (UtilCommon.IsExistedColumn(cmdCheckColumnExist, cmd.GetString(0))) Then
                    If (String.IsNullOrEmpty(retVal)) Then
                        retVal = cmd.GetString(0)
                    Else
                        ' For example, the names editPage, deletePage and addPage, all accepted,
                        ' give "editPage,deletePage,addPage".
                        retVal = retVal & "," & cmd.GetString(0)
                    End If
                End If

            Loop

        Catch

        Finally
            If cmd IsNot Nothing Then
                cmd.Close()
            End If

            If cmdCheckColumnExist IsNot Nothing Then
                cmdCheckColumnExist.Close()
            End If

        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' The integer contact id passes through this String parameter and back to an Integer by
    ''' implicit conversion.
    ''' </summary>
    Private Sub LoadPermissions(ByVal contactIdText As String)
        repPermission.DataSource = GetPermissions(contactIdText)
        repPermission.DataBind()
    End Sub

    ''' <summary>
    ''' Returns True when no other contact uses the username. Excluding the edited contact's own id
    ''' lets a user keep their current name.
    ''' </summary>
    Private Function CheckUser(ByVal username As String, ByVal excludeContactId As Integer) As Boolean
        Dim bResult As Boolean = True
        Dim sSql As String = "SELECT COUNT(username) AS countUser FROM CU_CONTACT WHERE (username = @username) AND (NOT (contact_id = @contact_id))"
        Using connection As New SqlClient.SqlConnection(Utility.ConnString)
            Using command As New SqlClient.SqlCommand(sSql, connection)
                command.CommandType = CommandType.Text
                Utility.AddInputParameter(command, "@username", username)
                Utility.AddInputParameter(command, "@contact_id", excludeContactId)
                connection.Open()
                Dim dataReader As SqlClient.SqlDataReader = command.ExecuteReader()

                If dataReader.Read() Then
                    ' COUNT is compared as text, so any count other than "0" marks the name as
                    ' taken.
                    If dataReader.Item("countUser").ToString() <> "0" Then
                        bResult = False
                    End If
                End If
                dataReader.Close()
            End Using
        End Using

        Return bResult
    End Function

    ''' <summary>
    ''' Reads the form, then applies the group memberships and permissions when the page validators
    ''' passed.
    ''' </summary>
    Private Sub SaveContact()
        Dim strUsername As String = txtUsrname.Text.Trim()
        Dim strPassword As String = txtPassW.Value.Trim()
        Dim strRole As String = drpRole.SelectedValue
        Dim strFirstName As String = txtFirstName.Text.Trim()
        Dim strLastName As String = txtLastName.Text.Trim()
        Dim strEmail As String = txtEmail.Text.Trim()
        Dim intuilanguage As Integer = 0
        Dim intcontentlanguage As Integer = 0
        Int32.TryParse(drpUILanguage.SelectedValue, intuilanguage)
        Int32.TryParse(drpContentLanguage.SelectedValue, intcontentlanguage)

        ' Page.IsValid depends on custUsername_Validate and custComparePassword_Validate having
        ' run during the postback before this click handler.
        If (Page.IsValid) Then
            Dim editUser As New User()
            editUser.Load(ContactID)
            editUser.UserName = strUsername
            ' A blank password field keeps the stored password. This matches
            ' custComparePassword_Validate, which accepts blank fields for a contact whose status
            ' is not -1.
            If Not String.IsNullOrEmpty(strPassword) Then
                editUser.Password = strPassword
            End If
            editUser.RoleId = CInt(strRole)
            editUser.UILanguageId = intuilanguage
            editUser.ContentLanguageId = intcontentlanguage
            editUser.Active = chkActive.Checked
            ' A contact with status -1 is the one btnCancel_Click deletes. Setting it to 1 here
            ' means a later cancel keeps the record.
            If (editUser.Status = -1) Then
                editUser.Status = 1
            End If
            ' Every listed group is set to match its checkbox: checked adds the contact, unchecked
            ' removes it. Group membership therefore follows the form in full.
            For Each rpItem As System.Web.UI.WebControls.RepeaterItem In repGroup.Items
                Dim chkGroup As System.Web.UI.HtmlControls.HtmlInputCheckBox = CType(rpItem.FindControl("chkGroup"), System.Web.UI.HtmlControls.HtmlInputCheckBox)
                Dim selectedGroup = New Group(Convert.ToInt32(chkGroup.Value))
                If chkGroup.Checked Then
                    selectedGroup.InsertUser(ContactID)
                Else
                    selectedGroup.RemoveUser(ContactID)
                End If
            Next
            SavePermissions()
            lblMessage.Text = CULabelling.getString("MessageSaveLabel")
        Else
            lblMessage.Text = ""
        End If

    End Sub

#End Region

#Region "Save Permissions"
    ''' <summary>
    ''' Builds one UPDATE for CU_CONTACT from the permission repeater, with one parameter per
    ''' column. Each column name comes from the checkbox Value set during binding.
    ''' </summary>
    Private Sub SavePermissions()
        Dim sbSql As New System.Text.StringBuilder
        Dim collection As New ParameterCollection
        Dim param As String, chkPer As System.Web.UI.HtmlControls.HtmlInputCheckBox, drp As DropDownList
        Dim cmdSave As New System.Data.SqlClient.SqlCommand
        cmdSave.CommandType = CommandType.Text

        For Each rpItem As System.Web.UI.WebControls.RepeaterItem In repPermission.Items
            chkPer = CType(rpItem.FindControl("chkPermission"), System.Web.UI.HtmlControls.HtmlInputCheckBox)
            ' A visible checkbox marks a flag row, whose checked state is sent. A hidden checkbox
            ' marks a drop-down row, whose selected value is sent under the same column name.
            If chkPer.Visible = True Then
                param = String.Format("@{0}", chkPer.Value.Trim())
                Utility.AddInputParameter(cmdSave, param, chkPer.Checked)
                If sbSql.Length = 0 Then
                    sbSql.AppendFormat("UPDATE CU_CONTACT SET {0}={1} ", chkPer.Value, param)
                Else
                    sbSql.AppendFormat(",{0}={1} ", chkPer.Value, param)
                End If
            Else
                drp = CType(rpItem.FindControl("dropDownPermission"), DropDownList)
                param = String.Format("@{0}", chkPer.Value.Trim())
                Utility.AddInputParameter(cmdSave, param, drp.SelectedValue)
                If sbSql.Length = 0 Then
                    sbSql.AppendFormat("UPDATE CU_CONTACT SET {0}={1} ", chkPer.Value, param)
                Else
                    sbSql.AppendFormat(",{0}={1} ", chkPer.Value, param)
                End If
            End If
        Next

        ' With no permission rows there is nothing to set, and the database is not contacted.
        If sbSql.Length = 0 Then
            Return
        End If

        sbSql.AppendFormat("WHERE contact_id=@contact_id")
        Utility.AddInputParameter(cmdSave, "@contact_id", ContactID)

        cmdSave.CommandText = sbSql.ToString()

        Dim conn As New SqlClient.SqlConnection(Utility.ConnString)
        Try
            conn.Open()
            cmdSave.Connection = conn
            cmdSave.ExecuteNonQuery()
        Catch ex As Exception
            Throw

        Finally
            ' The connection is closed even when ExecuteNonQuery fails, and the exception still
            ' reaches the caller.
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Turns each one-entry permission collection into a row, showing either a checkbox or a
    ''' drop-down.
    ''' </summary>
    Protected Sub repPermission_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        ' Header, footer and separator rows have no data item, so only Item and AlternatingItem
        ' rows are handled.
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim nvc As NameValueCollection = CType(e.Item.DataItem, NameValueCollection)
            Dim lbl As Literal = CType(e.Item.FindControl("lblPermission"), Literal)
            Dim chkPer As System.Web.UI.HtmlControls.HtmlInputCheckBox = DirectCast(e.Item.FindControl("chkPermission"), System.Web.UI.HtmlControls.HtmlInputCheckBox)
            Dim ddPer As DropDownList = DirectCast(e.Item.FindControl("dropDownPermission"), DropDownList)
            ' Every row, hidden checkbox included, stores the column name in the checkbox Value,
            ' because SavePermissions builds both the SET clause and the parameter name from it.
            chkPer.Value = nvc.AllKeys(0)

            ' deletePage and DeleteNewsletter are matched ignoring case. They show a drop-down of
            ' rights, and hiding the checkbox tells SavePermissions to read the drop-down instead.
            If nvc.AllKeys(0).Equals("deletePage", StringComparison.OrdinalIgnoreCase) Then
                Try
                    lbl.Text = CULabelling.getString(nvc.AllKeys(0) & "Button")

                    ddPer.Visible = True
                    chkPer.Visible = False

                    ddPer.DataSource = SqlDataSourceDeleteRightsAndLabels
                    ddPer.DataValueField = "RightID"
                    ddPer.DataTextField = "label_value"
                    ddPer.DataBind()
                    ' Selects the stored integer. If that value is not among the bound RightID
                    ' items, the exception is caught below and only written to debug output.
                    ddPer.SelectedValue = nvc(0)
                Catch ex As Exception
                    Debug.WriteLine("failed: " & ex.Message & " innerExecption: " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ""))
                End Try

            ElseIf nvc.AllKeys(0).Equals("DeleteNewsletter", StringComparison.OrdinalIgnoreCase) Then
                Try
                    lbl.Text = CULabelling.getString("DeleteNewsletterLabel")

                    ddPer.Visible = True
                    chkPer.Visible = False

                    ddPer.DataSource = SqlDataSourceDeleteNewsletterRightsAndLabels
                    ddPer.DataValueField = "RightID"
                    ddPer.DataTextField = "label_value"
                    ddPer.DataBind()
                    ddPer.SelectedValue = nvc(0)
                Catch ex As Exception
                    Debug.WriteLine("failed: " & ex.Message & " innerExecption: " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ""))
                End Try

            Else
                ' Flag rows hold the text True or False from GetPermissions, which
                ' Convert.ToBoolean turns back into the checked state.
                chkPer.Checked = Convert.ToBoolean(nvc(0))

                If chkPer.Value.Equals("pictureDisable", StringComparison.OrdinalIgnoreCase) Then
                    lbl.Text = CULabelling.getString("ImageDisableLabel")
                Else
                    ' Label keys are the column name plus "Label". For example, editPage reads
                    ' editPageLabel; pictureDisable is the one exception and uses
                    ' ImageDisableLabel.
                    lbl.Text = CULabelling.getString(chkPer.Value & "Label")
                End If
            End If
        End If
    End Sub

    Protected Sub repGroup_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim grp As Group = CType(e.Item.DataItem, Group)
            Dim lblGrp As Literal = CType(e.Item.FindControl("lblGrpName"), Literal)
            Dim chkGrp As System.Web.UI.HtmlControls.HtmlInputCheckBox = CType(e.Item.FindControl("chkGroup"), System.Web.UI.HtmlControls.HtmlInputCheckBox)
            lblGrp.Text = grp.Name
            ' The group id stored as the checkbox value is what LoadPersonalInfo compares and
            ' SaveContact converts to Int32.
            chkGrp.Value = grp.Id.ToString()
        End If
    End Sub

    Protected Sub btnUpdate_Click(sender As Object, e As System.EventArgs)
        SaveContact()
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As System.EventArgs)
        Dim u = New User(ContactID)
        ' A contact still at status -1 has never been saved through SaveContact, so cancelling
        ' removes it before returning to the contact list.
        If u.Status = -1 Then
            u.Delete()
        End If
        Response.Redirect("CUContact.aspx")
    End Sub

    Protected Sub custUsername_Validate(sender As Object, args As System.Web.UI.WebControls.ServerValidateEventArgs)
        Try
            'Insert, Update Check!!!
            Dim uname As String = txtUsrname.Text.Trim()
            ' Names shorter than 4 characters after trimming fail here, with the same message text
            ' as rfvUsername.
            If (uname.Length < 4) Then
                args.IsValid = False
                custUsername.ErrorMessage = CULabelling.getString("MinUsernameLengthLabel") & " 4"
                txtUsrname.Focus()
            Else
                ' Longer names are checked for uniqueness against every contact except the one
                ' being edited.
                args.IsValid = CheckUser(uname, ContactID)
                If Not args.IsValid Then
                    custUsername.ErrorMessage = CULabelling.getString("UsernameExistedLabel")
                    txtUsrname.Focus()
                End If
            End If
        Catch ex As Exception
            ' Any error, including a failed database check, counts as invalid, so the save is
            ' refused rather than allowed.
            args.IsValid = False
        End Try
    End Sub

    Protected Sub custComparePassword_Validate(sender As Object, args As System.Web.UI.WebControls.ServerValidateEventArgs)
        Dim txt As String = Me.txtPassW.Value.Trim()
        Dim cTxt As String = Me.txtConfirmPassword.Value.Trim()
        Dim Contact = New User(ContactID)

        Try
            ' Blank password fields pass only for a contact already saved once (status not -1). A
            ' new contact must therefore enter a password that meets the length rule.
            If String.IsNullOrEmpty(txt) AndAlso String.IsNullOrEmpty(cTxt) AndAlso Not Contact.Status = -1 Then
                'module test: if after first save, user only change his permission,
                'when save, no password check.
                args.IsValid = True
                Return
            End If

            Dim intPW As Integer = 0
            ' The minimum length comes from the CUProfilePasswordMinLength setting, and a missing,
            ' zero or non-numeric value gives 6. For example, with the setting at 8, "abc123"
            ' fails with the message ending in " 8".
            Int32.TryParse(Utility.GetSettingValue("CUProfilePasswordMinLength"), intPW)
            If (intPW = 0) Then
                intPW = 6
            End If

            If txt.Length < intPW Then
                args.IsValid = False
                custConfirmPassword.ErrorMessage = CULabelling.getString("MinPasswordLengthLabel") & " " & intPW.ToString
                txtPassW.Focus()
            Else
                ' Once the length passes, the two fields must match exactly under current-culture
                ' comparison. Both messages are shown on custConfirmPassword.
                args.IsValid = txt.Equals(cTxt, StringComparison.CurrentCulture)
                If Not args.IsValid Then
                    custConfirmPassword.ErrorMessage = CULabelling.getString("PasswordsNotMatchLabel")
                    txtConfirmPassword.Focus()
                End If
            End If

        Catch ex As Exception
            args.IsValid = False
        End Try
    End Sub
End Class
