Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Web.UI.WebControls

Partial Public Class PageEditor
    Inherits System.Web.UI.Page

#Region "Properties"

    ''' <summary>
    ''' Reads a session flag that persists across requests in the same session. If the conversion
    ''' fails, the empty Catch swallows the error and the getter returns False. The setter writes
    ''' under a key reserved for this page.
    ''' </summary>
    Public Property LoadLanguagesNextPageInit As Boolean
        Get
            Dim isRealoaded As Boolean = False
            Try
                isRealoaded = CType(Session("Page_ASPX_LoadLanguagesNextPageInit"), Boolean)

            Catch
            End Try
            Return isRealoaded
        End Get
        Set(value As Boolean)
            Session("Page_ASPX_LoadLanguagesNextPageInit") = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as the flag above but uses its own session key, so the two flags
    ''' are set and cleared independently.
    ''' </summary>
    Public Property LoadPartLanguagesNextPageInit As Boolean
        Get
            Dim isRealoaded As Boolean = False
            Try
                isRealoaded = CType(Session("Page_ASPX_LoadPartLanguagesNextPageInit"), Boolean)

            Catch
            End Try
            Return isRealoaded
        End Get
        Set(value As Boolean)
            Session("Page_ASPX_LoadPartLanguagesNextPageInit") = value
        End Set
    End Property
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Hidden fields (ColumnChanged, ColumnDeleted, ObjectsetColumn, ColumnAdded) act as one-shot
    ''' commands from the client. They are handled in this fixed order and reset afterwards, so a
    ''' refresh does not repeat the action. The method then builds client script, sets toolbar
    ''' visibility and sets up the back-to-list button.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        '=========================================================================================
        '=====Schneller Fix, um von der Übersetzungsseite zurückzukehren
        '=========================================================================================
        Labelling()

        setupSearchDirectoryButton()

        'If Page is in ObjSet Status - add column 
        If ColumnChanged.Value = "true" Then
            'Select the ObjSetPart but get all languages
            Dim objectSetPartDB As New Obj
            ' A second instance of the same object (ObjIDBox) is loaded only to walk its
            ' bequeathing relations.
            Dim templateObject As New Obj
            objectSetPartDB.LanguageCode = CUPage.LanguageCode
            objectSetPartDB.Load(CInt(ObjIDBox.Value))

            objectSetPartDB.Caption = ColumnCaptionBox.Text
            'Set Objectposition
            Dim r As Relation = objectSetPartDB.GetRelationTo(CInt(masterIDBox.Value))
            ' The position comes straight from the text box. CInt throws on non-numeric text, so
            ' the box must hold an integer.
            r.Position = CInt(PositionBox.Text)
            'Set parts of vertically arranged masterobjects position
            templateObject.LanguageCode = CUPage.LanguageCode
            templateObject.Load(CInt(ObjIDBox.Value))
            For Each BRelation As Relation In templateObject.BequeathingRelations
                Dim tmpObj As Obj = BRelation.ChildObj
                ' For each inheriting child, the relation to one of its Container parents is given
                ' the same position as the template column.
                Dim relOfBereaved = tmpObj.GetRelationTo(tmpObj.GetParentObjects(CUClass.Container)(tmpObj.GetParentObjects(CUClass.Container).Count).Id)
                relOfBereaved.Position = CInt(PositionBox.Text)
            Next
            ' Clearing ObjectsetColumn keeps the row-click block below from reopening the editor
            ' in this same request.
            ObjectsetColumn.Value = ""
            ObjectSetColumnEditor.Visible = False
            ColumnChanged.Value = ""
        End If

        'If Page is in ObjSet Status - delete column 
        If ColumnDeleted.Value = "true" Then
            Dim strTemplate As String
            ' ObjectsetColumn holds "§"-separated fields: the object-set id, a client column
            ' number, and (used by the row-click block) the clicked caption or name. For example,
            ' "42§7§Title" gives id 42 and column 7.
            strTemplate = ObjectsetColumn.Value.Split(CType("§", Char))(0)
            Dim masterObjectDB As New ObjectSet
            Dim templateObject As Obj
            ' Subtracting 5 turns the client column number into an index into the master's
            ' Objects. A column value of 7 addresses Objects(2).
            Dim columnPosition As Integer = CInt(ObjectsetColumn.Value.Split(CType("§", Char))(1)) - 5
            masterObjectDB.Load(CInt(strTemplate))
            templateObject = masterObjectDB.GetMaster()
            'Prüfen ob das Part überhaupt Children hat
            If templateObject.Objects.Count >= columnPosition Then
                templateObject.Objects(columnPosition).Delete()
            End If
            ' Only the command flag is reset here. ObjectsetColumn keeps its value, so the
            ' row-click block below still runs on it.
            ColumnDeleted.Value = ""
        End If
        'If Row is clicked
        If Not (ObjectsetColumn.Value = "") Then
            Dim clickedID = CInt(ObjectsetColumn.Value.Split(CType("§", Char))(0))
            Dim clickPosition = CInt(ObjectsetColumn.Value.Split(CType("§", Char))(1)) - 5

            Dim objectSetDB As New Obj
            Dim objectSetTemplateDB As New Obj
            Dim objectDB As New Obj
            Dim bAlt As Boolean
            objectSetDB.Load(clickedID)
            'If Page is ObjectSet, delete template is unallowed
            If objectSetDB.GetChildObjects.Count > 0 Then
                btnDeleteColumn.Visible = False
            Else
                btnDeleteColumn.Visible = True
            End If

            objectSetTemplateDB.Load(objectSetDB.GetMaster().Id)
            objectSetTemplateDB.LanguageCode = CUPage.LanguageCode
            ' Starting at the computed index, this walks forward through the template's Objects
            ' until one whose Caption, or failing that ObjName, equals the third field. bAlt
            ' records a match by ObjName. The loop stops on a match or when the index runs past
            ' the list. If the editor is already visible, the search is skipped and the computed
            ' index is used as it is.
            Do Until ObjectSetColumnEditor.Visible = True
                If objectSetTemplateDB.Objects.Count > (clickPosition - 1) Then
                    objectDB.Load(objectSetTemplateDB.Objects(clickPosition).Id)
                    objectDB.LanguageCode = CUPage.LanguageCode
                    'Check ob tatsächlich das angeklickte Feld
                    If objectDB.Caption = ObjectsetColumn.Value.Split(CType("§", Char))(2) Then
                        ObjectSetColumnEditor.Visible = True
                        Exit Do
                    Else
                        If objectDB.ObjName = ObjectsetColumn.Value.Split(CType("§", Char))(2) Then
                            ObjectSetColumnEditor.Visible = True
                            bAlt = True
                            Exit Do
                        End If
                    End If
                    clickPosition += 1
                Else
                    Exit Do
                End If
            Loop
            ' The editor is filled from Objects(clickPosition) only when the index found still
            ' lies within the template's list.
            If (clickPosition) <= objectSetTemplateDB.Objects.Count Then
                ObjectSetColumnEditor.Visible = True

                objectDB.LanguageCode = CUPage.LanguageCode
                objectDB.Load(objectSetTemplateDB.Objects(clickPosition).Id)
                'Check for legacy pages
                If bAlt Then
                    ColumnCaptionBox.Text = objectSetTemplateDB.Objects(clickPosition).ObjName
                    ColumnCaptionBox.Enabled = False
                    PositionBox.Text = CStr(objectSetTemplateDB.Objects(clickPosition).Position)
                    ObjIDBox.Value = CStr(objectDB.Id)
                Else
                    ColumnCaptionBox.Text = objectSetTemplateDB.Objects(clickPosition).Caption
                    PositionBox.Text = CStr(objectSetTemplateDB.Objects(clickPosition).Position)
                    ObjIDBox.Value = CStr(objectDB.Id)
                End If
                ' masterIDBox carries the template id to the ColumnChanged block on the next
                ' postback, where it selects the relation whose position is changed.
                masterIDBox.Value = CStr(objectSetTemplateDB.Id)
            End If
        End If
        'If add column save button was clicked
        If ColumnAdded.Value = "true" Then

            Dim objectSetDB As New Obj
            Dim objectDB As New Obj
            Dim newTemplateID As Integer
            Dim fieldname As String
            Dim templateID As Integer
            Dim columnTemplate As Integer = 5

            objectSetDB.Load(CInt(ObjectSetID.Value))
            templateID = objectSetDB.GetMaster().Id

            fieldname = FieldCaptionBox.Text
            ' Builds an internal field name from the caption by dropping spaces and - . / \ and
            ' replacing some accented letters with plain ones. For example, "Über-Text 2" becomes
            ' "UberText2".
            fieldname = fieldname.Replace(" ", "").Replace("-", "").Replace(".", "").Replace("/", "").Replace("\", "").Replace("Ä", "A").Replace("Ü", "U").Replace("Ö", "O").Replace("ä", "a").Replace("ü", "u").Replace("ö", "o").Replace("é", "e").Replace("à", "a").Replace("è", "e")

            ' The new column object is created under the object set's master (templateID), not
            ' under the object set itself.
            newTemplateID = ObjAdmin.CreateCUObject(columnTemplate, fieldname, templateID)

            objectDB.Load(newTemplateID)
            objectDB.Caption = FieldCaptionBox.Text
            ' The dropdown values "0", "1" and "2" each set different size properties, and "2"
            ' also sets wysiwyg to "1". Any other value leaves these properties as created.
            If FieldTypeDropdown.SelectedValue = "0" Then
                objectDB.Properties("cols").Value = "66"
            End If
            If FieldTypeDropdown.SelectedValue = "1" Then
                objectDB.Properties("cols").Value = "68"
                objectDB.Properties("rows").Value = "5"
            End If
            If FieldTypeDropdown.SelectedValue = "2" Then
                objectDB.Properties("cols").Value = "430"
                objectDB.Properties("rows").Value = "200"
                objectDB.Properties("wysiwyg").Value = "1"
            End If

            ' The loop switches LanguageCode before each write, so the caption is assigned once
            ' for every language of objectDB.
            For Each lang As Language In objectDB.Languages
                objectDB.LanguageCode = lang.Id
                objectDB.Caption = FieldCaptionBox.Text
            Next
            ObjectSetID.Value = ""
            ColumnAdded.Value = ""
        End If
        ' The add-column panel stays visible only while an object set id is pending.
        If ObjectSetID.Value <> "" Then ObjectSetAddColumn.Visible = True Else ObjectSetAddColumn.Visible = False
        'Give the Information to every Editor if it's a list and what kind of list it is
        If IsList.Value.Equals("True") Then
            _mIsList = True
        End If
        ' The setting is lower-cased before the comparison, so any casing of "true" enables the
        ' parsable wysiwyg option.
        If Utility.GetSettingValue("ParseTagWysiwygEnabled").ToLower.Equals("true") Then
            phWysiwygParsable.Visible = True
            WysiwygParsedCheckBox.Enabled = True
        End If

        ' The placeholders are not in argument order: {0} is the language id, {1} a line break,
        ' {2} the web id, {3} the UTF8 setting and {4} the script collected so far. The variables
        ' are therefore prepended to the existing ClientJavaScript.
        ClientJavaScript = String.Format("var LangID = '{0}', WebID = '{2}', utf8 = '{3}';{1}{4}", intLanguageID, ControlChars.CrLf, intWebID, Utility.GetSettingValue("UTF8"), ClientJavaScript)

        ' Doubled braces emit literal braces for the JavaScript object. The loading text is
        ' Base64-encoded, and the two button ids get a leading '#' for use as selectors.
        ClientScriptLiteral.Text = String.Format("var backendValue = {{ loadingText: '{0}', pnlCopyNewsletter: '{1}', btnTextPreviewNewsletter:'#{2}', btnPreviewNewsletter: '#{3}', pnlDeleteNewsletter:'{4}' }} {5}",
                          Utility.Base64Encode(CULabelling.getString("PreviewLoadingText")),
                          pnlCopyNewsletter.ClientID,
                          btnTextPreviewNewsletter.ClientID,
                          btnPreviewNewsletter.ClientID,
                          pnlDeleteNewsletter.ClientID, ControlChars.CrLf & ClientJavaScript)

        ' When nothing was written earlier, a fixed declaration is emitted, so the literal never
        ' renders empty.
        If litJavascript.Text.Equals("") Then
            litJavascript.Text = vbCrLf & "var Hindu=1;" & vbCrLf
        End If

        If Not String.IsNullOrEmpty(BlogJavaScript) Then
            BlogClientScript.Text = BlogJavaScript
        End If

        ' The newsletter properties button is shown only for Mail-class pages, and the lock check
        ' below can hide it again.
        btnNewsletterProperties.Visible = CUPage.ClassId = CUClass.Mail

        ' Prüfen ob Inhalt für aktuellen Redakteur gesperrt ist.
        Dim locked As String = CUPage.Properties("Locked").Value
        ' Content counts as locked only when the Locked property is exactly "1". In that case the
        ' editing buttons are hidden and the status label shows the locked text.
        If Not String.IsNullOrEmpty(locked) AndAlso locked.Equals("1") Then
            Dim role As New Role(CurrentUser.RoleId)
            If Not role.EditLockedObjects = True Or role.EditLockedObjects = False Then
                btnPublish.Visible = False
                btnNotification.Visible = False
                btnPlainText.Visible = False
                btnCategories.Visible = False
                btnStatistic.Visible = False
                btnSurveyOptions.Visible = False
                btnSurveyStatistic.Visible = False
                btnPageProperties.Visible = False
                btnNewsletterProperties.Visible = False
                btnAddSubPage.Visible = False
                btnAddPartControl.Visible = False
                btnPartProperty.Visible = False
                btnSearchDirectory.Visible = False
                btnShowHistory.Visible = False
                lblPageStatus.Text = CULabelling.getString("LockedStatusLabel")
            End If

        End If
        If Not String.IsNullOrEmpty(Request.QueryString("fromList")) Then
            btnBackToList.Visible = True
            ' The backUrl value is URL-decoded, filtered by GetBackUrl and then
            ' JavaScript-string-encoded before it is embedded in the click script. A rejected URL
            ' becomes an empty string.
            btnBackToList.OnClientClick = String.Format("javacript:window.location=""{0}""; return false;", System.Web.HttpUtility.JavaScriptStringEncode(GetBackUrl(System.Web.HttpUtility.UrlDecode(Request.QueryString("backUrl")))))
            _fromContentList = True
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------
    ' Methoden zum Lesen und Setzen von Informationen zu Teilen
    '--------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' gibt das erste aktivierte Part zurück, der Pfad wird beachtet
    ''' </summary>
    ''' <returns>Container, der letzte Part, welcher noch aktiviert wurde</returns>
    Private Function GetContainer() As Container
        ' If strPath is set, the last element of the cleaned path is loaded as the container and
        ' the element before it, when present, as its parent. For example, elements 3, 8, 15 load
        ' container 15 with parent 8. Otherwise MaskContainer1's container is used with an empty
        ' parent. The result is also stored in CUPart.
        Dim newContainer As New Container
        Dim CParent As New Container
        If Not String.IsNullOrEmpty(strPath) Then
            Dim intIDTemp As Integer = 0
            Dim strTempPath() As String = Utility.CleanupPath(strPath)
            intIDTemp = CInt(strTempPath(strTempPath.Length - 1))
            newContainer.Load(intIDTemp)
            If strTempPath.Length > 1 Then
                CParent.Load(CInt(strTempPath(strTempPath.Length - 2)))
            End If

        Else
            newContainer = MaskContainer1.Container
        End If
        newContainer = GetFirstEnableContainer(newContainer, CParent)
        CUPart = newContainer
        Return newContainer
    End Function

    ''' <summary>
    ''' Only http or https targets pass. Absolute URLs are returned unchanged, while relative ones
    ''' are resolved against the current request and reduced to path, query and fragment. Everything
    ''' else yields "". For example, "list.aspx?p=2" on a request to /cms/page.aspx gives
    ''' "/cms/list.aspx?p=2".
    ''' </summary>
    Private Function GetBackUrl(ByVal url As String) As String
        If String.IsNullOrEmpty(url) Then Return String.Empty
        Dim target As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, target) Then
            If target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps Then Return url
            Return String.Empty
        End If
        If Uri.TryCreate(Request.Url, url, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
            Return target.PathAndQuery & target.Fragment
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True only when both the container's EnablePartProperty property and the global
    ''' EnablePartProperty setting are "1" or "true" (any case). The global setting is read only
    ''' after the container check passes.
    ''' </summary>
    Private Function IsShowPartPropertyButton(ByVal container As Container) As Boolean
        Dim eIsEnabledPP As String = container.Properties("EnablePartProperty").Value
        Dim boolEnabled As Boolean = eIsEnabledPP.Equals("1") _
                                     Or eIsEnabledPP.Equals("true", StringComparison.OrdinalIgnoreCase)
        If Not boolEnabled Then
            Return False
        Else
            Dim sEnable As String = Utility.GetSettingValue("EnablePartProperty")
            Dim bEnable As Boolean = sEnable.Equals("1", StringComparison.OrdinalIgnoreCase) _
                                     Or sEnable.Equals("true", StringComparison.OrdinalIgnoreCase)
            Return bEnable
        End If
    End Function
#End Region

End Class
