Imports System.Web.UI.WebControls

Imports Renmenex.ContentUpdate
Imports Renmenex.Utility
Imports Renmenex.Labelling

Partial Class RSSAdmin
    Inherits System.Web.UI.Page
    Protected WithEvents RSSPathLegend As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PropertyLiteral As System.Web.UI.WebControls.Literal
    Protected WithEvents AutorLabel As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' The feed object, rebuilt from the rss_id query value on every request. Labelling, Properties
    ''' and SaveProperties all read it, and SaveProperties writes the form values back into it.
    ''' </summary>
    Private CUObj As Obj
    ''' <summary>
    ''' CUObjList holds the object set at index 1 of CUObj, and CUObjContainer holds the object at
    ''' index 1 of that set. The container's child objects are the item fields offered in every item
    ''' dropdown. Only Properties and SaveProperties set these fields, and DescriptionProperty and
    ''' OutputCategoryProperty read CUObjContainer, so those two must run after one of them.
    ''' </summary>
    Private CUObjList As Obj
    Private CUObjContainer As Obj
    Private Lang As String
    Private filePath As String
    Private WebID As String
    ''' <summary>
    ''' While True, a postback that reaches ItemCategoryDropDown_SelectedIndexChanged also saves the
    ''' form. SaveProperties sets it to False before calling that handler itself, so the handler
    ''' does not call SaveProperties again.
    ''' </summary>
    Dim refresh As Boolean = True
    ''' <summary>
    ''' One shared loop counter for the description, output-category and save loops.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Public so the page markup can write out the HTML select lists that DescriptionProperty and
    ''' OutputCategoryProperty build.
    ''' </summary>
    Public strDescription As String
    Public strOutputCategory As String
    ''' <summary>
    ''' The UI language id passed to Labelling. It stays "0" when the identity lookup throws.
    ''' </summary>
    Private MaskLanguage As String

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private CULabelling As Labelling.Labelling

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Dieser Methodenaufruf ist für den Web Form-Designer erforderlich.
        'Du darfst ihn nicht mit dem Code-Editor bearbeiten.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs on every request and rebuilds CUObj from the query string, because instance fields do
    ''' not survive between requests. Labels and control values are filled only on the first load,
    ''' so on a postback the controls keep what the user entered.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MaskLanguage = "0"
        ' Any exception from Identity.UILanguageId is swallowed, which leaves the "0" default.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Labelling.Labelling(MaskLanguage)
        'Fill CUObject

        CUObj = New Obj
        ' CInt throws if rss_id is missing or not numeric.
        CUObj.Load(CInt(Request.QueryString("rss_id")))
        Lang = UtilCommon.GetDefaultLanguage.ToString()
        ' The lang query value replaces the default language only when it is not empty.
        If Request.QueryString("lang") <> "" Then
            Lang = Request.QueryString("lang")
        End If
        CUObj.LanguageCode = Lang
        CUObj.WebId = CInt(Request.QueryString("WebID"))
        ' The template path is used only to build the preview call in Labelling.
        filePath = CUObj.Properties("Template").Value

        If Not IsPostBack Then
            Labelling()
            Properties()
        End If
    End Sub
    Private Sub Labelling()
        TabLiteral.Text = CULabelling.getString("RSSPropertiesLabel")
        FeedPropertiesLiteral.Text = CULabelling.getString("RSSPropertiesLabel")
        ItemPropertiesLiteral.Text = CULabelling.getString("ItemPropertiesLabel")
        CaptionLabel.InnerText = CULabelling.getString("CaptionLabel")
        DescriptionLabel.InnerText = CULabelling.getString("DescriptionLabel")
        LinkLabel.InnerText = "Link"
        CopyrightLabel.InnerText = "Copyright"
        AuthorLabel.InnerText = CULabelling.getString("AuthorLabel")
        ImageURLLabel.InnerText = CULabelling.getString("ImageURLLabel")
        FileNameLabel.InnerText = CULabelling.getString("FilenameLabel")

        ItemCategoryLiteral.Text = CULabelling.getString("ItemCategoryOptionalLabel")
        ItemCategoryLabel.InnerText = CULabelling.getString("SelectCategoryLabel")
        ItemTitleLiteral.Text = CULabelling.getString("ItemTitleOptionalLabel")
        ItemTitleLabel.InnerText = CULabelling.getString("SelectTitleLabel")
        ItemDescriptionLiteral.Text = CULabelling.getString("ItemDescriptionOptionalLabel")
        ItemLinkLiteral.Text = CULabelling.getString("ItemLinkOptionalLabel")
        ItemLinkLabel.InnerText = CULabelling.getString("SelectLinkLabel")
        ItemDateLiteral.Text = CULabelling.getString("ItemDateOptionalLabel")
        ItemDateLabel.InnerText = CULabelling.getString("SelectDateLabel")
        ItemAuthorLiteral.Text = CULabelling.getString("ItemAuthorOptionalLabel")
        ItemAuthorLabel.InnerText = CULabelling.getString("SelectAuthorLabel")
        ItemOutputCategoryLiteral.Text = CULabelling.getString("ItemOutputCategoryOptionalLabel")
        SaveButton.Text = CULabelling.getString("SaveButton")
        PreviewSubmit.Value = CULabelling.getString("PreviewButton")
        ' Builds the JavaScript preview call from the template URL, the object id, the language
        ' and the web id. Lang goes through ScriptValue, so it becomes either a number literal or
        ' a quoted, escaped string.
        PreviewSubmit.Attributes.Add("onClick", "preview('" & CUObj.Web.TemplateServer & filePath & "'," & CUObj.Id & "," & ScriptValue(Lang) & "," & CUObj.WebId & ")")
        ContainerInfo.Text = CULabelling.getString("ModifiedLabel") & ": " & CUObj.Modified
    End Sub

    ''' <summary>
    ''' Turns a value into a JavaScript literal. For example, "7" or " 7" gives 7, and "de" gives
    ''' "de" in double quotes, escaped by JavaScriptStringEncode.
    ''' </summary>
    Private Shared Function ScriptValue(ByVal value As String) As String
        Dim number As Integer
        If Integer.TryParse(value, number) Then
            Return number.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return System.Web.HttpUtility.JavaScriptStringEncode(value, True)
    End Function

    ''' <summary>
    ''' Fills the feed text boxes and builds the item dropdowns from the container's children,
    ''' preselecting the names that are stored in CUObj.
    ''' </summary>
    Private Sub Properties()
        CaptionTextBox.Text = CUObj.Caption
        DescriptionTextBox.Text = CUObj.Properties("Description").Value
        LinkTextBox.Text = CUObj.Properties("Link").Value
        CopyrightTextBox.Text = CUObj.Properties("Copyright").Value
        AuthorTextBox.Text = CUObj.Properties("Author").Value
        ImageURLTextBox.Text = CUObj.Properties("ImageURL").Value
        FileNameTextBox.Text = CUObj.Properties("FileName").Value

        CUObjList = CUObj.ObjectSets(1)
        CUObjContainer = CUObjList.Objects(1)
        ' Each counter equals the number of items inserted so far in its own dropdown. Each new
        ' item goes in at that position, and a match sets SelectedIndex to it. The selection is
        ' kept on the item itself, so the later inserts at index 0 do not move it.
        Dim cpTitle As Integer = 0
        Dim cpDate As Integer = 0
        Dim cpLink As Integer = 0
        Dim cpCategory As Integer = 0
        Dim cpAuthor As Integer = 0
        For Each listObj As Obj In CUObjContainer.Objects
            ' Field children always go to the title list. The WYSIWYG value then decides whether
            ' they also go to the category and author lists.
            If listObj.ClassId = CUClass.Field Then 'Textbox
                ItemTitleDropDown.Items.Insert(cpTitle, new ListItem(listObj.Caption, listObj.ObjName))
                If CUObj.Properties("ItemTitle").Value = listObj.ObjName Then
                    ItemTitleDropDown.SelectedIndex = cpTitle
                End If
                cpTitle += 1
                
                ' The values "3", "2" or empty qualify a field as a category. Unlike the other
                ' lists, this list uses the object Id as its value, not the name.
                If listObj.Properties("WYSIWYG").Value = "3" Or listObj.Properties("WYSIWYG").Value = "2" Or listObj.Properties("WYSIWYG").Value = "" Then
                    ItemCategoryDropDown.Items.Insert(cpCategory, new ListItem(listObj.Caption, CStr(listObj.Id)))
                    If CUObj.Properties("itemCategory").Value <> "" Then
                        ' The stored category has the form "id#key". For example, "42#news"
                        ' selects the field with Id 42 and keeps "news" as the category key.
                        Dim definedCategories As String() = CUObj.Properties("itemCategory").Value.Split("#"c)

                        ' A value with no "#" preselects nothing. CDbl throws if the first part is
                        ' not numeric.
                        If definedCategories.Length >= 2 Then
                            If CDbl(definedCategories(0)) = listObj.Id Then
                                ItemCategoryDropDown.SelectedIndex = cpCategory
                                Me.ViewState("categoryKey") = definedCategories(1)
                                ' Calls the handler directly so it renders the value dropdown for
                                ' the stored key. IsPostBack is False here, so the handler does
                                ' not save.
                                ItemCategoryDropDown_SelectedIndexChanged(Nothing, Nothing)
                            End If
                        End If
                    End If
                    cpCategory += 1
                End If

                ' Only "3" or empty qualify for the author list, so a "2" field can be a category
                ' but not an author.
                If listObj.Properties("WYSIWYG").Value = "3" Or listObj.Properties("WYSIWYG").Value = "" Then
                    ItemAuthorDropDown.Items.Insert(cpAuthor, new ListItem(listObj.Caption, listObj.ObjName))
                    If CUObj.Properties("ItemAuthor").Value = listObj.ObjName Then
                        ItemAuthorDropDown.SelectedIndex = cpAuthor
                    End If
                    cpAuthor += 1
                End If
            End If
            If listObj.ClassId = CUClass.Link Then 'Link
                ItemLinkDropDown.Items.Insert(cpLink, new ListItem(listObj.Caption, listObj.ObjName))
                If CUObj.Properties("ItemLink").Value = listObj.ObjName Then
                    ItemLinkDropDown.SelectedIndex = cpLink
                End If
                cpLink += 1
            End If
            ' Date and Field children both go to the date list, so a plain Field appears in both
            ' the title list and the date list.
            If listObj.ClassId = CUClass.DateField Or listObj.ClassId = CUClass.Field Then 'Date
                ItemDateDropDown.Items.Insert(cpDate, new ListItem(listObj.Caption, listObj.ObjName))
                If CUObj.Properties("ItemDate").Value = listObj.ObjName Then
                    ItemDateDropDown.SelectedIndex = cpDate
                End If
                cpDate += 1
            End If
        Next
        ' Each list gets a placeholder with an empty value at index 0. Its empty value is what
        ' SaveProperties stores when nothing is chosen.
        ItemCategoryDropDown.Items.Insert(0, new ListItem("all", ""))
        ItemTitleDropDown.Items.Insert(0, new ListItem("none", ""))
        ItemLinkDropDown.Items.Insert(0, new ListItem("none", ""))
        ItemDateDropDown.Items.Insert(0, new ListItem("none", ""))
        ItemAuthorDropDown.Items.Insert(0, new ListItem("none", ""))

        Call DescriptionProperty()
        Call OutputCategoryProperty()
    End Sub

    Private Sub PubDateProperty()

    End Sub

    ''' <summary>
    ''' For each position i from 0 to the child count, emits a select named
    ''' ItemDescriptionDropDown{i} that lists every child. Three children give four selects. The
    ''' stored value is a ";" list of names, and position i is preselected when element i matches a
    ''' name. For example, "title;body" selects title in the first select, body in the second, and
    ''' none in the rest.
    ''' </summary>
    Private Sub DescriptionProperty()
        Dim arrDescription() As String
        Dim separator As String = ";"
        Dim cdelm As Char() = separator.ToCharArray()
        arrDescription = CUObj.Properties("itemDescription").Value.Split(cdelm)
        strDescription = ""
        For i = 0 To CUObjContainer.Objects.Count
            strDescription = strDescription & "<div><label>Position " & i + 1 & " </label>"
            strDescription = strDescription & "<select name=""ItemDescriptionDropDown" & i & """ class=""m"">"
            strDescription = strDescription & "<option value="""">none</option>"
            For Each listObj As Obj In CUObjContainer.Objects
                ' The name and caption are HTML-encoded before they are placed in the attribute
                ' and the option text.
                strDescription = strDescription & "<option value=""" & System.Web.HttpUtility.HtmlAttributeEncode(listObj.ObjName) & """"
                If arrDescription.Length > i Then
                    If arrDescription(i) = listObj.ObjName Then
                        strDescription &= "selected=""selected"""
                    End If
                End If
                strDescription = strDescription & ">" & System.Web.HttpUtility.HtmlEncode(listObj.Caption) & "</option>"
            Next
            strDescription = strDescription & "</select></div>"
        Next i
    End Sub
    ''' <summary>
    ''' Builds the same markup as DescriptionProperty, but from itemOutputCategory and with select
    ''' names ItemOutputCategoryDropDown{i}.
    ''' </summary>
    Private Sub OutputCategoryProperty()
        Dim arrDescription() As String
        Dim separator As String = ";"
        Dim cdelm As Char() = separator.ToCharArray()
        arrDescription = CUObj.Properties("itemOutputCategory").Value.Split(cdelm)
        strOutputCategory = ""

        For i = 0 To CUObjContainer.Objects.Count
            strOutputCategory = strOutputCategory & "<div><label>Position " & i + 1 & " </label>"
            strOutputCategory = strOutputCategory & "<select name=""ItemOutputCategoryDropDown" & i & """ class=""m"">"
            strOutputCategory = strOutputCategory & "<option value="""">none</option>"
            For Each listObj As Obj In CUObjContainer.Objects
                strOutputCategory = strOutputCategory & "<option value=""" & System.Web.HttpUtility.HtmlAttributeEncode(listObj.ObjName) & """"
                If arrDescription.Length > i Then
                    If arrDescription(i) = listObj.ObjName Then
                        strOutputCategory &= "selected=""selected"""
                    End If
                End If
                strOutputCategory = strOutputCategory & ">" & System.Web.HttpUtility.HtmlEncode(listObj.Caption) & "</option>"
            Next
            strOutputCategory = strOutputCategory & "</select></div>"
        Next i
    End Sub


    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        SaveProperties()
    End Sub

    ''' <summary>
    ''' Copies the text boxes, the dropdowns and the posted select lists back into CUObj's
    ''' properties, then rebuilds both HTML lists so they show the saved selections.
    ''' </summary>
    Private Sub SaveProperties()
        CUObj.Caption = CaptionTextBox.Text
        CUObj.Properties("Description").Value = DescriptionTextBox.Text

        CUObj.Properties("Link").Value = LinkTextBox.Text
        CUObj.Properties("Copyright").Value = CopyrightTextBox.Text
        CUObj.Properties("Author").Value = AuthorTextBox.Text
        CUObj.Properties("ImageURL").Value = ImageURLTextBox.Text
        CUObj.Properties("FileName").Value = FileNameTextBox.Text
        ' Each dropdown has its placeholder, so a selected item is always present.
        CUObj.Properties("ItemTitle").Value = ItemTitleDropDown.SelectedItem.Value
        CUObj.Properties("ItemLink").Value = ItemLinkDropDown.SelectedItem.Value
        CUObj.Properties("ItemDate").Value = ItemDateDropDown.SelectedItem.Value
        CUObj.Properties("ItemAuthor").Value = ItemAuthorDropDown.SelectedItem.Value
        CUObj.Properties("ItemCategory").Value = ItemCategoryDropDown.SelectedItem.Value
        ' The "#" is added only when a category id was chosen. The key from the posted value
        ' dropdown then completes the "id#key" form, for example "42" + "#" + "news".
        If ItemCategoryDropDown.SelectedItem.Value <> "" Then
            CUObj.Properties("ItemCategory").Value &= "#"
        End If

        ' ItemCategoryValueDropDown is the select that MaskBox renders in the category handler.
        If Request.Form("ItemCategoryValueDropDown") <> "" Then
            CUObj.Properties("ItemCategory").Value &= Request.Form("ItemCategoryValueDropDown")
            ' Keeps the key in view state and re-renders the value dropdown with it selected.
            ' Clearing refresh first stops the handler from calling back into this method.
            Me.ViewState("categoryKey") = Request.Form("ItemCategoryValueDropDown")
            Me.refresh = False
            ItemCategoryDropDown_SelectedIndexChanged(Nothing, Nothing)
        End If


        Dim ItemDescription As String = ""
        ' Reloaded here because Properties does not run on a postback, which leaves these fields
        ' unset in this request.
        CUObjList = CUObj.ObjectSets(1)
        CUObjContainer = CUObjList.Objects(1)

        ' Collects the non-empty posted selects in position order, with a ";" before every value
        ' except the first. For example, positions "title", "", "body" give "title;body", so empty
        ' positions close up.
        For i = 0 To CUObjContainer.Objects.Count
            If Request.Form("ItemDescriptionDropDown" & i) <> "" Then
                If ItemDescription <> "" And ItemDescription.LastIndexOf(";") <> ItemDescription.Length Then
                    ItemDescription &= ";"
                End If
                ItemDescription &= Request.Form("ItemDescriptionDropDown" & i)
            End If
        Next i
        CUObj.Properties("ItemDescription").Value = ItemDescription
        ' Rebuilds strDescription from the value just stored.
        Call DescriptionProperty()

        Dim ItemOutputCategory As String = ""
        CUObjList = CUObj.ObjectSets(1)
        CUObjContainer = CUObjList.Objects(1)

        ' Uses the same collection steps as the description loop, but over the
        ' ItemOutputCategoryDropDown selects.
        For i = 0 To CUObjContainer.Objects.Count
            If Request.Form("ItemOutputCategoryDropDown" & i) <> "" Then
                If ItemOutputCategory <> "" And ItemOutputCategory.LastIndexOf(";") <> ItemOutputCategory.Length Then
                    ItemOutputCategory &= ";"
                End If
                ItemOutputCategory &= Request.Form("ItemOutputCategoryDropDown" & i)
            End If
        Next i
        CUObj.Properties("ItemOutputCategory").Value = ItemOutputCategory
        Call OutputCategoryProperty()
    End Sub

    ''' <summary>
    ''' Renders the value dropdown for the chosen category field. Properties and SaveProperties also
    ''' call it directly with Nothing arguments.
    ''' </summary>
    Protected Sub ItemCategoryDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ItemCategoryDropDown.SelectedIndexChanged
        Me.ltrCategoryValueDropDown.Text = ""

        Dim categoryObjId As Integer = 0

        ' "all" has an empty value, so the parse fails or gives 0. Then the literal stays empty
        ' and no value dropdown is shown.
        If Integer.TryParse(ItemCategoryDropDown.SelectedValue, categoryObjId) And categoryObjId > 0 Then
            Dim categoryObj = New Field
            categoryObj.Load(categoryObjId)

            ' When a key is known, the field's Value is set to that key before MaskBox renders, so
            ' the key appears selected. The saved content is then put back.
            If Not Me.ViewState("categoryKey") Is Nothing Then
                Dim savedContent As String = categoryObj.Value

                categoryObj.Properties("Value").Value = Me.ViewState("categoryKey").ToString
                categoryObj.Load(categoryObjId)

                ltrCategoryValueDropDown.Text = categoryObj.MaskBox("ItemCategoryValueDropDown")

                categoryObj.Properties("Value").Value = savedContent
            Else
                ltrCategoryValueDropDown.Text = categoryObj.MaskBox("ItemCategoryValueDropDown")
            End If
        End If

        ' A change made by the user on a postback saves the form at once. The first load is
        ' skipped, and so is the call from SaveProperties, where refresh is False.
        If IsPostBack And refresh Then
            Me.SaveProperties()
        End If
    End Sub
End Class
