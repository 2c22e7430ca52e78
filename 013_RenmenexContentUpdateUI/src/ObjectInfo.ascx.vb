' Renders the header for one content object: it loads the object named in the query string, shows
' its name, id, active language and class icon, and builds a tab bar of editor pages that all
' receive the same object parameters. Page_Load first calls AssignLink so the link prefix exists
' before any URL is built, then creates the labelling for the UI language, then runs
' LoadObjectInfo. Files get preview and publish buttons, and newsletters have publish hidden.
' OnPreRender runs after loading and may append a SelectionBasis tab, so that tab always follows
' the tabs added during load.
Imports Renmenex.Contact.Utility

Public Class ObjectInfo
    Inherits CUControl

    ''' <summary>
    ''' Prepended to the class icon URL and every tab URL; AssignLink sets it on each load.
    ''' </summary>
    Dim mPrefixLink As String
    Dim MaskLanguage As String

    Dim CULabelling As Labelling.Labelling


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: ASP.NET-Webdesigner erfordern diesen Aufruf.
        InitializeComponent()
    End Sub


    Public Property PrefixLink() As String
        Get
            Return mPrefixLink
        End Get
        Set(ByVal value As String)
            mPrefixLink = value
        End Set
    End Property

    ''' <summary>
    ''' Hook run at the start of Page_Load; the base version sets an empty prefix, so links resolve
    ''' relative to the current page.
    ''' </summary>
    Public Overridable Sub AssignLink()
        PrefixLink = ""
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AssignLink()

        ' Labelling
        MaskLanguage = "0"
        ' Any exception from reading the identity's language is swallowed, leaving the mask
        ' language at "0".
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

        Me.LoadObjectInfo()
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        MyBase.OnPreRender(e)

        AddSelectionBasisTab()
    End Sub

    ''' <summary>
    ''' Load Object INFO
    ''' </summary>
    Private Sub LoadObjectInfo()

        Dim PreviewPage As New Page
        Dim sQueryString As String

        Obj.Load(CInt(Request.QueryString("obj_id")))
        Obj.ParentId = CInt(Request.QueryString("parent_id"))
        Obj.WebId = CInt(Request.QueryString("WebID"))
        Obj.LanguageCode = CInt(Request.QueryString("Lang"))

        Me.NameLabel.Text = Obj.ObjName
        Me.IdLabel.Text = Obj.Id.ToString

        If Obj.Languages.ActiveLanguage IsNot Nothing Then
            Me.LanguageLabel.Text = Obj.Languages.ActiveLanguage.Name
        End If

        ' The icon is chosen by class id, e.g. ClassId 5 gives "img/class/class5.gif" after the
        ' prefix.
        Me.ClassImage.ImageUrl = mPrefixLink & "img/class/class" & Obj.ClassId & ".gif"

        ' PREVIEW / PUBLISH
        If Obj.ClassId = CUClass.File Then

            Me.btnPreview.Value = CULabelling.getString("PreviewButton")

            ' Load new Page object
            PreviewPage.Load(Obj.Id)

            ' Labels, onclick scripts and visibility are set only on the first request; postbacks
            ' keep what the controls carried over.
            If IsPostBack = False Then

                Me.btnPreview.Attributes.Add("onclick", "TemplatePreview('" & PreviewPage.GetTemplateUrl(True, False, False) & "')")

                Me.btnPublish.Value = CULabelling.getString("PublishButton")
                Me.btnPublish.Attributes.Add("onclick", String.Format("openworkflow('Publish', {0},{1})", Obj.Id, Obj.LanguageCode))

                Me.btnPreview.Visible = True
                Me.btnPublish.Visible = True

            End If


        ElseIf Obj.ClassId = COID.Newsletter Then

            If IsPostBack = False Then
                Me.btnPublish.Visible = False
            End If

        End If

        ' Shared by every tab so each editor page gets the same object context, e.g. parent 3,
        ' object 10, web 1, language 2 gives "?parent_id=3&obj_id=10&WebID=1&Lang=2".
        sQueryString = "?parent_id=" & Obj.ParentId & "&" & "obj_id=" & Obj.Id & "&" & "WebID=" & Obj.WebId & "&" & "Lang=" & Obj.LanguageCode

        ' tabs hinzufügen

        TabBar1.AddTab(CULabelling.getString("PropertiesLabel"), mPrefixLink & "properties.aspx" & sQueryString)
        TabBar1.AddTab(CULabelling.getString("SecurityLabel"), mPrefixLink & "security.aspx" & sQueryString)

        TabBar1.AddTab(CULabelling.getString("LanguageLabel"), mPrefixLink & "languages.aspx" & sQueryString)

        TabBar1.AddTab(CULabelling.getString("RelationLabel"), mPrefixLink & "relations.aspx" & sQueryString)

        TabBar1.AddTab(CULabelling.getString("WorkflowLabel"), mPrefixLink & "workflow.aspx" & sQueryString)

        ' The categories tab appears only when the Categories property exists and holds "1" or
        ' "2".
        If Obj.Properties("Categories") IsNot Nothing AndAlso (Obj.Properties("Categories").Value = "1" Or Obj.Properties("Categories").Value = "2") Then
            TabBar1.AddTab(CULabelling.getString("CategoriesLabel"), mPrefixLink & "newslettercategories.aspx" & sQueryString)
        End If

        ' The current file name is matched as a substring of each tab link, and the last match
        ' wins. Any page whose name contains "selection" forces index 6, which is the
        ' SelectionBasis tab added later in OnPreRender: five fixed tabs, then categories at 5,
        ' since SelectionBasis requires Categories "1".
        Dim pageName As String = System.IO.Path.GetFileName(Page.Request.Path).ToLower
        For iCnt As Integer = 0 To TabBar1.TabLinks.Length - 1
            If pageName.IndexOf("selection") > -1 Then
                TabBar1.SelectedTab = 6
            Else
                If TabBar1.TabLinks(iCnt).IndexOf(pageName) > -1 Then
                    TabBar1.SelectedTab = iCnt
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Checks if there is a definition with the given ID in NL_SELECTION_DEFINITION.
    ''' </summary>
    Public Shared Function IsExistDefinition(ByVal definition_id As String) As Boolean
        Dim sql As New Text.StringBuilder

        sql.Append("select COUNT(*) ")
        sql.Append("from NL_SELECTION_DEFINITION  ")
        ' The id is passed as a parameter rather than concatenated, and it is converted to an int
        ' when the command runs.
        sql.AppendFormat("where nl_selection_definition_id = @nl_selection_definition_id ")

        Dim params As SqlClient.SqlParameter() = New SqlClient.SqlParameter(0) {}
        Dim param0 As New SqlClient.SqlParameter("@nl_selection_definition_id", SqlDbType.Int)
        param0.Value = definition_id
        params(0) = param0

        ' A missing scalar result falls back to 0, so the method returns False when there is no
        ' matching row.
        Dim ret = ToInt32(Renmenex.Contact.DB.ExecuteScalar(sql.ToString, params), 0)
        IsExistDefinition = ret.Value > 0
    End Function

    ''' <summary>
    ''' Checks if the AdditionalSelection setting is set, if the user is admin and if the object's Categories property is "1".
    ''' If all these conditions are met and the referenced selection definition exists, a SelectionBasis tab is added at the end of the tabs.
    ''' </summary>
    Private Sub AddSelectionBasisTab()
        ' The setting must be exactly "1" after trimming; the later checks short-circuit, so the
        ' object properties are read only for admins with the setting on.
        Dim setting = GetSettingValue("NLAdditionalSelection").Trim()
        If setting = "1" AndAlso Identity.IsAdmin() AndAlso Obj.Properties("Categories") IsNot Nothing AndAlso Obj.Properties("Categories").Value = "1" Then

            If Obj.Properties("SelectDefReference") Is Nothing Then
                Return
            End If

            Dim definitionID = Obj.Properties("SelectDefReference").Value.Trim()

            ' A blank reference or an id with no definition row adds no tab.
            If (String.IsNullOrEmpty(definitionID) OrElse Not IsExistDefinition(definitionID)) Then
                Return
            End If

            ' Extends the usual object query with the definition id and isAdminMode=1 for the
            ' SelectionBasis page.
            Dim sQueryString = mPrefixLink & "SelectionBasis.aspx?parent_id=" & Obj.ParentId & "&" & "obj_id=" & Obj.Id & "&" & "WebID=" & Obj.WebId & "&" & "Lang=" & Obj.LanguageCode & "&definitionID=" & definitionID & "&isAdminMode=1"
            TabBar1.AddTab(CULabelling.getString("SelectionBasisLabel"), sQueryString)
        End If
    End Sub
End Class
