''' <summary>
''' Classes of Namespace Renmenex.ContentUpdate.UI
''' </summary>
Partial Public Class wysiwyg
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the head markup chosen in Page_Load: a stylesheet link built from the field's CSS
    ''' property, or an inline default body style when that property is empty. It is written to
    ''' CSSLiteral only at the end of Page_Load.
    ''' </summary>
    Private strCSS As String
    Private Field As Field
    Private CULabelling As Renmenex.Labelling.Labelling

    ''' <summary>
    ''' These are protected so the page markup can read them. They are refilled on every load from
    ''' the labelling strings for the current UI language.
    ''' </summary>
    Protected CutCopyMessage As String
    Protected PasteMessage As String
    Protected SafariPasteMessage As String

#Region " Web Form-Designer Generated Code "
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
        ' The string "0" is converted implicitly, so langid starts at 0. It stays 0 whenever
        ' reading Identity.UILanguageId throws, because the empty Catch swallows any exception,
        ' and the labels are then looked up with id 0.
        Dim langid As Integer = "0"
        Try
            langid = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(langid)
        CutCopyMessage = CULabelling.getString("CopyCutMessageLabel")
        PasteMessage = CULabelling.getString("PasteMessageLabel")
        SafariPasteMessage = CULabelling.getString("SafariPasteMessageLabel")

        Me.Field = New Field

        ' LanguageCode is assigned before Load is called, the same order wysiwyg10 uses.
        Me.Field.LanguageCode = Request.QueryString("Lang")
        Me.Field.Load(Request.QueryString("Field_id"))

        ' A non-empty CSS property such as "css/site.css" yields a link tag pointing at that href.
        ' An empty one falls back to a Verdana 12px body style.
        If Not Me.Field.Properties.Item("CSS").Value = "" Then
            strCSS = "<link rel='stylesheet' type='text/css' href='" & Me.Field.Properties.Item("CSS").Value & "'>"
        Else
            strCSS = "<style>body {font-family: Verdana, Arial, sans-serif; font-size: 12px}</style>"
        End If

        Me.FieldValueLiteral.Text = Me.Field.Properties.Item("value").LongValue
        Me.FieldValueLiteral.Text = Me.FieldValueLiteral.Text.Replace("</a>", "</a>")
        ' The check is a substring test on the browser name, so both "Firefox" and "Safari" match,
        ' and Or evaluates both sides. Those browsers get their content wrapped in a paragraph
        ' with id removeme, or an empty trailing-br paragraph when there is no value. Other
        ' browsers get LinkSafeOutput with True, or a single space when the value is empty.
        If Request.Browser.Browser.IndexOf("Firefox") >= 0 Or Request.Browser.Browser.IndexOf("Safari") >= 0 Then
            If Me.FieldValueLiteral.Text = "" Then
                Me.FieldValueLiteral.Text = "<p id='removeme'><br class=""trailing""/></p>"
            Else
                Me.FieldValueLiteral.Text = "<p id='removeme'>" & Utility.EditorFirefoxCompat(Me.FieldValueLiteral.Text) & "</p>"
                Me.FieldValueLiteral.Text = UtilWysiwyg.LinkSafeOutput(Me.FieldValueLiteral.Text, False)
            End If
        Else
            If Me.FieldValueLiteral.Text = "" Then
                Me.FieldValueLiteral.Text = " "
            Else
                Me.FieldValueLiteral.Text = UtilWysiwyg.LinkSafeOutput(Me.FieldValueLiteral.Text, True)
            End If
        End If
        ' This runs last, after strCSS has been settled by the branch above.
        Me.CSSLiteral.Text = strCSS
    End Sub

End Class

