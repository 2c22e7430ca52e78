Imports Renmenex.ContentUpdate
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI

Public Class Languages
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created fresh in Page_Load and handed to the ObjectInfo1 control, so the page and that
    ''' control share one instance; PreRender and both command handlers read its Languages list.
    ''' </summary>
    Public Obj As Obj
    ''' <summary>
    ''' Interface language id that selects which strings CULabelling returns.
    ''' </summary>
    Private MaskLanguage As String

#Region " Web Form Designer Generated Code "


    Protected WithEvents Form1 As HtmlForm

    Protected WithEvents ObjectInfo1 As LanguagesObjectInfo
    Protected WithEvents LanguageLegend As HtmlGenericControl
    Protected WithEvents LanguageList As Repeater
    Protected WithEvents ShowLanguagesButton As Button
    Protected WithEvents LanguagesPanel As Panel
    Protected WithEvents AllLanguagesLegend As HtmlGenericControl

    Protected WithEvents AllLanguages As Repeater
    Protected WithEvents Linkbutton1 As LinkButton

    'Von Content Update hinzugefügt
    '- Anfang
    Dim CULabelling As Labelling.Labelling
    '--- Ende

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Liest aus der Identityklasse die Masklanguage
        MaskLanguage = "0"
        ' Any exception while reading the identity is swallowed, which leaves the "0" default in
        ' place.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        ' Built before ApplyLabelling and before any event handler runs, because AllLanguages item
        ' binding also reads button text from it.
        CULabelling = New Labelling.Labelling(MaskLanguage)

        Call ApplyLabelling()

        Obj = New Obj

        '****************** Traverse Hirarchie ****************
        Dim co As ObjectInfo
        ' Passes the same Obj to the object-info user control found by its id; FindControl returns
        ' Nothing if no control has that id, and the next line would then throw.
        co = Page.FindControl("ObjectInfo1")
        co.Obj = Obj
        '******************** Ende Traverse *****************
    End Sub

    Private Sub ApplyLabelling()
        LanguageLegend.InnerText = CULabelling.getString("AssignedLanguagesLabel")
        ShowLanguagesButton.Text = CULabelling.getString("AddLanguagesButton")
        AllLanguagesLegend.InnerText = CULabelling.getString("LanguagesLabel")
    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Binds the assigned list on the first request only; on postbacks, only the command
        ' handlers rebind it.
        If Page.IsPostBack = False Then
            LanguageList.DataSource = Obj.Languages
            LanguageList.DataBind()
        End If
    End Sub

    Private Sub LanguageList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles LanguageList.ItemDataBound
        ' Header, footer and separator items carry no data item and lack these child controls, so
        ' only data rows are filled.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim l As Language = e.Item.DataItem
            Dim ListLiteral As Literal = e.Item.FindControl("ListLiteral")
            Dim RemoveButton As LinkButton = e.Item.FindControl("RemoveButton")

            ListLiteral.Text = l.Name
            ' The language id is carried as the command argument and converted back to Integer in
            ' RemoveButton_Command.
            RemoveButton.CommandArgument = l.Id
        End If
    End Sub

    Private Sub AllLanguges_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles AllLanguages.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim l As Language = e.Item.DataItem
            Dim LanguageLiteral As Literal = e.Item.FindControl("LanguageLiteral")
            Dim AddButton As LinkButton = e.Item.FindControl("AddButton")

            LanguageLiteral.Text = l.Name
            AddButton.Text = CULabelling.getString("AddButton")
            AddButton.CommandArgument = l.Id
        End If
    End Sub

    Private Sub ShowGroupsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowLanguagesButton.Click
        Dim l As New Renmenex.ContentUpdate.Languages
        ' Loads the language collection with argument 0 and binds it; the add panel becomes
        ' visible only after this click.
        l.Load(0)
        AllLanguages.DataSource = l
        AllLanguages.DataBind()
        LanguagesPanel.Visible = "True"
    End Sub

    Public Sub RemoveButton_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        ' Removes the language through Obj.Admin, then rebinds so the list shows the change in the
        ' same response, since PreRender skips binding on postbacks.
        Dim id As Integer = e.CommandArgument
        Obj.Admin.RemoveLanguage(id)
        LanguageList.DataSource = Obj.Languages
        LanguageList.DataBind()
    End Sub

    Public Sub AddButton_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim id As Integer = e.CommandArgument
        ' Same flow as removal, but inserts the chosen language id.
        Obj.Admin.InsertLanguage(id)
        LanguageList.DataSource = Obj.Languages
        LanguageList.DataBind()
    End Sub

End Class
