' Shows one field's stored rich-text value, read-only, in a FreeTextBox editor. Page_Load reads
' webid, timestampId, Lang, Field_id, w and h from the query string and loads a FieldHistory. It
' then sets the editor's language, size and text. The text is reworked per browser before display.
' GetSupportFolder and GetCssFolder build absolute URLs from the current request for the editor's
' assets.
Imports System.Data
Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling

Partial Public Class wysiwyg10History
    Inherits System.Web.UI.Page
    Private strCSS As String

    Protected Field As FieldHistory
    Private CULabelling As Renmenex.Labelling.Labelling
    Protected CutCopyMessage As String
    Protected ConfirmDeleteFormatMessage As String
    Protected PasteMessage As String
    Protected SafariPasteMessage As String

    Protected webid As String = "0"
    Protected current_obj_id = "0"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The string "0" is converted implicitly. The empty Catch swallows any error from reading
        ' Identity.UILanguageId, so labels then fall back to language 0.
        Dim UILanguageId As Integer = "0"
        Try
            UILanguageId = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(UILanguageId)
        CutCopyMessage = CULabelling.getString("CopyCutMessageLabel")
        PasteMessage = CULabelling.getString("PasteMessageLabel")
        SafariPasteMessage = CULabelling.getString("SafariPasteMessageLabel")
        ConfirmDeleteFormatMessage = CULabelling.getString("ConfirmDeleteFormatMessage")

        If Not Request.QueryString("webid") Is Nothing Then
            webid = Request.QueryString("webid")
        End If
        Field = New FieldHistory

        ' CInt returns 0 for a missing parameter but throws on non-numeric text. TimestampId and
        ' LanguageCode are set before Load is called.
        Field.TimestampId = CInt(Request.QueryString("timestampId"))
        Field.LanguageCode = CInt(Request.QueryString("Lang"))
        Field.Load(CInt(Request.QueryString("Field_id")))
        current_obj_id = Request.QueryString("Field_id")


        Dim width As Integer = 0
        Dim height As Integer = 0
        ' On a missing or non-numeric value, TryParse leaves the result at 0, giving a zero-sized
        ' editor.
        Integer.TryParse(Request.QueryString("w"), width)
        Integer.TryParse(Request.QueryString("h"), height)

        ' Lang 1, 2 and 3 map to French, Italian and English. Any other value, including 0, gives
        ' German.
        Select Case Field.LanguageCode
            Case 1 ' French
                FreeTextBox1.Language = "fr-FR"
            Case 2 ' Italian
                FreeTextBox1.Language = "it-IT"
            Case 3 ' English
                FreeTextBox1.Language = "en-US"
            Case Else
                FreeTextBox1.Language = "de-DE"
        End Select

        FreeTextBox1.Width = width
        FreeTextBox1.Height = height
        FreeTextBox1.ReadOnly = True
        FreeTextBox1.Text = Field.Properties("value").LongValue
        ' This runs only when the browser name is exactly "firefox", ignoring case. For example,
        ' "<strong>x</strong>" becomes "<b>x</b>".
        If "firefox".Equals(Request.Browser.Browser.ToString().ToLower()) Then
            FreeTextBox1.Text = ChangeTags(FreeTextBox1.Text)
        End If

        ' Unlike the check above, this IndexOf test is case-sensitive and also matches names that
        ' merely contain "Firefox" or "Safari".
        If Request.Browser.Browser.IndexOf("Firefox") >= 0 Or Request.Browser.Browser.IndexOf("Safari") >= 0 Then
            If FreeTextBox1.Text = "" Then
                FreeTextBox1.Text = "<p id='removeme'><br class=""trailing""/></p>"
            Else
                ' Only a literal "<p>" counts. Text whose paragraphs carry attributes, such as "<p
                ' class=a>", is still wrapped.
                If FreeTextBox1.Text.IndexOf("<p>") < 0 Then
                    FreeTextBox1.Text = "<p id='removeme'>" & Utility.EditorFirefoxCompat(FreeTextBox1.Text) & "</p>"
                End If
                FreeTextBox1.Text = UtilWysiwyg.LinkSafeOutput(FreeTextBox1.Text, False)
            End If
            ' A lone bold line break is treated as empty and gets the same "removeme" placeholder
            ' as blank text.
            If FreeTextBox1.Text = "<p><strong><br/></strong></p>" Then
                FreeTextBox1.Text = "<p id='removeme'><br class=""trailing""/></p>"
            End If
        Else
            If FreeTextBox1.Text = "" Then
                ' Other browsers get a single space for empty text.
                FreeTextBox1.Text = " "
            Else
                FreeTextBox1.Text = UtilWysiwyg.LinkSafeOutput(FreeTextBox1.Text, True)
                FreeTextBox1.Text = UtilWysiwyg.LinkTitleEncode(FreeTextBox1.Text)
            End If
        End If

        FreeTextBox1.EnableHtmlMode = False

        FreeTextBox1.SupportFolder = GetSupportFolder()
        ' A non-empty field-specific CSS value takes precedence over the page's default stylesheet
        ' URL.
        If Field.Properties("CSS").Value <> "" Then
            FreeTextBox1.DesignModeCss = Field.Properties("CSS").Value
        Else
            FreeTextBox1.DesignModeCss = GetCssFolder()
        End If
    End Sub
    Protected Function GetSupportFolder() As String
        Dim Result As String = "{0}{1}{2}img/wysiwyg10/"
        Dim Server As String = ""
        Dim PathPrefix As String = ""
        If Request.Url.Scheme = Uri.UriSchemeHttp Then
            PathPrefix = "http://"
        ElseIf Request.Url.Scheme = Uri.UriSchemeHttps Then
            PathPrefix = "https://"
        End If
        Dim Port As String = ""
        If Request.Url.IsDefaultPort = False Then
            Port = ":" + Request.Url.Port.ToString()
        End If

        Server = Request.Url.Host + Port
        ' The case-sensitive Replace strips the page name and keeps the folder path with its
        ' trailing slash.
        Dim Path As String = Me.Page.Request.Path.Replace("wysiwyg10History.aspx", "")
        Result = String.Format(Result, PathPrefix, Server, Path)
        Return Result
    End Function
    Protected Function GetCssFolder() As String
        Dim Result As String = "{0}{1}{2}css/wysiwyg10.css"
        Dim Server As String = ""
        Dim PathPrefix As String = ""
        If Request.Url.Scheme = Uri.UriSchemeHttp Then
            PathPrefix = "http://"
        ElseIf Request.Url.Scheme = Uri.UriSchemeHttps Then
            PathPrefix = "https://"
        End If
        Dim Port As String = ""
        If Request.Url.IsDefaultPort = False Then
            Port = ":" + Request.Url.Port.ToString()
        End If

        Server = Request.Url.Host + Port
        Dim Path As String = Me.Page.Request.Path.Replace("wysiwyg10History.aspx", "")
        Result = String.Format(Result, PathPrefix, Server, Path)
        Return Result
    End Function

    Private Function ChangeTags(ByVal s As String) As String
        ' Null or empty input is returned unchanged. Only exact lowercase, attribute-free em and
        ' strong tags are swapped.
        If String.IsNullOrEmpty(s) = True Then
            Return s
        Else
            Return s.Replace("<em>", "<i>").Replace("</em>", "</i>").Replace("<strong>", "<b>").Replace("</strong>", "</b>")
        End If
    End Function

End Class