''' <summary>
''' A second editor page that fills the FreeTextBox1 control from a field's stored value. It also
''' sizes the control, sets its culture and support URLs, and exposes localized messages to the
''' markup.
''' </summary>
Public Class wysiwyg10
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region
    Private strCSS As String
    Protected Field As Field
    Private CULabelling As Renmenex.Labelling.Labelling

    Protected CutCopyMessage As String
    Protected CutCopyMessage2 As String
    Protected ConfirmDeleteFormatMessage As String
    Protected PasteMessage As String
    Protected SafariPasteMessage As String
    ''' <summary>
    ''' webid is replaced only by a value that parses as an integer. For example, "12abc" leaves it
    ''' at "0", while " 7" becomes "7" because default integer parsing allows surrounding
    ''' whitespace.
    ''' </summary>
    Protected webid As String = "0"
    ''' <summary>
    ''' There is no As clause, so this is an Object. Page_Load sets it to the raw Field_id query
    ''' string, unparsed.
    ''' </summary>
    Protected current_obj_id = "0"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim langid As Integer = "0"
        Try
            langid = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(langid)
        CutCopyMessage = CULabelling.getString("CopyCutMessageLabel")
        CutCopyMessage2 = CULabelling.getString("CopyCutMessageLabel2")
        PasteMessage = CULabelling.getString("PasteMessageLabel")
        SafariPasteMessage = CULabelling.getString("SafariPasteMessageLabel")
        ConfirmDeleteFormatMessage = CULabelling.getString("ConfirmDeleteFormatMessage")

        If Not Request.QueryString("webid") Is Nothing Then
            Dim requestedWebId As Integer
            If Int32.TryParse(Request.QueryString("webid"), requestedWebId) Then
                webid = requestedWebId.ToString()
            End If
        End If

        Me.Field = New Field
        Me.Field.LanguageCode = Request.QueryString("Lang")
        Me.Field.Load(Request.QueryString("Field_id"))
        current_obj_id = Request.QueryString("Field_id")

        ' SetLanguage reads Field.LanguageCode, so it must come after the field's LanguageCode is
        ' assigned.
        SetLanguage()
        SetSize()

        ' The editor becomes read-only only for the value "true" in any letter case. Values such
        ' as "1" or "yes" leave it editable.
        If Not String.IsNullOrEmpty(Request.QueryString("readonly")) AndAlso Request.QueryString("readonly").ToString().Equals("true", StringComparison.OrdinalIgnoreCase) Then
            Me.FreeTextBox1.ReadOnly = True
        End If
        Me.FreeTextBox1.Text = Me.Field.Properties.Item("value").LongValue
        ' Only a browser named exactly "firefox", ignoring case, gets em and strong rewritten to i
        ' and b. This happens before the shared Firefox/Safari handling below.
        If "firefox".Equals(Request.Browser.Browser.ToString().ToLower()) Then
            Me.FreeTextBox1.Text = ChangeTags(Me.FreeTextBox1.Text)
        End If
        If Request.Browser.Browser.IndexOf("Firefox") >= 0 Or Request.Browser.Browser.IndexOf("Safari") >= 0 Then
            If Me.FreeTextBox1.Text = "" Then
                Me.FreeTextBox1.Text = "<p id='removeme'><br class=""trailing""/></p>"
            Else
                ' The content is wrapped only when it has no literal "<p>". A tag such as "<p
                ' class=x>" does not match, so content that holds only that form is still wrapped.
                If Me.FreeTextBox1.Text.IndexOf("<p>") < 0 Then
                    Me.FreeTextBox1.Text = "<p id='removeme'>" & Utility.EditorFirefoxCompat(Me.FreeTextBox1.Text) & "</p>"
                End If
                Me.FreeTextBox1.Text = UtilWysiwyg.LinkSafeOutput(Me.FreeTextBox1.Text, False)
            End If
            ' The comparison runs after LinkSafeOutput, so it only fires when the processed text
            ' equals this exact string. That output is then swapped for the same placeholder used
            ' for empty content.
            If (Me.FreeTextBox1.Text = "<p><strong><br/></strong></p>") Then
                Me.FreeTextBox1.Text = "<p id='removeme'><br class=""trailing""/></p>"
            End If
        Else
            If FreeTextBox1.Text = "" Then
                Me.FreeTextBox1.Text = " "
            Else
                ' Non-Firefox/Safari content passes through LinkSafeOutput with True and then
                ' LinkTitleEncode, in that order.
                Me.FreeTextBox1.Text = UtilWysiwyg.LinkSafeOutput(Me.FreeTextBox1.Text, True)
                Me.FreeTextBox1.Text = UtilWysiwyg.LinkTitleEncode(Me.FreeTextBox1.Text)
            End If
        End If

        Me.FreeTextBox1.EnableHtmlMode = False
        Me.FreeTextBox1.SupportFolder = GetSupportFolder()

        ' A field-specific CSS URL takes precedence. Otherwise the absolute default stylesheet URL
        ' from GetCssFolder is used.
        If Not Me.Field.Properties.Item("CSS").Value = "" Then
            Me.FreeTextBox1.DesignModeCss = Me.Field.Properties.Item("CSS").Value
        Else
            Me.FreeTextBox1.DesignModeCss = GetCssFolder()
        End If
    End Sub

    ''' <summary>
    ''' Int32.TryParse writes 0 when w or h is missing or not numeric, so the control then gets zero
    ''' size. The body height is always h minus 50: h=400 gives "350", and a missing h gives "-50".
    ''' </summary>
    Private Sub SetSize()
        Dim w, h As Integer

        w = 0
        h = 0

        Int32.TryParse(Request.QueryString("w"), w)
        Int32.TryParse(Request.QueryString("h"), h)

        Me.FreeTextBox1.Width = w
        Me.FreeTextBox1.Height = h

        'html editor pane offset is calculated automatically, body height must be 50 pixels less
        Me.FreeTextBox1.DesignModeBodyHeight = (h - 50).ToString

    End Sub

    Private Sub SetLanguage()
        ' Codes 1, 2 and 3 map to the French, Italian and English cultures. Any other value falls
        ' through to German.
        Select Case Me.Field.LanguageCode
            Case 1 ' French
                Me.FreeTextBox1.Language = "fr-FR"
            Case 2 ' Italian
                Me.FreeTextBox1.Language = "it-IT"
            Case 3 'English
                Me.FreeTextBox1.Language = "en-US"
            Case Else 'Default German
                Me.FreeTextBox1.Language = "de-DE"
        End Select
    End Sub

    ''' <summary>
    ''' Builds an absolute URL from the scheme, the host, a ":port" suffix only for non-default
    ''' ports, and the request path with every "wysiwyg10.aspx" removed, followed by
    ''' "img/wysiwyg10/". For example, http on port 8080 with path /cu/wysiwyg10.aspx gives the
    ''' scheme, the host, ":8080", "/cu/" and then the folder. A scheme other than http or https
    ''' contributes an empty prefix.
    ''' </summary>
    Protected Function GetSupportFolder() As String
        Dim folder As String = "{0}{1}{2}img/wysiwyg10/"
        Dim scheme As String = ""
        Dim host As String = ""
        Dim port As String = ""
        Dim path As String = ""

        If (Request.Url.Scheme = System.Uri.UriSchemeHttp) Then
            scheme = "http://"
        ElseIf (Request.Url.Scheme = System.Uri.UriSchemeHttps) Then
            scheme = "https://"
        End If

        If Not Request.Url.IsDefaultPort Then
            port = ":" + Request.Url.Port.ToString()
        End If

        host = Request.Url.Host + port
        path = Me.Page.Request.Path.Replace("wysiwyg10.aspx", "")

        folder = String.Format(folder, scheme, host, path)

        Return folder
    End Function

    ''' <summary>
    ''' Uses the same URL construction as GetSupportFolder but ends in the default editor stylesheet
    ''' "css/wysiwyg10.css".
    ''' </summary>
    Protected Function GetCssFolder() As String
        Dim folder As String = "{0}{1}{2}css/wysiwyg10.css"
        Dim scheme As String = ""
        Dim host As String = ""
        Dim port As String = ""
        Dim path As String = ""

        If (Request.Url.Scheme = System.Uri.UriSchemeHttp) Then
            scheme = "http://"
        ElseIf (Request.Url.Scheme = System.Uri.UriSchemeHttps) Then
            scheme = "https://"
        End If

        If Not Request.Url.IsDefaultPort Then
            port = ":" + Request.Url.Port.ToString()
        End If

        host = Request.Url.Host + port
        path = Me.Page.Request.Path.Replace("wysiwyg10.aspx", "")

        folder = String.Format(folder, scheme, host, path)

        Return folder
    End Function

    ''' <summary>
    ''' Only the exact lowercase, attribute-free tags are rewritten, so "&lt;strong class=x&gt;" is
    ''' left unchanged. Null or empty input is returned as is.
    ''' </summary>
    Private Function ChangeTags(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then
            Return s
        Else
            Return s.Replace("<em>", "<i>").Replace("</em>", "</i>").Replace("<strong>", "<b>").Replace("</strong>", "</b>")
        End If
    End Function
End Class

''' <summary>
''' Renders a tree of HTML table rows starting at a start object. It expands the branches that lie
''' on the ancestor path of a selected current object and emits scripts that reload this page for a
''' clicked id.
''' </summary>
Public Class WysiwygPageExplorer
    Inherits System.Web.UI.Page


