Imports System.Web.UI.WebControls

Partial Public Class RetrieveFileExtended
    Inherits System.Web.UI.Page

#Region "Variablen"

    ''' <summary>
    ''' Shows a form that edits the "RetrieveFileExtended" task of the current page's Publish
    ''' workflow. Page_Init reads the language, parent and web ids from the query string. It
    ''' redirects users without a contact id to the login page, and redirects to Start.aspx when the
    ''' page's language check fails. It then labels the controls and fills the dropdowns from the
    ''' page and container libraries. Last, InitFieldValue copies the task's stored Value1 to Value5
    ''' into the controls. btnSave_Click writes the controls back into those same five values, and
    ''' both paths point the explorer iframe at the stored target page id.
    ''' </summary>
    Protected CUPage As Page
    Private PageRelation As Relation

    Protected intLanguageID As Integer = 0

    Private intWebID As Integer
    Private intParentID As Integer
    Private userID As Integer = 0

    Private CurrentUser As New User

    ''' <summary>
    ''' Stays "0" when reading Identity.UILanguageId throws. It is later converted with CInt for the
    ''' labelling and assigned as the libraries' language code.
    ''' </summary>
    Private MaskLanguage As String = "0"

    Private CULabelling As Renmenex.Labelling.Labelling

#End Region

#Region "Webform Designer generated code"

    'Dieser Aufruf ist für den ASP.NET-Webform-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

#End Region

#Region "Methoden"

#Region "Standard"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Hier wird der Benutzercode zum Initialisieren der Seite eingegeben.
    End Sub

    Sub Page_Init(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Init
        InitializeComponent()
        ' Implicit string-to-Integer conversion: a missing parameter gives 0, while a non-numeric
        ' one throws.
        Me.intLanguageID = Request.QueryString("Lang")
        Me.intParentID = Request.QueryString("parent_id")
        Me.intWebID = Request.QueryString("WebID")
        Me.userID = Identity.ContactId
        ' Every "&" in RawUrl is replaced by "|" so the whole return address travels as the single
        ' tg parameter. Response.Redirect ends the request, so nothing below runs for anonymous
        ' users.
        If Me.userID = 0 Then
            'Zugriff nicht erlaubt
            Response.Redirect("Login.asp?tg=" & Replace(Request.RawUrl, "&", "|"))
        End If
        Me.CUPage = New Page
        Me.CUPage.UserId = Me.userID
        'Instanz erzeugen Benutzer auslesen
        If Not Me.CUPage.LanguageCheck Then
            'Language Check
            Response.Redirect("Start.aspx")
        End If

        ' An empty catch keeps the default "0" if the identity cannot supply a UI language.
        Try
            Me.MaskLanguage = Identity.UILanguageId
        Catch

        End Try

        Me.CULabelling = New Renmenex.Labelling.Labelling(CInt(Me.MaskLanguage))
        Labelling()

        MaskTabbar1.AddTab(CULabelling.getString("RetrieveFileLabel"), Request.Url.AbsoluteUri.ToString)
        MaskTabbar1.SelectedTab = 0

        ' The relation's Status selects both a CSS class and a label key, for example status 2
        ' gives class and key "Status2".
        Me.PageRelation = Me.CUPage.GetRelationTo(Me.intParentID)

        Me.TitleLabel.InnerText = Me.CUPage.Caption

        Me.lblPageStatus.CssClass = "Status" & Me.PageRelation.Status
        Me.lblPageStatus.Text = Me.CULabelling.getString("Status" & Me.PageRelation.Status)
        Me.lblActiveLang.Text = Me.CUPage.Languages.ActiveLanguage.Name

        Me.lblActiveUser.Text = Identity.IdentityName

        ' The client-side openworkflow call receives the page id and language code; the button is
        ' shown only while the Publish workflow is active.
        Me.btnPublish.Attributes.Add("onclick", String.Format("openworkflow('Publish',{0},{1})", Me.CUPage.Id, Me.CUPage.LanguageCode))
        If Me.CUPage.Events.Item("Publish").Workflow.IsActive Then
            Me.btnPublish.Visible = True
        Else
            Me.btnPublish.Visible = False
        End If

        'setzt Werte für DropDown 
        ddlRetrieveDirection.Items.Clear()
        ' Values "1" and "2" are what btnSave_Click stores in Value1 and what InitFieldValue
        ' selects again.
        ddlRetrieveDirection.Items.Add(New ListItem(CULabelling.getString("ImportAllFileMessage"), "1"))
        ddlRetrieveDirection.Items.Add(New ListItem(CULabelling.getString("DeleteAllNotReferenceMessage"), "2"))

        ' Both dropdowns must be filled before InitFieldValue, because it can only select items
        ' that already exist.
        BindDefaultPage()
        BindDefaultPart()

        InitFieldValue()

    End Sub

    Public Sub Labelling()
        Me.btnPublish.Value = Me.CULabelling.getString("PublishButton")
        Me.lblStatus.Text = Me.CULabelling.getString("StatusLabel")
        Me.lblLanguage.Text = Me.CULabelling.getString("LanguageLabel")

        Me.RetrieveDirectionLabel.Text = Me.CULabelling.getString("RetrieveDirectionLabel")
        Me.RetrieveDirectoryLabel.Text = Me.CULabelling.getString("SelectRetrieveDirectoryLabel")
        Me.IncludeSubFolderLabel.Text = Me.CULabelling.getString("IncludeSubFolderLabel")
        Me.SelectPageTarget.Text = Me.CULabelling.getString("SelectPageTargetLabel")

        Me.SelectDefaultPageLabel.Text = Me.CULabelling.getString("SelectDefaultPageLabel")
        Me.SelectDefaultPartLabel.Text = Me.CULabelling.getString("SelectDefaultPartLabel")

        Me.btnSave.Text = Me.CULabelling.getString("SaveButton")

    End Sub

    Public Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim tmpTask As Task

        ' Only the first task whose name matches case-insensitively is changed. If no task
        ' matches, the form's input is not stored anywhere.
        For Each tmpTask In Me.CUPage.Events.Item("Publish").Workflow.Tasks
            If tmpTask.Name.Equals("RetrieveFileExtended", StringComparison.OrdinalIgnoreCase) Then
                tmpTask.Value1 = Me.ddlRetrieveDirection.SelectedValue
                tmpTask.Value2 = Me.DirectoryTextBox.Text
                ' Boolean.ToString yields "True" or "False", which InitFieldValue reads back
                ' through its case-insensitive "true" check.
                tmpTask.Value3 = Me.IncludeSubFolder.Checked.ToString()
                'parent id of the page where attachment and content started to put.
                tmpTask.Value4 = Me.RetrieveFileExtendedPageID.Value
                SetIFrameSource(tmpTask.Value4)


                ' A page id of 15 and a part id of 22 produce "DefaultPage:15;DefaultPart:22". An
                ' empty selection gives "DefaultPage:", which InitFieldValue ignores because the
                ' id does not parse.
                tmpTask.Value5 = String.Format("DefaultPage:{0};DefaultPart:{1}", ddlDefaultPage.SelectedValue, ddlDefaultPart.SelectedValue)
                Exit For
            End If
        Next
    End Sub

    Private Sub BindDefaultPage()
        Dim pageLibID As Integer = 0
        Dim pageLib As Rubric
        Dim tmpObj As Obj
        ddlDefaultPage.Items.Clear()
        ' If the PageLibraryID property is not an integer, the dropdown stays completely empty,
        ' without even the blank entry.
        If Integer.TryParse(Me.CUPage.Properties.Item("PageLibraryID").Value, pageLibID) Then
            pageLib = New Rubric
            pageLib.Load(pageLibID)
            pageLib.LanguageCode = Me.MaskLanguage
            Dim i As Integer = 1

            ' The blank first item allows "no default". The counter i then appends the matching
            ' pages in library order.
            ddlDefaultPage.Items.Insert(0, New ListItem("", ""))

            For Each tmpObj In pageLib.Objects
                ' The filter uses the raw "Lang" query value, not the converted intLanguageID.
                If tmpObj.LanguageCheck(Request.QueryString("Lang")) Then
                    If tmpObj.ClassId = CUClass.Page Then
                        ddlDefaultPage.Items.Insert(i, New ListItem(tmpObj.Caption, tmpObj.Id))
                        i = i + 1
                    End If
                End If
            Next

        End If
    End Sub

    Private Sub BindDefaultPart()
        Dim containerLibID As Integer = 0
        Dim containerLib As Rubric
        Dim tmpObj As Obj
        Me.ddlDefaultPart.Items.Clear()
        ' Works the same way as BindDefaultPage, but reads the ContainerLibraryID property and
        ' keeps only Container objects.
        If Integer.TryParse(Me.CUPage.Properties.Item("ContainerLibraryID").Value, containerLibID) Then
            containerLib = New Rubric
            containerLib.Load(containerLibID)
            containerLib.LanguageCode = Me.MaskLanguage
            Dim i As Integer = 1

            Me.ddlDefaultPart.Items.Insert(0, New ListItem("", ""))

            For Each tmpObj In containerLib.Objects
                If tmpObj.LanguageCheck(Request.QueryString("Lang")) Then
                    If tmpObj.ClassId = CUClass.Container Then
                        Me.ddlDefaultPart.Items.Insert(i, New ListItem(tmpObj.Caption, tmpObj.Id))
                        i = i + 1
                    End If
                End If
            Next

        End If
    End Sub

    Private Sub InitFieldValue()
        Dim tmpTask As Task

        For Each tmpTask In Me.CUPage.Events.Item("Publish").Workflow.Tasks
            If tmpTask.Name.Equals("RetrieveFileExtended", StringComparison.OrdinalIgnoreCase) Then
                UtilCommon.SetValueToDropDown(ddlRetrieveDirection, tmpTask.Value1)
                Me.DirectoryTextBox.Text = tmpTask.Value2
                ' Only "1" or "true" in any letter case checks the box; any other stored value
                ' leaves it unchecked.
                IncludeSubFolder.Checked = CBool(IIf(tmpTask.Value3 = "1" Or tmpTask.Value3.Equals("true", StringComparison.OrdinalIgnoreCase), True, False))
                Me.RetrieveFileExtendedPageID.Value = tmpTask.Value4
                SetIFrameSource(tmpTask.Value4)

                ' For example, "DefaultPage:15;DefaultPart:22" splits into two entries. Each entry
                ' has its prefix removed and is trimmed, and an entry with neither prefix is
                ' ignored.
                Dim defaultPageIDPart() As String = tmpTask.Value5.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                For Each tmpstr As String In defaultPageIDPart
                    If tmpstr.StartsWith("DefaultPage:", StringComparison.OrdinalIgnoreCase) Then
                        tmpstr = tmpstr.Remove(0, "DefaultPage:".Length).Trim()
                        Dim tmpID As Integer = 0
                        ' The TryParse guard means only numeric ids are passed on to select a
                        ' dropdown item.
                        If Integer.TryParse(tmpstr, tmpID) Then
                            UtilCommon.SetValueToDropDown(ddlDefaultPage, tmpstr)
                        End If
                    ElseIf tmpstr.StartsWith("DefaultPart:", StringComparison.OrdinalIgnoreCase) Then
                        tmpstr = tmpstr.Remove(0, "DefaultPart:".Length).Trim()
                        Dim tmpID As Integer = 0
                        If Integer.TryParse(tmpstr, tmpID) Then
                            UtilCommon.SetValueToDropDown(ddlDefaultPart, tmpstr)
                        End If
                    End If

                Next

                Exit For
            End If
        Next
    End Sub

    Private Sub SetIFrameSource(ByVal currentObj As String)
        ' The explorer opens on the stored target object (CurrentObj) in the page's language, with
        ' StartObj fixed at 0.
        Me.ExplorerIFrame.Attributes.Add("src", "PageExplorer.aspx?Lang=" & CUPage.LanguageCode & "&CurrentObj=" & currentObj & "&StartObj=0")
        Me.ExplorerIFrame.Visible = True
    End Sub

#End Region

#End Region

End Class
