Option Strict Off
Option Explicit On
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class SelectLink
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reloaded from the query string on every request, postbacks included, so each event handler
    ''' works on a fresh copy of the link and not on state kept from an earlier request.
    ''' </summary>
    Private CuObj As Link
    Private CuWeb As Obj
    Public Lang As String
    Public ObjID As String
    Private MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Set by each event handler before it calls SaveProperties. It starts as False on every
    ''' request, so only the save path writes form values back into the link.
    ''' </summary>
    Dim isSave As Boolean = False

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: Dieser Aufruf ist für den Webformular-Designer erforderlich.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '' ML aus Profile holen falls vorhanden.
        MaskLanguage = "0"
        ' If the profile's UI language cannot be read, the exception is swallowed and the mask
        ' language stays "0".
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try

        Me.CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        Validation.Visible = False
        '' Create Link object and select the right link according 
        '' to the given query strings
        Me.CuObj = New Link()
        ' A missing obj_id reaches CInt as Nothing, which converts to 0.
        Me.CuObj.Load(CInt(Request.QueryString("obj_id")))


        ''Lang
        Lang = UtilCommon.GetDefaultLanguage().ToString()
        ' In Visual Basic, Nothing compares equal to "", so a missing or empty lang parameter
        ' keeps the default language.
        If Not (Request.QueryString("lang") = "") Then
            Lang = Request.QueryString("lang")
        End If
        ' Lang must be numeric. A value such as "abc" makes CInt throw.
        Me.CuObj.LanguageCode = CInt(Lang)

        Me.CuObj.WebId = CInt(Request.QueryString("WebID"))
        Me.ObjID = CStr(Me.CuObj.Id)

        Me.CuWeb = Me.CuObj.Web

        '' Labelling, load labels and properties
        '' from link object
        If Not IsPostBack Then
            Labelling()
            LoadProperties()
            LinkId.Text = Me.CuObj.Id.ToString
        End If
    End Sub

    Private Sub Labelling()
        '' Set labels for controls using the application Labelling componont
        ActiveTabLiteral.Text = CULabelling.getString("LinkLabel")
        LegendLabel.InnerText = CULabelling.getString("CreateChangeLinkLabel")
        OriginLabel.InnerText = CULabelling.getString("OriginLabel")

        'origin
        CaptionLabel.InnerText = CULabelling.getString("TextLabel")
        InternLabel.InnerText = CULabelling.getString("InternalLinkLabel")
        ExternLabel.InnerText = CULabelling.getString("ExternalAndEmailLabel")
        URLLabel.InnerText = "URL / E-Mail"

        'target
        PageLabel.InnerText = CULabelling.getString("PageLabel")
        TargetLabel.InnerText = CULabelling.getString("OpenInLabel")

        ' The item order is fixed: 0 same frame, 1 new window, 2 other. The Select Case blocks
        ' below read and write SelectedIndex by these positions.
        TargetDropDown.Items.Insert(0, New ListItem(CULabelling.getString("SameFrameLabel"), "_self"))
        TargetDropDown.Items.Insert(1, New ListItem(CULabelling.getString("NewWindowLabel"), "_blank"))
        TargetDropDown.Items.Insert(2, New ListItem(CULabelling.getString("OtherLabel") + ":", ""))

        SaveButton.Text = CULabelling.getString("SaveButton")
        DeleteButton.Text = CULabelling.getString("DeleteButton")
        UrlPreviewButton.Value = CULabelling.getString("PreviewButton")
        UrlPreviewButton.Attributes.Add("onClick", "openURL()")
        MessageText.InnerText = CULabelling.getString("MessageSaveLabel")

        CloseButton.Value = CULabelling.getString("CloseButton")
    End Sub

    ''' <summary>
    ''' Redisplays the form after a postback. The branch depends on which radio button is checked,
    ''' not on the link's stored internal flag, so switching mode immediately shows that mode's
    ''' fields.
    ''' </summary>
    Private Sub ReadProperties()
        CaptionTextBox.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(UtilCommon.RevertToSpecialCharacter(DirectCast(CuObj, Obj).Properties("Description").Value), True)

        Dim index As Integer
        If InternRadioButton.Checked Then
            '' entspricht nun Get bzw. Set für Objekte
            If Me.CuObj.TargetPage.Id > 0 Then
                PageCaption.Text = Me.CuObj.TargetPage.Caption
                PageID.Value = CStr(Me.CuObj.TargetPage.Id)

                ' GET Link to selected page
                Dim p As New Page
                p.Load(CInt(PageID.Value))
                ' Preview is set before Link is read, so the preview URL is taken with that flag
                ' on.
                p.Preview = True
                PreviewURL.Value = p.Link
            End If

            ' In internal mode both the page and URL sections end up hidden, and the page is
            ' chosen through the explorer frame instead.
            PageDiv.Visible = True
            PageDiv.Visible = False
            URLDiv.Visible = False

            InternRadioButton.Checked = True
            ' The explorer gets the link language, the current target page id (0 or less when none
            ' is set) and the Options property as its start object.
            ExplorerIFrame.Attributes.Add("src", "PageExplorer.aspx?Lang=" + CStr(Me.CuObj.LanguageCode) + "&CurrentObj=" + CStr(Me.CuObj.TargetPage.Id) + "&StartObj=" + DirectCast(CuObj, Obj).Properties("Options").Value)
            ExplorerIFrame.Visible = True

        Else
            URLTextBox.Text = DirectCast(CuObj, Obj).Properties("Value").Value


            PreviewURL.Value = DirectCast(CuObj, Obj).Properties("Value").Value
            PageDiv.Visible = False
            URLDiv.Visible = True
            ExternRadiobutton.Checked = True
            ExplorerIFrame.Visible = False
        End If

        'target
        Select Case DirectCast(CuObj, Obj).Properties("Target").Value
            ' Maps the stored target to a drop-down index.
            Case "_self"
                index = 0
            ' "_new" and "_blank" both show as the new-window entry, and a later save writes
            ' "_blank".
            Case "_new", "_blank"
                index = 1
            ' Any other value, including an empty one, selects "Other". The raw value goes into
            ' the text box, so "_top" shows index 2 with "_top" in TargetTextBox.
            Case Else
                index = 2
                TargetTextBox.Text = DirectCast(CuObj, Obj).Properties("Target").Value
        End Select

        ' With no URL yet, the label shows the localized "choose" prompt.
        If Me.CuObj.Url <> "" Then
            LinkText.Text = Me.CuObj.Url
        Else
            LinkText.Text = CULabelling.getString("ChooseLabel")
        End If

        TargetDropDown.SelectedIndex = index
    End Sub

    ''' <summary>
    ''' Used only on the first request. It picks the mode from the link's own internal flag and then
    ''' fills the same controls ReadProperties fills.
    ''' </summary>
    Private Sub LoadProperties()
        CaptionTextBox.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(UtilCommon.RevertToSpecialCharacter(DirectCast(CuObj, Obj).Properties("Description").Value), True)
        Dim index As Integer
        If Me.CuObj.Intern() Then
            '' entspricht nun Get bzw. Set für Objekte
            If Me.CuObj.TargetPage.Id > 0 Then
                PageCaption.Text = Me.CuObj.TargetPage.Caption
                PageID.Value = CStr(Me.CuObj.TargetPage.Id)

                ' GET Link to selected page
                Dim p As New Page
                p.Load(CInt(PageID.Value))
                p.Preview = True
                PreviewURL.Value = p.Link

            End If

            PageDiv.Visible = True
            PageDiv.Visible = False
            URLDiv.Visible = False

            InternRadioButton.Checked = True
            ExplorerIFrame.Attributes.Add("src", "PageExplorer.aspx?Lang=" + CStr(Me.CuObj.LanguageCode) + "&CurrentObj=" + CStr(Me.CuObj.TargetPage.Id) + "&StartObj=" + DirectCast(CuObj, Obj).Properties("Options").Value)
            ExplorerIFrame.Visible = True
        Else
            URLTextBox.Text = DirectCast(CuObj, Obj).Properties("Value").Value

            PreviewURL.Value = DirectCast(CuObj, Obj).Properties("Value").Value
            PageDiv.Visible = False
            URLDiv.Visible = True
            ExternRadiobutton.Checked = True
            ExplorerIFrame.Visible = False
        End If

        'target
        Select Case DirectCast(CuObj, Obj).Properties("Target").Value
            Case "_self"
                index = 0
            Case "_new", "_blank"
                index = 1
            Case Else
                index = 2
                TargetTextBox.Text = DirectCast(CuObj, Obj).Properties("Target").Value
        End Select

        If Me.CuObj.Url <> "" Then
            LinkText.Text = Me.CuObj.Url
        Else
            LinkText.Text = CULabelling.getString("ChooseLabel")
        End If

        TargetDropDown.SelectedIndex = index

    End Sub

    ''' <summary>
    ''' Writes the form into the link, then rebuilds the display from the updated link.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        '' Save contents and properties of containers and Tags
        isSave = True
        Me.SaveProperties()
        Me.ReadProperties()
    End Sub

    ''' <summary>
    ''' With isSave False, as in the radio-button handlers, nothing is written to the link and only
    ''' the validation panel is hidden.
    ''' </summary>
    Private Sub SaveProperties()
        '' Save contents and properties of containers and Tags

        ' wird immer gespeichert! (keine Abfrage)
        If isSave Then
            DirectCast(CuObj, Obj).Properties("Description").Value = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(UtilCommon.ConvertSpecialCharacterToHtmlEntites(CaptionTextBox.Text, False), False)
        End If

        If InternRadioButton.Checked Then
            ' Internal mode is stored only once a page has been picked. An empty PageID leaves
            ' Value and Intern unchanged.
            If isSave And PageID.Value <> "" Then
                DirectCast(CuObj, Obj).Properties("Value").Value = PageID.Value
                Me.CuObj.Intern = True
            End If
        Else
            If (isSave) Then
                If Not (URLTextBox.Text.ToLower.StartsWith("http")) And Not (URLTextBox.Text.ToLower.StartsWith("ftp")) And Not (URLTextBox.Text.ToLower.StartsWith("https")) And Not (URLTextBox.Text.ToLower.StartsWith("mailto")) And (URLTextBox.Text.IndexOf("@") <= -1 Or URLTextBox.Text.IndexOf(":") > -1) And Not (UtilCommon.IsPhoneNumber(URLTextBox.Text)) Then
                    If URLTextBox.Text <> "" Then
                        URLTextBox.Text = "http://" + URLTextBox.Text
                    End If
                End If

                DirectCast(CuObj, Obj).Properties("Value").Value = URLTextBox.Text
                Me.CuObj.Intern = False
            End If
        End If

        If (isSave) Then
            'target
            Select Case TargetDropDown.SelectedIndex
                ' Index 2 ("Other") takes the free text. The other entries store their own values,
                ' "_self" or "_blank".
                Case 2
                    DirectCast(CuObj, Obj).Properties("Target").Value = TargetTextBox.Text
                Case Else
                    DirectCast(CuObj, Obj).Properties("Target").Value = TargetDropDown.SelectedValue
            End Select

            ' Runs after every property write, so it receives the link with its new values.
            EditorControls.ContainerEditor.ChangeAllStatus(CuObj)

            ' Refreshes the link label from the link's URL after the writes, using the choose
            ' prompt when that URL is empty.
            LinkText.Text = Me.CuObj.Url

            If LinkText.Text = "" Then
                LinkText.Text = CULabelling.getString("ChooseLabel")
            End If
        End If

        If (isSave) Then
            ' Page_Load hides this panel on every request, so the save message appears only in the
            ' response to a save.
            Validation.Visible = True
        Else
            Validation.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Clears the link's stored values in memory and redisplays the form. Because isSave is False,
    ''' the validation message stays hidden.
    ''' </summary>
    Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteButton.Click
        isSave = False
        Me.CuObj.Intern = False
        DirectCast(CuObj, Obj).Properties("Value").Value = ""
        DirectCast(CuObj, Obj).Properties("Target").Value = ""
        DirectCast(CuObj, Obj).Properties("Description").Value = ""
        DirectCast(CuObj, Obj).Properties("Intern").Value = ""
        ' Clears the hidden page id so a later save in internal mode does not store the previous
        ' page again.
        PageID.Value = ""

        ReadProperties()
    End Sub

    ''' <summary>
    ''' Switching mode only redisplays the form. With isSave False, SaveProperties changes nothing
    ''' on the link.
    ''' </summary>
    Private Sub ExternRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExternRadiobutton.CheckedChanged
        isSave = False
        Me.SaveProperties()
        Me.ReadProperties()
    End Sub

    ''' <summary>
    ''' Same flow as the external button: no write, only a redisplay in internal mode, which also
    ''' shows the explorer frame.
    ''' </summary>
    Private Sub InternRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InternRadioButton.CheckedChanged
        isSave = False
        Me.SaveProperties()
        Me.ReadProperties()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

End Class
