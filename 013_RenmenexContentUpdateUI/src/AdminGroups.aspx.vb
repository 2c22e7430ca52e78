Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.Labelling

''' <summary>
''' Lets internal users list, create, rename and delete groups, and sends every other user to tab 0
''' of the contact editor. Page_Load creates the labelling object, sets the captions, builds the
''' contact tabs and checks whether the current user is internal. Editing a grid row copies its
''' values into the form and stores the group id in the hidden field hdID, which makes the add
''' button update rather than create. ResetFormLayout clears hdID to return the form to create mode,
''' and each click or delete handler rebinds the grid afterwards.
''' </summary>
Public Class AdminGroups
    Inherits System.Web.UI.Page

    Private MessageNoSave As String
    Private MessageNoDelete As String
    Private MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
            InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' If reading Identity.UILanguageId throws, the default "0" stays and labels are loaded for
        ' language 0.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        labelling()

        Dim UserID As String
        UserID = "0"

        ' Replaces the "0" default; unlike the language lookup, this read is not guarded.
        UserID = CStr(Identity.ContactId)
        CUContact.InitCUContactTabs(TabBar1, CULabelling, Request.QueryString("ContactID"), 1, UserID)

        ' Messages are cleared on every request and Page_Load runs before the button and grid
        ' events, so a message appears only on the postback whose handler set it.
        ValidateMessageLabel.Text = ""
        MessageLabel.Text = ""

        Dim us As New User
        us.Load(CInt(UserID))
        If us.Internal = True Then
            ' The grid is bound only on the first request; postbacks keep it from view state until
            ' a handler rebinds it.
            If Not Page.IsPostBack Then
                GroupGrid.DataSource = New Groups(True)
                GroupGrid.DataBind()
            End If
            lblNormalUser.Visible = True
            chkNormalUser.Visible = True
        Else
            Response.Redirect(String.Format("EditCUContact.aspx?ContactID={0}&tab=0", Request.QueryString("ContactID")))
        End If
    End Sub

    ''' <summary>
    ''' Must run after CULabelling is created. Column indexes 1 and 2 are the name and normal-user
    ''' columns that GroupGrid_RowEditing reads.
    ''' </summary>
    Private Sub labelling()
        MessageNoDelete = CULabelling.getString("GroupDeleteMessage")
        MessageNoSave = CULabelling.getString("GroupSaveMessage")
        TitleLabel.InnerText = CULabelling.getString("UserManagementLabel")
        legend.InnerText = CULabelling.getString("NewGroupLabel")
        lblgroupname.InnerText = CULabelling.getString("GroupNameLabel")
        lblNormalUser.InnerText = CULabelling.getString("NormalUserLabel")
        addButton.Text = CULabelling.getString("AddButton")
        GroupGrid.Columns(1).HeaderText = CULabelling.getString("NameLabel")
        GroupGrid.Columns(2).HeaderText = CULabelling.getString("NormalUserLabel")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addButton.Click
        Dim tGroup As New Group
        If NameTextBox.Text <> "" Then 'save data
            ' An empty hdID means create mode; a value means a row was chosen for editing.
            If String.IsNullOrEmpty(hdID.Value) Then
                If tGroup.CheckSaveGroup(NameTextBox.Text) Then
                    tGroup.CreateGroup(NameTextBox.Text, chkNormalUser.Checked)
                    ResetFormLayout()
                    MessageLabel.Text = CULabelling.getString("GroupSaveSuccessLabel")
                Else
                    NameTextBox.Focus()
                    ValidateMessageLabel.Text = MessageNoSave
                End If
            Else
                Dim id As Integer = Integer.Parse(hdID.Value)
                tGroup.Load(id)
                If tGroup.CheckEditGroup(id, NameTextBox.Text) Then
                    tGroup.Name = NameTextBox.Text
                    tGroup.NormalUser = chkNormalUser.Checked
                    ResetFormLayout()
                    MessageLabel.Text = CULabelling.getString("MessageSaveLabel")
                Else
                    ' When the check fails, the form is refilled from the stored group and stays
                    ' in edit mode.
                    ValidateMessageLabel.Text = MessageNoSave
                    ' hdID is written again so the next click still targets the same group id.
                    hdID.Value = id.ToString()
                    NameTextBox.Text = tGroup.Name
                    NameTextBox.Focus()
                    chkNormalUser.Checked = tGroup.NormalUser
                    addButton.Text = CULabelling.getString("UpdateButton")
                    legend.InnerText = CULabelling.getString("EditGroupLabel")
                End If
            End If
        Else
            MessageLabel.Visible = True
            NameTextBox.Focus()
            ValidateMessageLabel.Text = CULabelling.getString("RequiredFieldLabel")
        End If
        GroupGrid.DataSource = New Groups(True)
        GroupGrid.DataBind()
    End Sub

    Private Sub GroupGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles GroupGrid.RowDeleting
        ' DataKeys indexed by the row index gives the id of the clicked row.
        Dim myGroup As New Group(CInt(GroupGrid.DataKeys(e.RowIndex).Value))
        If myGroup.CheckDeleteGroup() Then
            myGroup.Delete()
            ' Clearing the form also drops a pending edit, so hdID cannot still hold the deleted
            ' group's id.
            ResetFormLayout()
            MessageLabel.Text = CULabelling.getString("GroupDeleteSuccessLabel")
        Else
            ValidateMessageLabel.Text = MessageNoDelete
        End If
        GroupGrid.DataSource = New Groups(True)
        GroupGrid.DataBind()
    End Sub

    Private Sub GroupGrid_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles GroupGrid.RowEditing
        Dim i As Integer = e.NewEditIndex
        hdID.Value = GroupGrid.DataKeys(i).Value.ToString()
        ' The cell text is passed through Utility.EditorReplaceUmlaut with True and then
        ' HTML-decoded before it goes into the text box.
        NameTextBox.Text = System.Web.HttpUtility.HtmlDecode(Utility.EditorReplaceUmlaut(GroupGrid.Rows(i).Cells(1).Text, True))
        ' The flag is read from the chkNormalUserView control in cell 2; DirectCast throws if that
        ' control is not a CheckBox.
        Dim chk As System.Web.UI.WebControls.CheckBox = DirectCast(GroupGrid.Rows(i).Cells(2).FindControl("chkNormalUserView"), System.Web.UI.WebControls.CheckBox)
        chkNormalUser.Checked = chk.Checked
        addButton.Text = CULabelling.getString("UpdateButton")
        legend.InnerText = CULabelling.getString("EditGroupLabel")
    End Sub

    ''' <summary>
    ''' Setting hdID to "" is what makes the next add click create a new group.
    ''' </summary>
    Private Sub ResetFormLayout()
        NameTextBox.Text = ""
        chkNormalUser.Checked = False
        legend.InnerText = CULabelling.getString("NewGroupLabel")
        hdID.Value = ""
    End Sub

End Class
