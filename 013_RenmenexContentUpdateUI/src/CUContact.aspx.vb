Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.Contact
Imports System.Security.Cryptography
Imports Renmenex.ContentUpdate
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class CUContact
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents TitleLabel As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MaskTabbar1 As Renmenex.ContentUpdate.UI.EditorControls.TabBar
    Protected WithEvents butNewEntryTop As System.Web.UI.WebControls.Button
    Protected WithEvents dgdCULogin As System.Web.UI.WebControls.GridView
    Protected WithEvents butNewEntry As System.Web.UI.WebControls.Button
    Protected WithEvents pnlDelete As System.Web.UI.WebControls.Panel
    Protected WithEvents lblDeleteUser As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblDelete As System.Web.UI.WebControls.Label
    Protected WithEvents lblDeleteContact As System.Web.UI.WebControls.Label
    Protected WithEvents butDeleteDelete As System.Web.UI.WebControls.Button
    Protected WithEvents butDeleteClear As System.Web.UI.WebControls.Button
    Protected WithEvents txbDeleteItem As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlSearchContact As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSearchContact As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblLegendSelection As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblRelationContactID As System.Web.UI.WebControls.Label
    Protected WithEvents txbRelationContactID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRelationSurname As System.Web.UI.WebControls.Label
    Protected WithEvents txbRelationSurName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRelationFirstname As System.Web.UI.WebControls.Label
    Protected WithEvents txbRelationFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRelationEmail As System.Web.UI.WebControls.Label
    Protected WithEvents txbRelationEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents butRelationSearch As System.Web.UI.WebControls.Button
    Protected WithEvents butRelationClear As System.Web.UI.WebControls.Button
    Protected WithEvents dgdRelation As System.Web.UI.WebControls.GridView

    Public checkUsername As String
    Public checkPassword As String

    Dim MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling
    Dim userID As String = "0"

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents ddlCURolls As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlCUUserRolls As System.Web.UI.WebControls.DropDownList

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Kept in ViewState so the user grid's sort field survives postbacks. dgdCULogin_ItemDataBound
    ''' reads it to mark the active header link, and butDeleteDelete_Click reads it to reload in the
    ''' same order. It is Nothing until LoadUsers first runs.
    ''' </summary>
    Private Property CurrentSortExpression() As String
        Get
            Return CType(ViewState("_CurrentSortExpression_"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("_CurrentSortExpression_") = Value
        End Set
    End Property

    ''' <summary>
    ''' Partner of CurrentSortExpression. It holds the direction that LoadUsers last passed to the
    ''' stored procedure.
    ''' </summary>
    Private Property CurrentSortDirection() As String
        Get
            Return CType(ViewState("_CurrentSortDirection_"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("_CurrentSortDirection_") = Value
        End Set
    End Property

    ''' <summary>
    ''' Sort state for the contact search grid dgdRelation. It is kept apart from the user grid's
    ''' state so that sorting one grid does not change the other.
    ''' </summary>
    Private Property SearchCurrentSortExpression() As String
        Get
            Return CType(ViewState("_SearchCurrentSortExpression_"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("_SearchCurrentSortExpression_") = Value
        End Set
    End Property

    Private Property SearchCurrentSortDirection() As String
        Get
            Return CType(ViewState("_SearchCurrentSortDirection_"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("_SearchCurrentSortDirection_") = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Order matters here. The language is set first, then labels are built from it, then the
    ''' logged-in contact id is read. First-request loading comes next, and the tab bar is built
    ''' last, on every request including postbacks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Default language id, kept when Identity.UILanguageId throws, because the empty Catch
        ' swallows any error from it.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

        ' Must follow the construction of CULabelling, which every label lookup uses.
        Labelling()

        ' Replaces the field's default of "0". imgUpdate_Click and InitCUContactTabs both depend
        ' on this value.
        userID = Identity.ContactId

        ' ClearTemporaryUser runs before LoadUsers, so rows with status -1 that a previous import
        ' left behind are removed before the grid is filled.
        If Not Page.IsPostBack Then
            ClearTemporaryUser()
            LoadUsers("CU_CONTACT.username", "ASC")

            ' Any non-empty cmd value triggers DeleteGroup. DeleteGroup rebinds dgdCULogin, so its
            ' data replaces what LoadUsers just bound.
            If Request.QueryString("cmd") <> "" Then
                DeleteGroup()
            End If
        End If
        ' Tab 0 is always requested here, so this page shows the first tab ("User"). The query
        ' string ContactID decides whether the detail tab is added.
        InitCUContactTabs(MaskTabbar1, CULabelling, Request.QueryString("ContactID"), 0, userID)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' set language of labels
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("UserManagementLabel")
        butNewEntry.Text = CULabelling.getString("NewEntryButton")
        butNewEntryTop.Text = butNewEntry.Text
        lblDelete.Text = CULabelling.getString("UserLoeschenMessage")
        butDeleteDelete.Text = CULabelling.getString("DeleteButton")
        butDeleteClear.Text = CULabelling.getString("CancelButton")
        butRelationSearch.Text = CULabelling.getString("SearchButton")
        butRelationClear.Text = CULabelling.getString("CancelButton")
        lblDeleteUser.InnerText = CULabelling.getString("DeleteUserLabel")
        lblSearchContact.InnerText = CULabelling.getString("SearchContactLabel")
        lblLegendSelection.InnerText = CULabelling.getString("SelectionLabel")
        ' The column index is fixed, so the grid markup must have at least nine columns. Otherwise
        ' this line throws.
        dgdCULogin.Columns(8).HeaderText = CULabelling.getString("GroupsLabel")
    End Sub

#Region " New Etnry "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   New Entry
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub butNewEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butNewEntry.Click
        ' Only opens the search panel. No query runs until butRelationSearch_Click.
        pnlSearchContact.Visible = True
    End Sub

    Private Sub butNewEntryTop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butNewEntryTop.Click
        ' The top button shares the lower button's handler, so both behave the same.
        butNewEntry_Click(sender, e)
    End Sub
#End Region

#Region " Delete Entry "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Delete Entry
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub butDeleteClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDeleteClear.Click
        ' Hides the confirmation without touching the user. txbDeleteItem keeps its id until the
        ' next RowDeleting overwrites it.
        pnlDelete.Visible = False
    End Sub
#End Region

#Region " Search Functions "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Search Clear Put it invisible
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub butRelationClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRelationClear.Click
        pnlSearchContact.Visible = False
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Search Users
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub butRelationSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRelationSearch.Click

        ' A new search always starts sorted by surname ascending and overwrites any earlier search
        ' sort.
        GetSearchUsers("NL_CONTACT.surname", "ASC")

    End Sub

#End Region

#Region "Data"

    Private Sub GetSearchUsers(ByVal sortField As String, ByVal sortDirection As String)

        'Save sort
        SearchCurrentSortExpression = sortField
        ' Both values are stored as received, before the whitelist below adjusts them. The header
        ' links of dgdRelation compare against these stored values.
        SearchCurrentSortDirection = sortDirection

        Dim SelectCmd As String = ""
        Dim searchParams As New List(Of SqlClient.SqlParameter)
        SelectCmd = "SELECT NL_CONTACT.* FROM NL_CONTACT "
        ' Base filter applied to every search: contact status 10 or lower and contact type 1.
        SelectCmd += " WHERE (NL_CONTACT.fk_contactstatus_id <= 10) AND (fk_contacttype_id = 1)"

        'Add where clauses for each search field that is not empty
        If txbRelationContactID.Text <> "" Then
            SelectCmd += " AND contact_id = @contact_id"
            searchParams.Add(New SqlClient.SqlParameter("@contact_id", txbRelationContactID.Text))
        End If
        If txbRelationSurName.Text <> "" Then
            ' The '%' is appended inside SQL, so the typed text reaches the server unchanged. Any
            ' % or _ the user types still acts as a LIKE wildcard.
            SelectCmd += " AND surname LIKE @surname + '%'"
            searchParams.Add(New SqlClient.SqlParameter("@surname", txbRelationSurName.Text))
        End If
        If txbRelationFirstName.Text <> "" Then
            SelectCmd += " AND firstname LIKE @firstname + '%'"
            searchParams.Add(New SqlClient.SqlParameter("@firstname", txbRelationFirstName.Text))
        End If
        If txbRelationEmail.Text <> "" Then
            SelectCmd += " AND email LIKE @email + '%'"
            searchParams.Add(New SqlClient.SqlParameter("@email", txbRelationEmail.Text))
        End If

        'Only known sort columns and directions are allowed
        Dim allowedSortFields As String() = {"NL_CONTACT.contact_id", "NL_CONTACT.surname", "NL_CONTACT.firstname", "NL_CONTACT.email", "NL_CONTACT.address_1", "NL_CONTACT.City", "surname"}
        ' A field outside the list becomes empty and falls back to surname in the ORDER BY. For
        ' example, "city" ends as "ORDER BY surname ASC".
        If Not allowedSortFields.Contains(sortField, StringComparer.OrdinalIgnoreCase) Then sortField = ""
        ' Any direction other than DESC in any case becomes ASC. For example, "desc" is kept,
        ' while "" or "up" become "ASC".
        If Not String.Equals(sortDirection, "DESC", StringComparison.OrdinalIgnoreCase) Then sortDirection = "ASC"
        SelectCmd += String.Format(" ORDER BY {0} {1}", IIf(String.IsNullOrEmpty(sortField), "surname", sortField), IIf(String.IsNullOrEmpty(sortDirection), "ASC", sortDirection))


        Dim Reader As SqlClient.SqlDataReader

        'Gegen die Datenbank anmelden
        Dim Con As New SqlClient.SqlConnection(Utility.ConnString)
        Con.Open()

        'Command initialisieren
        Dim Cmd As New SqlClient.SqlCommand(SelectCmd, Con)
        Cmd.Parameters.AddRange(searchParams.ToArray())
        ' The parameters gathered above are attached here. Without them the @ placeholders in the
        ' text would have no values.
        Reader = Cmd.ExecuteReader

        ' The grid reads straight from the open reader, so every row is consumed during DataBind.
        ' The reader is then closed before its connection.
        dgdRelation.DataSource = Reader
        dgdRelation.DataBind()
        dgdRelation.Visible = True
        Reader.Close()
        Con.Close()

    End Sub

    ''' <summary>
    ''' Loads the user list through the stored procedure udsp_CU_GetUsers. The sort field and
    ''' direction travel as parameters, so ordering happens inside the procedure.
    ''' </summary>
    Private Function GetUsers(ByVal sortField As String, ByVal sortDirection As String) As DataTable
        Dim dt As New DataTable()

        Dim con As SqlClient.SqlConnection = Nothing
        Dim Reader As SqlClient.SqlDataReader = Nothing

        Try
            con = New SqlClient.SqlConnection(Utility.ConnString)
            con.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(con, "udsp_CU_GetUsers")
            Utility.AddInputParameter(cmd, "@loginID", Utility.UserID(Request))
            Utility.AddInputParameter(cmd, "@sortField", sortField)
            Utility.AddInputParameter(cmd, "@sortDirection", sortDirection)
            Reader = cmd.ExecuteReader
            ' DataTable.Load reads the whole result set, so the reader and connection can be
            ' closed before binding.
            dt.Load(Reader)
        Catch
        Finally
            ' The reader is closed before its connection. Both checks handle a failure that
            ' happens before either object exists.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
            If Not con Is Nothing Then
                con.Close()
            End If
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' The sort state is saved before DataBind on purpose. DataBind raises RowDataBound, whose
    ''' header code reads CurrentSortExpression and CurrentSortDirection to mark the active link.
    ''' </summary>
    Private Sub LoadUsers(ByVal sortField As String, ByVal sortDirection As String)
        'Save sort
        CurrentSortExpression = sortField
        CurrentSortDirection = sortDirection
        Dim usersTab As DataTable = GetUsers(sortField, sortDirection)
        dgdCULogin.DataSource = usersTab
        dgdCULogin.DataBind()
    End Sub

    Private Sub LoadSearchUsers(ByVal sortField As String, ByVal sortDirection As String)
        ' Only forwards the call. GetSearchUsers saves the search sort state itself.
        GetSearchUsers(sortField, sortDirection)
    End Sub

    ''' <summary>
    ''' Returns False when a different contact_id already has this username. For example, a count of
    ''' "1" gives False and "0" keeps True. Single quotes in the name are doubled before being
    ''' placed in the SQL text.
    ''' </summary>
    Private Function checkUser(ByVal username As String, ByVal contactID As Integer) As Boolean
        Dim blResult As Boolean = True
        Dim strSQL As String
        Dim Reader As SqlClient.SqlDataReader

        strSQL = "SELECT COUNT(username) AS countUser FROM CU_CONTACT WHERE (username = '" + Replace(username, "'", "''") + "') AND (NOT (contact_id = " & contactID & "))"
        Reader = Contact.DB.GetReader(strSQL)
        If Reader.Read Then
            If Not Reader("countUser").ToString = "0" Then
                blResult = False
            End If
        End If

        Reader.Close()

        Return blResult
    End Function

    ''' <summary>
    ''' Takes the group from query value gr and the user from ur, and removes that user from the
    ''' group. It then binds a Users object to dgdCULogin instead of the DataTable that LoadUsers
    ''' uses.
    ''' </summary>
    Private Sub DeleteGroup()
        Dim group As New Group(Request.QueryString("gr"))
        group.RemoveUser(Request.QueryString("ur"))
        Dim u As New Users(True)

        dgdCULogin.DataSource = u
        dgdCULogin.DataBind()
    End Sub
#End Region

    ''' <summary>
    ''' The header branch gives every sort link its own field key, matched against the saved sort
    ''' state. The row branch fills each row's groups and its yes/no active text.
    ''' </summary>
    Private Sub dgdCULogin_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles dgdCULogin.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            Dim lnk As LinkButton
            lnk = DirectCast(e.Row.FindControl("lnkID"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "CU_CONTACT.contact_id", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("IDLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkSurname"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.surname", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("NameLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkFirstname"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.firstname", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("FirstNameLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkEmail"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.email", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("EmailLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkUsername"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "CU_CONTACT.username", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("UsernameLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkRole"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "ROLE.rolename", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("RoleLabel"))

            lnk = DirectCast(e.Row.FindControl("lnkActive"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "CU_CONTACT.active", CurrentSortExpression, CurrentSortDirection, CULabelling.getString("ActiveLabel"))
        End If

        If e.Row.RowType = DataControlRowType.Separator Or e.Row.RowType = DataControlRowType.DataRow Then
            ' The cast expects a DataRowView item, as produced by binding the DataTable from
            ' GetUsers.
            Dim row As System.Data.DataRowView = CType(e.Row.DataItem, System.Data.DataRowView)
            Dim s As HtmlControls.HtmlGenericControl = DirectCast(e.Row.FindControl("spnGroups"), HtmlControls.HtmlGenericControl)
            ' GetGroups runs one database query for each row rendered.
            s.InnerHtml = GetGroups(CStr(row.Item("ID")))
            s = DirectCast(e.Row.FindControl("spnActive"), HtmlControls.HtmlGenericControl)
            ' The value is compared as text with "True", ignoring case. Only a true Boolean shows
            ' YesLabel; False or an empty DBNull string shows NoLabel.
            If Boolean.TrueString.Equals(row.Item("active").ToString, StringComparison.OrdinalIgnoreCase) Then
                s.InnerText = CULabelling.getString("YesLabel")
            Else
                s.InnerText = CULabelling.getString("NoLabel")
            End If
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Get groups text
    ''' </summary>
    ''' 
    ''' <param name="userID">ID of the user</param>
    ''' 
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetGroups(ByVal userID As String)

        Dim groupTexts As String = ""
        If Not String.IsNullOrEmpty(userID) Then
            Dim Reader As SqlClient.SqlDataReader

            Dim fParams(0) As SqlClient.SqlParameter
            ' The parameter is typed Int, so the string id is converted when the command runs.
            fParams(0) = New SqlClient.SqlParameter("@contact_id", SqlDbType.Int)
            fParams(0).Value = userID

            Dim strCmdGroup As String
            strCmdGroup = " SELECT  [user].username FROM CU_CONTACT_USER INNER JOIN [user] ON CU_CONTACT_USER.user_id = [user].user_id "
            ' Ordering by user_id keeps the list in the same order on every render.
            strCmdGroup += "Where CU_CONTACT_USER.contact_id = @contact_id Order By [user].user_id "
            Reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strCmdGroup, fParams)

            While Reader.Read
                If groupTexts <> "" Then
                    groupTexts += "<br/>"
                End If
                groupTexts += Reader.GetString(0)
            End While
            Reader.Close()
        End If

        Return groupTexts

    End Function

#Region " Datagrid Events "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Delete Contact
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub dgdCULogin_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles dgdCULogin.RowDeleting

        ' Nothing is deleted here. The row's DataKey, which requires DataKeyNames on the grid,
        ' identifies the user whose details fill the confirmation panel.
        Dim pk As Integer = Convert.ToInt32(dgdCULogin.DataKeys(e.RowIndex).Value)
        Dim usr As New User(pk)

        ' The id is kept in a text box so that it survives the postback to butDeleteDelete_Click.
        txbDeleteItem.Text = usr.Id
        pnlDelete.Visible = True
        pnlDelete.Attributes("Style") = "Z-INDEX: 101; LEFT: 280px; POSITION: absolute; TOP: 300px"
        ' Names and email are encoded before the literal <br /> is joined, because the label
        ' renders its text as HTML.
        lblDeleteContact.Text = Server.HtmlEncode(usr.LastName & " " & usr.FirstName) & "<br />" & Server.HtmlEncode(usr.Email)

    End Sub

    Protected Sub Sort_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim link As LinkButton = DirectCast(sender, LinkButton)
        ' CommandArgument must hold "field|direction". Each part goes through
        ' Utility.Base64Decode2, and fewer than two parts makes args(1) throw.
        Dim args As String() = link.CommandArgument.Split("|")
        Dim sortField As String = Utility.Base64Decode2(args(0))
        Dim sortDirection As String = Utility.Base64Decode2(args(1))
        'Change sort sequence
        LoadUsers(sortField, sortDirection)
    End Sub

    Protected Sub SearchSort_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim link As LinkButton = DirectCast(sender, LinkButton)
        Dim args As String() = link.CommandArgument.Split("|")
        ' Same decoding as Sort_Click. The decoded field is still checked against the whitelist in
        ' GetSearchUsers.
        Dim sortField As String = Utility.Base64Decode2(args(0))
        Dim sortDirection As String = Utility.Base64Decode2(args(1))
        'Change sort sequence
        LoadSearchUsers(sortField, sortDirection)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Delete Contact
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub butDeleteDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDeleteDelete.Click

        ' Deletion only sets Active to False on the User loaded from the id kept in txbDeleteItem.
        ' The list is then reloaded with the saved sort.
        Dim usr As New User(txbDeleteItem.Text)
        usr.Active = False
        pnlDelete.Visible = False
        LoadUsers(CurrentSortExpression, CurrentSortDirection)
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Grid view Updating.
    ''' </summary>
    ''' <param name="sender">Image object</param>
    ''' <param name="e">Image event arguments</param>
    ''' <remarks>
    ''' go to EditCUContact.aspx
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Sub imgUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim imgEdit As ImageButton = DirectCast(sender, ImageButton)

        ' Is external user?
        Dim id As Integer = 0
        ' The tab choice below depends on the logged-in contact (userID), not on the row clicked.
        ' A non-numeric userID leaves id at 0.
        Integer.TryParse(userID, id)
        Dim CU_User As New User(id)

        Dim url As String
        ' The tab numbers match InitCUContactTabs. For an internal user the detail tab is third
        ' (index 2), because "Gruppen" sits at index 1; for others it is index 1.
        If CU_User.Internal Then
            '#### FOR USERS
            url = String.Format("EditCUContact.aspx?ContactID={0}&tab=2", imgEdit.CommandArgument)
        Else
            '#### FOR CUSTOMERS
            url = String.Format("EditCUContact.aspx?ContactID={0}&tab=1", imgEdit.CommandArgument)
        End If
        ' Response.Redirect ends the current response, so nothing after this line runs.
        Page.Response.Redirect(url)
    End Sub

    ''' <summary>
    ''' Shared so other pages can build the same tab bar. The counter ok numbers tabs by position.
    ''' An internal user viewing an existing contact gets User=0, Gruppen=1 and detail=2; an
    ''' external user gets User=0 and detail=1.
    ''' </summary>
    Public Shared Sub InitCUContactTabs(ByVal tabBar As Renmenex.ContentUpdate.UI.EditorControls.TabBar, ByVal CULabelling As Renmenex.Labelling.Labelling, ByVal contactID As String, ByVal tab As Integer, ByVal loggedUserID As String)
        Dim CU_User As New User()
        ' CInt throws if loggedUserID is not numeric, unlike the TryParse used for contactID.
        CU_User.Load(CInt(loggedUserID))

        Dim id As Integer = 0
        Dim ok As Integer = 0

        ' A missing or non-numeric ContactID leaves id at 0, which means the detail tab is never
        ' added.
        Integer.TryParse(contactID, id)
        Dim CU_User2 As New User(id)

        Dim strUrlSuffix As String = String.Format("CUContact.aspx?ContactID={0}", id)
        Dim strUrlSuffixGr As String = String.Format("AdminGroups.aspx?ContactID={0}", id)
        Dim strUrlSuffixR As String = String.Format("EditCUContact.aspx?ContactID={0}", id)

        tabBar.AddTab("User", strUrlSuffix & "&tab=" & ok)
        ok += 1
        If CU_User.Internal Then
            tabBar.AddTab("Gruppen", strUrlSuffixGr & "&tab=" & ok)
            ok += 1
        End If
        ' The detail tab needs both a positive id and a loaded username. And evaluates both sides.
        If id > 0 And Not String.IsNullOrEmpty(CU_User2.UserName) Then
            tabBar.AddTab(CULabelling.getString("UserDetailLabel"), strUrlSuffixR & "&tab=" & ok)
            ok += 1
        End If

        'Set tab to display. If tab<0 or tab beyond max, set to 0
        If tab < tabBar.TabLinks.Length And tab >= 0 Then
            tabBar.SelectedTab = tab
        Else
            tabBar.SelectedTab = 0
        End If
    End Sub

    ''' <summary>
    ''' Creates a CU_CONTACT row for the chosen contact only if none exists, then opens its edit
    ''' page on tab 2. An existing row is left unchanged, but the redirect still happens.
    ''' </summary>
    Private Sub InsertContact(ByVal contactId As Integer)

        Dim c As New Contact.Contact
        c.Load(contactId)


        Dim strSQL As String
        strSQL = "IF NOT EXISTS (SELECT contact_id FROM [dbo].CU_CONTACT WHERE [contact_id]=@contact_id)  " +
        "INSERT INTO CU_CONTACT " +
        "([contact_id], [role_id],  [username], [password], [UILanguage_id],[ContentLanguage_id],   [active],   [status]) " +
        "              VALUES   (@contact_id,  @role_id,   @username,  @password,  @UILanguage_id, @ContentLanguage_id,    @active,   @status)"

        Dim fParams(7) As SqlClient.SqlParameter
        fParams(0) = New SqlClient.SqlParameter("@contact_id", contactId)
        fParams(1) = New SqlClient.SqlParameter("@role_id", 0)
        ' The username is the contact id, the value Utility.ReplaceCharacter returns for the
        ' surname, and five GUID characters, joined by dots. For example, id 42 gives a name of
        ' the form "42.<surname>.<5 chars>", so a repeated import still produces a distinct name.
        fParams(2) = New SqlClient.SqlParameter("@username", c.ContactID & "." & Utility.ReplaceCharacter(c.SurName, True) & "." & Guid.NewGuid().ToString().Substring(0, 5))
        fParams(3) = New SqlClient.SqlParameter("@password", "")
        fParams(4) = New SqlClient.SqlParameter("@UILanguage_id", c.LanguageID)
        fParams(5) = New SqlClient.SqlParameter("@ContentLanguage_id", c.LanguageID)
        fParams(6) = New SqlClient.SqlParameter("@active", 1)
        ' Status -1 marks the row as temporary. ClearTemporaryUser removes such rows the next time
        ' this page loads without a postback.
        fParams(7) = New SqlClient.SqlParameter("@status", -1)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSQL, fParams)


        Dim url As String
        url = String.Format("EditCUContact.aspx?ContactID={0}&tab=2", contactId)
        Page.Response.Redirect(url)
    End Sub

    ''' <summary>
    ''' Only the "Import" command with a numeric argument imports. Any other command or argument is
    ''' ignored.
    ''' </summary>
    Private Sub dgdRelation_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles dgdRelation.RowCommand
        If "Import" = e.CommandName Then
            Dim contactId As Integer = 0
            If Integer.TryParse(e.CommandArgument.ToString(), contactId) Then
                InsertContact(contactId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the search grid's header links their sort keys. Each key is compared with the search
    ''' sort state, not the user grid's.
    ''' </summary>
    Private Sub dgdRelation_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles dgdRelation.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            Dim lnk As LinkButton
            lnk = DirectCast(e.Row.FindControl("lnkSearchID"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.contact_id", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("IDLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkSearchSurname"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.surname", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("NameLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkSearchFirstname"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.firstname", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("FirstNameLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkSearchEmail"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.email", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("EmailLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkSearchAddress"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.address_1", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("AddressLabel"))
            lnk = DirectCast(e.Row.FindControl("lnkSearchCity"), LinkButton)
            UtilCommon.MakeSortItem(lnk, "NL_CONTACT.City", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("CityLabel"))
        End If
    End Sub

    ''' <summary>
    ''' Link rows are deleted first because their subquery finds contacts by status -1 in
    ''' CU_CONTACT. Deleting CU_CONTACT first would leave those CU_CONTACT_USER rows behind.
    ''' </summary>
    Private Sub ClearTemporaryUser()
        Dim strSQL As String
        strSQL = "DELETE CU_CONTACT_USER WHERE contact_id in (SELECT contact_id FROM CU_CONTACT WHERE [status] = -1)"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSQL)

        strSQL = "DELETE CU_CONTACT WHERE [status] = -1"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSQL)
    End Sub
#End Region

End Class
