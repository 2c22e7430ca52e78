' Backs the link dialog of the WYSIWYG editor. On every request Page_Load picks the interface
' language for the labels, loads the Link named by the obj_id query value, and applies the lang,
' iframeid and WebID query values to it. Only on the first request does it fill the captions and
' target choices, and it shows the file-link option when the link's "filelinkset" property is "1".
' The delete handler relies on CuObj being loaded by Page_Load, which ASP.NET runs before control
' events.
#Region " Imports "

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate
Imports Renmenex.MessageHandler
Imports Renmenex.Contact
Imports Renmenex.Utility
Imports Renmenex.MultiText
Imports Renmenex.Labelling

#End Region

Public Class WysiwygSelectLink
    Inherits System.Web.UI.Page

#Region "Declarations"

    ''' <summary>
    ''' Rebuilt from the query string on every request, so each handler works on a freshly loaded
    ''' link.
    ''' </summary>
    Protected CuObj As Link
    Protected CuWeb As Obj
    ''' <summary>
    ''' Kept as text but later converted with CInt, so it must hold a numeric language code.
    ''' </summary>
    Public Lang As String
    Public ObjID As String
    ''' <summary>
    ''' Stays Nothing unless the query string carries a non-empty iframeid.
    ''' </summary>
    Protected iframeid As String
    Private MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

#End Region

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub
    Protected WithEvents message As System.Web.UI.WebControls.Label
    Protected WithEvents Save As HtmlControls.HtmlInputButton
    Protected WithEvents TitleLiteral As System.Web.UI.WebControls.Literal
    Protected WithEvents Legend1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PageTextBox As System.Web.UI.WebControls.TextBox
    Protected WithEvents PagePreviewButton As System.Web.UI.HtmlControls.HtmlInputButton

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Page events "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' "0" is the fallback that stays if reading Identity.UILanguageId throws, because the
        ' empty Catch swallows any error.
        Me.MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        ' Created after the language is settled so every getString call returns text in that
        ' language.
        CULabelling = New Labelling.Labelling(Me.MaskLanguage)

        Validation.Visible = False

        'Object laden
        CuObj = New Link()
        CuObj.Load(Request.QueryString("obj_id"))

        Lang = UtilCommon.GetDefaultLanguage()
        ' In VB a missing query value (Nothing) compares equal to "", so an absent or empty lang
        ' keeps the default.
        If Not Request.QueryString("lang") = "" Then
            Lang = Request.QueryString("lang")
        End If

        If Not Request.QueryString("iframeid") = "" Then
            iframeid = Request.QueryString("iframeid")
        End If

        ' CInt fails on a non-numeric code, for example "de", while "2" becomes 2.
        CuObj.LanguageCode = CInt(Lang)
        CuObj.WebId = Request.QueryString("WebID")

        ObjID = CuObj.Id
        CuWeb = CuObj.Web

        'Wenn Seite zum ersten mal geladen wird...
        If Not IsPostBack Then

            Labelling()

            ' Only the exact value "1" shows the file-link choice; an empty or any other value
            ' hides it.
            If Not CuObj.Properties("filelinkset").Value = "1" Then
                Me.FileLinkRadiobutton.Visible = False
                Me.FileLinkLabel.Visible = False
            Else
                Me.FileLinkRadiobutton.Visible = True
                Me.FileLinkLabel.Visible = True
            End If

        End If

    End Sub

    Private Sub Labelling()
        ActiveTabLiteral.Text = CULabelling.getString("LinkLabel")
        LegendLabel.InnerText = CULabelling.getString("CreateChangeLinkLabel")
        OriginLabel.InnerText = CULabelling.getString("OriginLabel")
        CaptionLabel.InnerText = CULabelling.getString("TextLabel")
        InternLabel.InnerText = CULabelling.getString("InternalLinkLabel")
        ExternLabel.InnerText = CULabelling.getString("ExternalAndEmailLabel")
        FileLinkLabel.InnerText = CULabelling.getString("FileLinkLabel")
        FileNameLabel.InnerText = CULabelling.getString("FileNameLabel")
        LinkFileError.InnerText = CULabelling.getString("LinkFileError")
        URLLabel.InnerText = "URL / E-Mail"
        PageLabel.InnerText = CULabelling.getString("PageLabel")
        TargetLabel.InnerText = CULabelling.getString("OpenInLabel")
        ' The fixed indexes 0 to 2 place these choices ahead of any items already in the list, and
        ' the empty value of the third marks it apart from "_self" and "_blank".
        TargetDropDown.Items.Insert(0, New ListItem(CULabelling.getString("SameFrameLabel"), "_self"))
        TargetDropDown.Items.Insert(1, New ListItem(CULabelling.getString("NewWindowLabel"), "_blank"))
        TargetDropDown.Items.Insert(2, New ListItem(CULabelling.getString("OtherLabel") & ":", ""))
        ' Joins two labels into one caption, giving for example "Save / Close".
        btnSave.Value = String.Format("{0} / {1}", CULabelling.getString("SaveButton"), CULabelling.getString("Close2Button"))
        btnDelete.Value = CULabelling.getString("DeleteButton")
        UrlPreviewButton.Value = CULabelling.getString("PreviewButton")
        UrlPreviewButton.Attributes.Add("onClick", "openURL()")
        MessageText.InnerText = CULabelling.getString("MessageSaveLabel")
        CloseButton.Value = CULabelling.getString("CloseButton")

    End Sub

    ''' <summary>
    ''' Clears the loaded link's caption, its internal flag and its Value and Target properties.
    ''' </summary>
    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click

        ' Daten löschen, Felder auf leer setzen
        CuObj.Caption = ""
        CuObj.Intern = False
        CuObj.Properties("Value").Value = ""
        CuObj.Properties("Target").Value = ""


    End Sub

#End Region

End Class
