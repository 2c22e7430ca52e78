' Shows a plain-text preview of a newsletter mail. Every request loads the mail whose id is in the
' query string and builds labels for the user's UI language. On the first request only, it sets
' the captions and reads the template server from the parent delivery object. It then fetches the
' rendered plain-text template over HTTP and passes the result through a chain of text conversions
' into the text box.
Imports Renmenex.ContentUpdate.BusinessLogic
Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling
Imports Renmenex.Utility
Public Class PlainText
    Inherits System.Web.UI.Page

    Private CUMail As Mail
    ''' <summary>
    ''' Parent delivery object whose TemplateServer property gives the base of the preview URL.
    ''' </summary>
    Private CUDelivery As Obj
    Private WebID As String
    Private Lang As String
    Private TemplateURL As String
    ''' <summary>
    ''' Scheme prefix for the template URL; left empty when the template server value already starts
    ''' with "https:".
    ''' </summary>
    Private strHTTP As String
    Private MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Das Design des Web Form Designers wird für diesen Aufruf benötigt.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CUMail = New Mail()
        CUMail.Load(CInt(Request.QueryString("page_id")))
        WebID = Request.QueryString("WebID")
        Lang = Request.QueryString("Lang")
        Dim option_params As String = String.Empty

        ' "params" is forwarded only together with "option", and both are URL-encoded into the
        ' template query.
        If Not Request.QueryString("option") Is Nothing Then
            option_params &= "&option=" & Server.UrlEncode(Request.QueryString("option"))
            If Not Request.QueryString("params") Is Nothing Then
                option_params &= "&params=" & Server.UrlEncode(Request.QueryString("params"))
            End If
        End If

        ' Falls back to language "0" when reading the UI language throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch ex As Exception

        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        If Not IsPostBack Then

            'Labelling
            Labelling()

            CUDelivery = CUMail.GetParentObjects(CUClass.Delivery)(1)
            ' An empty TemplateServer ends the response with a message before any fetch is
            ' attempted.
            If CUDelivery.Properties("TemplateServer").Value = "" Then
                Response.Write("TemplateServer nicht Angegeben")
                Response.End()
            End If

            strHTTP = "http://"
            If Not Request.Url.AbsoluteUri.ToString().Substring(0, 5) = "http:" Then
                strHTTP = "https://"
            End If

            If CUDelivery.Properties("TemplateServer").Value.Substring(0, 6) = "https:" Then
                strHTTP = ""
            End If

            ' The URL is the server, then the template path, then fixed preview flags, the mail
            ' id, Lang, WebID and any forwarded option parameters.
            PlainTextTextBox.Text = Renmenex.ContentUpdate.Page.GrabPage(strHTTP & CUDelivery.Properties("TemplateServer").Value & CUMail.Properties("PlainTextTemplate").Value & "?Mail=true&PlainText=true&preview=true&Page_id=" & CUMail.Id & "&Lang=" & Server.UrlEncode(Lang) & "&WebID=" & Server.UrlEncode(WebID) & option_params, "GET", "")
            ' Each step works on the previous step's output, so the order of these conversions
            ' decides the final text.
            PlainTextTextBox.Text = Utility.EditorReplaceUmlaut(PlainTextTextBox.Text, True)
            PlainTextTextBox.Text = UtilWysiwyg.ListToPlaintext(UtilCommon.RemoveTags(PlainTextTextBox.Text))
            PlainTextTextBox.Text = UtilWysiwyg.BreakToNewline(PlainTextTextBox.Text)
            PlainTextTextBox.Text = UtilWysiwyg.EditorRemoveTags(PlainTextTextBox.Text)
            PlainTextTextBox.Text = UtilWysiwyg.TrimStartSpace(PlainTextTextBox.Text)
            ' Count -1 replaces every "[enter]" marker, and CompareMethod.Text matches it
            ' case-insensitively.
            PlainTextTextBox.Text = Replace(PlainTextTextBox.Text, "[enter]", vbNewLine, 1, -1, CompareMethod.Text)

        End If

    End Sub

    ''' <summary>
    ''' Reads CUMail, so it must run after the mail has been loaded in Page_Load.
    ''' </summary>
    Private Sub Labelling()

        TitleLabel.InnerText = CULabelling.getString("TextPreviewButton")
        ' A Literal renders its text as-is, so the &nbsp; entities below show as spaces. InnerText
        ' here is HTML-encoded, so the caption shows literally.
        Dim legend As System.Web.UI.HtmlControls.HtmlContainerControl = CType(Page.FindControl("PlainTextLegend"), System.Web.UI.HtmlControls.HtmlContainerControl)
        legend.InnerText = "Newsletter: " & CUMail.Caption
        TabLabel.Text = CULabelling.getString("PreviewLabel")


        ContainerInfo.Text = CULabelling.getString("CreatedLabel") & ": " & CUMail.Created & "  &nbsp;&nbsp; "
        ContainerInfo.Text += CULabelling.getString("ModifiedLabel") & ": " & CUMail.Modified & "  &nbsp;&nbsp; "
        ContainerInfo.Text += CULabelling.getString("LastUserLabel") & ": " & CUMail.LastUserId.ToString()
    End Sub

#Region "Vom Web Form Designer generierter Code"

    'Hinweis: Die folgende Prozedur ist für den Web Form Designer erforderlich.
    'Das Bearbeiten kann mit dem Web Form Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

End Class