#Region " Web Form-Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region

    Private StartObj, CurrentObj As Obj
    ''' <summary>
    ''' StartID stays 0 when the StartObj query value is absent or "0".
    ''' </summary>
    Private StartID, CurrentID As Integer
    ''' <summary>
    ''' Index 0 holds the current object's id and the following slots hold its parents' ids.
    ''' Page_Load sizes the array to Parents.Count, which gives Count+1 slots.
    ''' </summary>
    Private arrFolder() As Integer
    Private Parents As Objects

    Private languageID As Integer = UtilCommon.GetDefaultLanguage
    ''' <summary>
    ''' This caps how many arrFolder entries ObjList inspects. A non-empty PageExplorerDepth setting
    ''' that does not parse sets it to 0, because TryParse writes its output even on failure.
    ''' </summary>
    Private objTreeDepth As Integer = 50

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        StartObj = New Obj
        CurrentObj = New Obj
        Dim counter As Integer
        Dim ObjDepthSetting As String = Utility.GetSettingValue("PageExplorerDepth")

        If ObjDepthSetting <> "" Then
            Int32.TryParse(ObjDepthSetting, objTreeDepth)
        End If

        If Request.QueryString("Lang") <> "" Then
            'aktuelle sprachid setzen
            languageID = Request.QueryString("Lang")
        End If

        If Request.QueryString("StartObj") <> "" And Request.QueryString("StartObj") <> "0" Then
            StartID = Request.QueryString("StartObj")
        End If

        'Startobjekt laden und sprachid setzen
        StartObj.Load(StartID)
        StartObj.LanguageCode = languageID

        'Maske, die aktuelle webid an die Masken weitergeben, die das button webtoolbar benuetzen.
        StartObj.WebId = Request.QueryString("webid")
        Dim cWeb As Web
        cWeb = New Web(StartObj.WebId)
        Dim obj As Obj

        ' When the requested web id does not load as a Web class, StartObj.WebId is replaced by
        ' the id of the Web-class child at index 1 of object 0.
        If cWeb.ClassId <> CUClass.Web Then
            obj = New Obj(0)

            ' FOR now set StartObj = Web with No 1
            StartObj.WebId = obj.GetChildObjects(CUClass.Web)(1).Id
        End If

        ' ASP.NET query-string keys are case-insensitive, so "currentObj" and "CurrentObj" read
        ' the same value.
        If Request.QueryString("currentObj") <> "" Then
            'currentobj laden
            CurrentID = Request.QueryString("CurrentObj")
            CurrentObj.Load(CurrentID)

            'Alle vorfahren des currentobj holen um unterordner aufzuklappen.
            Parents = CurrentObj.GetParentObjects(99)

            ReDim arrFolder(Parents.Count())

            arrFolder(0) = CurrentID
            For Each o As Obj In Parents
                counter += 1
                arrFolder(counter) = o.Id
            Next

            ' Pushes the selected id into the top window's PageID element.
            Script3Literal.Text = "window.top.document.getElementById('PageID').value = " + CurrentID.ToString() + ";"

        End If

        ' Concatenating with "" turns a Nothing WebId into an empty string before escaping. The
        ' escaped value stays a single parameter inside the script URL.
        Dim encodedWebId As String = System.Uri.EscapeDataString("" & StartObj.WebId)
        ' Both scripts are identical. Each reloads this page with the clicked id as currentObj
        ' while keeping the language and web id.
        Script1Literal.Text = "document.location.href = ""WysiwygPageExplorer.aspx?currentObj=""+ id +""&Lang=" & languageID & "&webid=" & encodedWebId & """"
        Script2Literal.Text = "document.location.href = ""WysiwygPageExplorer.aspx?currentObj=""+ id +""&Lang=" & languageID & "&webid=" & encodedWebId & """"

        'Alle obj, die auf dieser ebene liegen anzeigen.
        Me.ObjListLiteral.Text = ObjList(StartObj, "", False)
    End Sub


    ''' <summary>
    ''' Builds rows for the children of mobj, prefixing each with einzug, the accumulated indent
    ''' images, and recursing into expanded children with a longer prefix. open is passed down
    ''' unchanged.
    ''' </summary>
    Function ObjList(ByVal mobj As Obj, ByVal einzug As String, ByVal open As Boolean) As String

        Dim i, count As Integer
        Dim strScript As String = ""
        Dim strHTML As String = ""
        Dim PatList As String
        Dim obj As Obj
        Dim index As Integer
        Dim target As String
        Dim counter As Integer
        Dim treecode As String
        Dim einzugNeu As String
        Dim toggle As String
        Dim deploy As Boolean
        Dim classstyle, style As String
        Dim hiddenstyle As String = ""

        count = mobj.Objects.Count()
        For i = 1 To count
            counter = 0
            obj = mobj.Objects.Item(i)

            ' Objects failing the language check, read-only objects, hidden ones and classes other
            ' than Web, Rubric or Page produce no row. counter set to 2 marks the last two cases.
            If Not obj.LanguageCheck() Then Continue For

            If Not obj.IsReadOnly Then

                If obj.Properties.Item("Visible").Value.ToLower() = "hidden" Then
                    counter = 2
                End If

                index = obj.Id
                PatList = obj.Web.LiveServer & obj.Web.LivePath & obj.Properties("path").Value & obj.Properties("filename").Value
                'dirty fix.
                PatList = PatList.Replace("://", "$$")
                PatList = PatList.Replace("//", "/")
                PatList = PatList.Replace("$$", "://")

                ' Preview is set before Link is read.
                obj.Preview = True
                Dim LinkObj As String = obj.Link

                Select Case obj.ClassId
                    Case CUClass.Web, CUClass.Rubric
                        target = """Javascript:folder(" & index & ")"""
                    Case CUClass.Page
                        ' Single quotes in the caption are backslash-escaped and double quotes
                        ' become &Prime;. This keeps the caption from ending the JavaScript string
                        ' or the href attribute.
                        target = """Javascript:page(" & index & ",'" & obj.Caption.Replace("'", "\'").Replace("""", "&Prime;") & "','" & PatList & "', '" & LinkObj & "')"""
                    Case Else
                        counter = 2
                End Select


                If counter < 2 Then
                    strHTML &= "<tr><td height=22 valign=bottom nowrap class=menu>"
                    strHTML &= einzug


                    'Logik warum vertikale balken angezeigt werden oder nicht. (Linie von einer Stufe runter.)
                    If count = i Then
                        treecode = "<img src=img/lastnode.gif width=16 height=22 border=0 align=bottom >"
                        einzugNeu = einzug & "<img src=img/blank.gif width=16 height=22 border=0 align=bottom >"
                    Else
                        treecode = "<img src=img/node.gif width=16 height=22 border=0 align=bottom >"
                        einzugNeu = einzug & "<img src=img/vertline.gif width=16 height=22 border=0 align=bottom >"
                    End If

                    'Plus zeichen mit link zum herein klappen des unterordners erzeugen.
                    strHTML &= treecode & "<a href=" & target & "  class=""folder""  >"

                    ' The current object is bolded, and its span gets the id aktivhidden.
                    If CurrentID = obj.Id Then
                        style = "font-weight:bold;"
                        hiddenstyle = "id=""aktivhidden"""
                    Else
                        style = ""
                        hiddenstyle = ""
                    End If

                    'Ordner mit Name anzeigen.
                    strHTML &= "<img  vspace=0  class=folder  src='img/class/class" & obj.ClassId & ".gif'  border=0 ><span style='vertical-align: middle; font-size : 11px;" & style & "' " & hiddenstyle & " > " & obj.Properties.Item("Caption").Value & "</span></a></td></tr>" & vbCr

                    deploy = False

                    'Feststellen ob unterordner ausgeklappt werden sollen.
                    If CurrentID <> 0 Then

                        ' The scan covers arrFolder indices 0 to c, where c is UBound capped at
                        ' objTreeDepth. A child is expanded only if it is on the current object's
                        ' ancestor path and ShowChildObjects is true.
                        Dim c As Integer = UBound(arrFolder)

                        If c > objTreeDepth Then c = objTreeDepth

                        For counter = 0 To c

                            If arrFolder(counter) = obj.Id And obj.ShowChildObjects Then
                                deploy = True
                                Exit For
                            End If

                        Next


                    End If

                    'diese funktion gegebenfalls rekursiv aufrufen.
                    If deploy = True Or obj.Properties.Item("OpenInCUNavi").Value <> "" Then
                        strHTML &= ObjList(obj, einzugNeu, open)
                    End If
                End If
            End If
        Next

        Return strHTML

    End Function
End Class
