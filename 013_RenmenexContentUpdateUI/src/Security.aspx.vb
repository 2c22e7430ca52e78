' Builds a page that lists the groups assigned to an Obj and lets the user add or remove them,
' with captions drawn from a label set chosen by the user's UI language id. Load runs first on
' every request: it builds the label set, sets captions, creates a fresh Obj and passes it to
' ObjectInfo1. PreRender then binds the assigned list only on the first request. A button opens a
' panel of all groups, and each add or remove command changes the Obj and rebinds the assigned
' list.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Security
    Inherits System.Web.UI.Page
    Public Obj As Obj
    ''' <summary>
    ''' Holds the UI language id as text; it stays "0" when the id cannot be read.
    ''' </summary>
    Dim MaskLanguage As String
    Dim CULabelling As Global.Renmenex.Labelling.Labelling

#Region "Web Form Designer"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

#Region "PageEvents"
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Für den Aufruf des ASP.NET-Web Form-Designers ist diese Methode erforderlich.
        'Auf keinen Fall mit dem Code-Editor bearbeiten.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        MaskLanguage = "0"

        ' The empty Catch swallows any error from Identity, so the "0" default set above reaches
        ' CInt as language 0.
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try

        'Labelling
        CULabelling = New Global.Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        ' Must run after CULabelling is built, because it reads every caption from it.
        Labelling()
        Obj = New Obj

        ' The same Obj instance is shared with the ObjectInfo1 control for this request.
        CType(Page.FindControl("ObjectInfo1"), ObjectInfo).Obj = Obj
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' On postbacks the add and remove handlers bind the list themselves after changing the
        ' groups.
        If Page.IsPostBack = False Then
            GroupList.DataSource = Obj.Groups
            GroupList.DataBind()
        End If
    End Sub
#End Region

#Region "Private Methods"
    Private Sub Labelling()
        SecurityLegend.InnerText = CULabelling.getString("AssignedGroupsLabel")
        ShowGroupsButton.Text = CULabelling.getString("AddGroupsButton")
        GroupsLegend.InnerText = CULabelling.getString("GroupsLabel")
    End Sub
#End Region

#Region "GroupList"
    'Gruppen listen
    Private Sub GroupList_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles GroupList.ItemDataBound
        ' Header, footer and separator rows carry no Group, so only data rows are filled.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim G As Group = CType(e.Item.DataItem, Group)
            Dim ListLiteral As Literal = CType(e.Item.FindControl("ListLiteral"), Literal)
            Dim RemoveButton As LinkButton = CType(e.Item.FindControl("RemoveButton"), LinkButton)
            ListLiteral.Text = G.Name
            ' The id travels as text and is turned back into an integer by RemoveButton_Command.
            RemoveButton.CommandArgument = CStr(G.Id)
        End If
    End Sub
#End Region

#Region "AllGroups"
    'Auswahl Groupen zum hinzufügen
    Private Sub AllGroups_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles AllGroups.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim G As Group = CType(e.Item.DataItem, Group)
            Dim GroupLiteral As Literal = CType(e.Item.FindControl("GroupLiteral"), Literal)
            Dim AddButton As LinkButton = CType(e.Item.FindControl("AddButton"), LinkButton)
            GroupLiteral.Text = G.Name
            ' Each row's caption is looked up again from the label set.
            AddButton.Text = CULabelling.getString("AddButton")
            AddButton.CommandArgument = CStr(G.Id)
        End If
    End Sub
#End Region

#Region "Button Handlers"
    Private Sub ShowGroupsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowGroupsButton.Click

        AllGroups.DataSource = New Groups(True)
        AllGroups.DataBind()
        ' CBool("True") evaluates to True, so the panel is shown.
        GroupPanel.Visible = CBool("True")

    End Sub

    Public Sub RemoveButton_Command(ByVal sender As Object, ByVal e As CommandEventArgs)

        Dim CommandArgument As Integer = CInt(e.CommandArgument)
        ' Rebinding right after the change makes the list show the removal in the same response.
        Obj.Admin.RemoveGroup(CommandArgument)
        GroupList.DataSource = Obj.Groups
        GroupList.DataBind()

    End Sub

    Public Sub AddButton_Command(ByVal sender As Object, ByVal e As CommandEventArgs)

        Dim CommandArgument As Integer = CInt(e.CommandArgument)
        ' The id comes from the CommandArgument set in AllGroups_ItemDataBound.
        Obj.Admin.InsertGroup(CommandArgument)
        GroupList.DataSource = Obj.Groups
        GroupList.DataBind()

    End Sub
#End Region

End Class
