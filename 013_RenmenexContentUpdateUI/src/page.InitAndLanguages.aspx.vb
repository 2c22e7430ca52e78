Imports Renmenex.Labelling
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.HttpApplication
Imports Microsoft.ApplicationBlocks.Data

Imports Newtonsoft.Json

Imports Renmenex.ContentUpdate.UI.CUControls

Partial Public Class PageEditor
    Inherits System.Web.UI.Page

#Region "private function"

    ''' <summary>
    ''' Walks down the chain of first children (Containers(1), a 1-based collection) until it
    ''' reaches a container with no children. It returns that leaf if its EnablePartProperty is
    ''' enabled, otherwise the container it was reached from. For example, called with (A, P) where
    ''' A has no children and EnablePartProperty "0", it returns P; with "TRUE" it returns A. The
    ''' first branch covers non-Container classes and ContainerType "1" containers that are not
    ''' forms. It resolves the first child recursively before looking at that result's own children.
    ''' </summary>
    Private Function GetFirstEnableContainer(ByVal currentActiveContainer As Container, ByVal parrentContainer As Container) As Container

        If ((currentActiveContainer.ClassId <> CUClass.Container) Or (currentActiveContainer.Properties("ContainerType").Value.Equals("1"))) And currentActiveContainer.ClassId <> CUClass.Form And currentActiveContainer.Containers.Count > 0 Then
            Dim childContainer As Container = GetFirstEnableContainer(currentActiveContainer.Containers(1), currentActiveContainer)
            Dim enabled As String = childContainer.Properties("EnablePartProperty").Value

            ' Only "1" or "true" in any letter case counts as enabled; "yes", "0" or an empty
            ' value all count as disabled.
            Dim isEnabled As Boolean = enabled.Equals("1") Or enabled.Equals("true", StringComparison.OrdinalIgnoreCase)

            If childContainer.Containers.Count > 0 Then
                Return GetFirstEnableContainer(childContainer.Containers(1), childContainer)
            Else
                If isEnabled Then
                    Return childContainer
                Else
                    ' A disabled leaf falls back to the container one level above it, so the
                    ' caller gets the nearest enabled-looking ancestor rather than the disabled
                    ' part.
                    Return parrentContainer
                End If
            End If
        Else
            Dim enabled As String = currentActiveContainer.Properties("EnablePartProperty").Value

            ' Computed here but only consulted when the current container turns out to be a leaf;
            ' with children the recursion decides.
            Dim isEnabled As Boolean = enabled.Equals("1") Or enabled.Equals("true", StringComparison.OrdinalIgnoreCase)

            If currentActiveContainer.Containers.Count > 0 Then
                Return GetFirstEnableContainer(currentActiveContainer.Containers(1), currentActiveContainer)
            Else
                If isEnabled Then
                    Return currentActiveContainer
                Else
                    Return parrentContainer
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns a boxed Boolean, which is why the caller wraps
    ''' it in CBool. The default is True. Include pages always get False. A page whose parent is a
    ''' list is shown only when the database reports a master filename for it.
    ''' </summary>
    Private Function IsShowPagePropertiesButton()
        Dim result As Boolean = True
        If UtilCommon.IsTrue(CUPage.Properties("IsInclude").Value) Then
            Return False
        End If

        Dim currentPageId As Integer = 0

        ' A freshly inserted entry takes precedence over the path. Otherwise the last element of
        ' the cleaned path is taken as the page id and must be numeric for CInt.
        If MaskContainer1.EntryID_Inserted > 0 Then
            currentPageId = MaskContainer1.EntryID_Inserted
        Else
            Dim arrTemp() As String = Utility.CleanupPath(strPath)
            currentPageId = CInt(arrTemp(arrTemp.Length - 1))
        End If

        Dim currentObjPage = New Obj(currentPageId)
        If Not currentObjPage.Parent Is Nothing AndAlso currentObjPage.Parent.IsList Then ' we found PageMaster id, do we have masterpage?

            Dim sqlstatement As String
            Dim MasterpageId As String = String.Empty

            sqlstatement = " EXECUTE _udsp_GetMasterFilenameByContainerId @ContainerId"
            Dim containerParam As New SqlParameter("@ContainerId", SqlDbType.Int)
            containerParam.Value = currentPageId
            ' ExecuteScalar yields the first column of the first row, or Nothing when no row comes
            ' back. Nothing is not DBNull and converts to an empty string, so both "no row" and
            ' "NULL" end as an empty MasterpageId and hide the button.
            Dim dataRow As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlstatement, containerParam)
            If Not Convert.IsDBNull(dataRow) Then
                MasterpageId = Convert.ToString(dataRow)
            End If

            result = IIf(String.IsNullOrEmpty(MasterpageId), False, True)
        End If
        Return result
    End Function

    ' to check the page have detailpage or not
    Private Function IsShowDetailPagePropertiesButton() As Boolean
        ' Shows the button as soon as one detail page qualifies. An empty list, or a list where
        ' every entry is an include page or lacks both Template and MasterPageId, yields False.
        Dim listEntryIds As List(Of Integer) = getDetailPageIdList(strPath)
        If listEntryIds.Count = 0 Then
            Return False
        End If

        For Each entryId As Integer In listEntryIds
            ' Only buttons for pages with template or masterpage visible, include pages were excluded
            Dim pageTemp As Obj = New Obj(entryId)
            If ((pageTemp.Properties("Template").Value <> "" Or pageTemp.Properties("MasterPageId").Value <> "") And Not UtilCommon.IsTrue(pageTemp.Properties("IsInclude").Value)) Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region

#Region "Init"
    ''' <summary>
    ''' Runs the whole editor setup on every request, postbacks included. It reads the request,
    ''' checks login and language access, and configures and loads MaskContainer1. It then toggles
    ''' and wires the toolbar buttons by page class and mode, and finally rebuilds the language
    ''' checkbox lists when a rebuild has been requested.
    ''' </summary>
    Public Sub Page_Init(ByVal Src As Object, ByVal E As EventArgs) Handles Me.Init
        InitializeComponent()

        intLanguageID = CInt(Request.QueryString("Lang"))
        intParentID = CInt(Request.QueryString("parent_id"))
        intWebID = CInt(Request.QueryString("WebID"))
        intReload = CInt(Request.QueryString("reload"))
        ' Appending "" turns a missing form value into an empty string, so the comparisons below
        ' never see Nothing.
        strPath = Request.Form("Path") & ""
        ' Strips an "#anchor" marker with an optional hyphen and digits, e.g. "12-34#anchor-5"
        ' becomes "12-34". Only the form value is cleaned; the query-string fallback on the next
        ' line is used as is.
        strPath = Regex.Replace(strPath, "\#anchor\-?[0-9]*", "")
        If strPath = "" Then strPath = Request.QueryString("Path") & ""
        ' Both cookies are cleared on every request and set back to "true" only by the preview and
        ' arrange modes below.
        Response.Cookies("edit").Value = ""
        Response.Cookies("arrange").Value = ""
        ' Mode keeps its existing value unless the query string supplies a non-empty one.
        If Request.QueryString("Mode") <> "" Then Mode = CInt(Request.QueryString("Mode"))
        ' With reload=2 the client script points the "directory" frame back at index.aspx with the
        ' current mode, parent and language.
        If intReload = 2 Then ClientJavaScript = String.Format("parent.directory.document.location.href = 'index.aspx?Mode={0}&obj_id={1}&Lang={2}';{3}", Mode, intParentID, intLanguageID, ControlChars.CrLf)
        If Not (Request.Cookies("MaskLang") Is Nothing) Then MaskLanguageID = CType(Request.Cookies("MaskLang").Value, Integer)

        CUPage = New Page()

        userID = Identity.ContactId

        If userID = 0 Then
            ' The ampersands in the return URL become "|" so the whole URL travels as the single
            ' tg value. Response.Redirect ends the response, so nothing below runs for anonymous
            ' users.
            Response.Redirect("Login.asp?tg=" & Replace(Request.RawUrl, "&", "|"))
        End If

        CUPage.UserId = userID
        If Not CUPage.LanguageCheck Then
            Response.Redirect("Start.aspx")
        End If

        ' The relation status drives both the CSS class and the label key; status 2, for example,
        ' gives class "Status2" and the text for key "Status2".
        PageRelation = CUPage.GetRelationTo(intParentID)

        ' A failure here is ignored and MaskLanguage keeps whatever value it already had.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch Ex As Exception
        End Try

        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        TitleLabel.InnerText = CUPage.Caption
        lblPageStatus.CssClass = "Status" & CType(PageRelation.Status, String)
        lblPageStatus.Text = CULabelling.getString("Status" & CType(PageRelation.Status, String))
        lblActiveLang.Text = CUPage.Languages.ActiveLanguage.Name
        lblActiveUser.Text = Identity.IdentityName
        ' These buttons start hidden and are switched back on per page class further down.
        btnPlainText.Visible = False
        btnCategories.Visible = False
        btnStatistic.Visible = False
        btnSurveyOptions.Visible = False
        btnSurveyStatistic.Visible = False

        ' Without a path, the editor opens at the page itself.
        If strPath = "" Then strPath = CStr(CUPage.Id)

        ' MaskContainer1 receives all of its settings before LoadData and ProcessPostBack run;
        ' keep new settings in that order.
        MaskContainer1.PageProp_Locked = CUPage.Properties("Locked").Value
        MaskContainer1.PagerParameters = MakePagerParameters()
        MaskContainer1.Containers = CUPage.Containers
        MaskContainer1.OpenPath = strPath
        MaskContainer1.Level = 1
        MaskContainer1.CULabelling = CULabelling

        MaskContainer1.LoadData(False)

        ' Mail pages get their newsletter object after the data load but before ProcessPostBack.
        If CUPage.ClassId = CUClass.Mail Then
            NewsletterObj = New Newsletter
            NewsletterObj.ParentID = intParentID
            MaskContainer1.Newsletter = NewsletterObj
        End If

        MaskContainer1.ProcessPostBack()

        ' Preview and arrange both swap the form editor for an iframe showing the template URL;
        ' only the flag appended to the URL differs.
        If Mode = 2 Then   '-- preview --'
            Response.Cookies("edit").Value = "true"
            MaskContainer1.Visible = False
            InFrame.Visible = True
            InFrame.Attributes.Add("src", CUPage.GetTemplateUrl & "&edit=true&preview=true")
        End If

        If Mode = 1 Then   '-- arrange --'
            Response.Cookies("arrange").Value = "true"
            MaskContainer1.Visible = False
            InFrame.Visible = True
            CUPage.Arrange = True
            InFrame.Attributes.Add("src", CUPage.GetTemplateUrl & "&arrange=true&preview=true")
        End If

        If Mode = 3 Then   '-- redirect to page properties --'
            ' Renames the parameter and the page in the full path and query. For example,
            ' "/page.aspx?Lang=1&page_id=7" becomes "/properties.aspx?Lang=1&obj_id=7". A page_id
            ' that is the first parameter (after "?") is not renamed.
            Dim sNewPath As String = Request.Url.PathAndQuery.Replace("&page_id=", "&obj_id=")
            sNewPath = sNewPath.Replace("page.aspx", "properties.aspx")
            Response.Redirect(sNewPath)
        End If

        ' For a list entry, the categories button and the individual-content check apply to the
        ' entry itself. For an ordinary page they apply to CUPage, and the individual-content
        ' button is hidden.
        Dim isEntryPage As Boolean = Me.IsEntryPage
        If isEntryPage Then
            Dim currentEntryId = Me.GetCurrentEntryID()
            Dim currentDetatilPage As Obj = New Obj(currentEntryId)
            If Not (currentDetatilPage Is Nothing) Then
                If currentDetatilPage.Properties("Categories").Value <> "" Then
                    btnCategories.Visible = True
                    btnCategories.Attributes.Add("onclick", "CategoryWindow(" + CStr(currentEntryId) + "," + intLanguageID.ToString() + ")")
                End If
            End If
            CheckIndividualContent(currentDetatilPage)
        Else
            If CUPage.ClassId = CUClass.Page Then
                If CUPage.Properties("Categories").Value <> "" Then
                    btnCategories.Visible = True
                    btnCategories.Attributes.Add("onclick", "CategoryWindow(" + CUPage.Id.ToString + "," + intLanguageID.ToString() + ")")
                End If
            End If

            btnIndividualContent.Visible = False
        End If

        If CUPage.ClassId = CUClass.Mail Then
            btnPlainText.Visible = True
            ' Mail entries use the same CategoryWindow as other entries. The mail itself uses
            ' CategoryLargeWindow, since the Page-class block above does not cover mail pages.
            If isEntryPage Then
                Dim currentEntryId = Me.GetCurrentEntryID()
                Dim currentDetatilPage As Obj = New Obj(currentEntryId)
                If Not (currentDetatilPage Is Nothing) Then
                    If currentDetatilPage.Properties("Categories").Value <> "" Then
                        btnCategories.Visible = True
                        btnCategories.Attributes.Add("onclick", "CategoryWindow(" + CStr(currentEntryId) + "," + intLanguageID.ToString() + ")")
                    End If
                End If
            Else
                If CUPage.Properties("Categories").Value <> "" Then
                    btnCategories.Visible = True
                    btnCategories.Attributes.Add("onclick", "CategoryLargeWindow(" + CUPage.Id.ToString + "," + intLanguageID.ToString() + ")")
                End If
            End If


            btnStatistic.Visible = True
            btnStatistic.Attributes.Add("onclick", "RSstatistic(" + CUPage.Id.ToString() + ")")

            ' On postback the typed subject is stored back into the page property first, so the
            ' textbox shows the posted value. The same pattern is repeated for surveys below.
            If Me.IsPostBack Then
                CUPage.Properties("Subject").Value = Request.Form("Subject")
            End If
            Subject.Text = CUPage.Properties("Subject").Value
            MailSubject.Visible = True
        Else
            MailSubject.Visible = False
        End If

        ' Surveys reuse the mail subject panel, relabelled "Titel", and get their own options and
        ' statistics handlers.
        If CUPage.ClassId = CUClass.Survey Then
            btnSurveyStatistic.Attributes.Add("onclick", "surveyStat('newsletter/STSROverview.aspx?obj_id=" + CUPage.Id.ToString() + "')")
            btnSurveyOptions.Visible = True
            btnSurveyOptions.Attributes.Add("onclick", String.Format("surveyOptions({0})", CUPage.Id))
            If Me.IsPostBack Then
                CUPage.Properties("Subject").Value = Request.Form("Subject")
            End If

            Subject.Text = CUPage.Properties("Subject").Value
            lblSubject.Text = "Titel"
            MailSubject.Visible = True
        End If

        ' To get the detail page id of list page
        Dim detailEntryIDs As Integer = getDetailEntry(strPath)
        ' Blog previews target the first direct child page (Item(1) is 1-based). A blog without
        ' child pages leaves both buttons without an onclick.
        If CUPage.ClassId = CUClass.BlogPage Then
            Dim blogPages As Objects = CUPage.GetDirectChildObjects(CUClass.Page)

            If blogPages.Count > 0 Then
                Dim blogpage As Page = New Page(blogPages.Item(1).Id)
                btnPreview.Attributes.Add("onclick", String.Format("TemplatePreview('{0}')", blogpage.GetTemplateUrl(True, False, False)))
                btnPlainText.Attributes.Add("onclick", String.Format("plainText({0},{1},{2})", blogpage.Id, intLanguageID, intWebID))
            End If

            Dim pageId As Integer = CUPage.Id
            BlogJavaScript = BlogUtil.GenerateClientScript(pageId, CUPage.LanguageCode)
        ElseIf (CUPage.ClassId = CUClass.Mail) Then

            Dim pageId As String = Request.QueryString("page_id")

            ' Individual-content newsletters get a chooser: preview and plain text open
            ' showPreviewNewsletters, and separate buttons run the real previews. This happens
            ' only when the newsletter has such content and the NLIndivContent setting is "1".
            If UtilCommon.HasIndividualContent(pageId) AndAlso Utility.GetSettingValue("NLIndivContent") = "1" Then
                btnPreview.Attributes.Add("onclick", "showPreviewNewsletters(true)")
                btnPreviewNewsletter.Attributes.Add("onclick", String.Format("previewNewsletters('{0}')", CUPage.GetTemplateUrl(True, False, False, True)))
                btnPlainText.Attributes.Add("onclick", "showPreviewNewsletters(false)")
                btnTextPreviewNewsletter.Attributes.Add("onclick", String.Format("previewTextNewsletters({0},{1},{2})", CUPage.Id, intLanguageID, intWebID))

                BindPreviewOption()
            Else
                btnPreview.Attributes.Add("onclick", String.Format("TemplatePreview('{0}')", CUPage.GetTemplateUrl(True, False, False, True)))
                btnPlainText.Attributes.Add("onclick", String.Format("plainText({0},{1},{2})", CUPage.Id, intLanguageID, intWebID))
            End If
        Else
            ' For an Integer, "<> Nothing" means "not 0". Previews switch to the detail entry only
            ' when one exists and Publish4CUListDetailEntry is "1".
            If detailEntryIDs <> Nothing And Utility.GetSettingValue("Publish4CUListDetailEntry") = "1" Then
                Dim page As Page = New Page(detailEntryIDs)
                btnPreview.Attributes.Add("onclick", String.Format("TemplatePreview('{0}')", page.GetTemplateUrl(True, False, False)))
                btnPlainText.Attributes.Add("onclick", String.Format("plainText({0},{1},{2})", page.Id, intLanguageID, intWebID))
            Else
                btnPreview.Attributes.Add("onclick", String.Format("TemplatePreview('{0}')", CUPage.GetTemplateUrl(True, False, False)))
                btnPlainText.Attributes.Add("onclick", String.Format("plainText({0},{1},{2})", CUPage.Id, intLanguageID, intWebID))
            End If
        End If

        ' Takes the last hyphen-separated segment of the path, e.g. "5-12-40" gives 40. TryParse
        ' leaves objID at 0 when that segment is not a number.
        Dim urlArray As String() = Split(strPath, "-")
        Dim objID As Integer
        Integer.TryParse(urlArray(urlArray.Length - 1), objID)

        ' The workflows target the detail entry when one exists and the path's last object
        ' publishes single entries; otherwise they target the page.
        If detailEntryIDs <> Nothing AndAlso Utility.isPublishSingleEntry(objID, True) Then
            btnPublish.Attributes.Add("onclick", String.Format("openworkflow('Publish',{0},{1})", detailEntryIDs, CUPage.LanguageCode))
            btnNotification.Attributes.Add("onclick", String.Format("openworkflow('Notification',{0},{1})", detailEntryIDs, CUPage.LanguageCode))
        Else
            btnPublish.Attributes.Add("onclick", String.Format("openworkflow('Publish',{0},{1})", CUPage.Id, CUPage.LanguageCode))
            btnNotification.Attributes.Add("onclick", String.Format("openworkflow('Notification',{0},{1})", CUPage.Id, CUPage.LanguageCode))
        End If

        ' In effect the button is visible when (Deletable is non-empty and
        ' IsShowPagePropertiesButton is true) or when any detail page qualifies.
        If CUPage.Properties("Deletable").Value <> "" Then
            If CBool(IsShowPagePropertiesButton()) Then
                btnPageProperties.Visible = True
            Else
                ' to check the page have detailpage or not
                If IsShowDetailPagePropertiesButton() Then
                    btnPageProperties.Visible = True
                Else
                    btnPageProperties.Visible = False
                End If
            End If
        Else
            ' to check the page have detailpage or not
            If IsShowDetailPagePropertiesButton() Then
                btnPageProperties.Visible = True
            Else
                btnPageProperties.Visible = False
            End If
        End If

        Dim parentContainer As Container

        parentContainer = GetContainer()

        ' Part properties depend on the container returned by GetContainer, which is evaluated
        ' once here.
        btnPartProperty.Visible = IsShowPartPropertyButton(parentContainer)
        Me.CheckAddPartPermission()

        ' A page without a template keeps the preview onclick wired above but hides the button.
        If CUPage.Properties("Template").Value <> "" Then
            btnPreview.Visible = True
        Else
            btnPreview.Visible = False
        End If

        If CUPage.Properties("PageLibraryID").Value <> "" Then
            Dim NewFile As New Rubric
            NewFile.Load(CUPage.Properties("PageLibraryID").Value)
            ' When the library rubric exists but is not readable, Visible is left at its markup
            ' default rather than forced off.
            If NewFile.ReadPermission Then
                btnAddSubPage.Visible = True
            End If
        Else
            btnAddSubPage.Visible = False
        End If

        If CUPage.Events("Publish").Workflow.IsActive Then
            btnPublish.Visible = True
        Else
            btnPublish.Visible = False
        End If
        If CUPage.Events("Notification").Workflow.IsActive Then
            btnNotification.Visible = True
        Else
            btnNotification.Visible = False
        End If

        CurrentUser.Load(userID)
        ' hide delete page button when the user doesn't have the delete permission
        If CurrentUser.DeletePage = 0 Then
            btnDeletePage.Attributes.add("disabled", "disabled")
            btnDeletePage.Attributes.add("style", "color: #B6A8A8;")
            btnReallyDeletePage.Visible = False
        End If

        If UtilHistory.ShowPartHistory Then
            btnShowHistory.Visible = True

            ' history part
            BindToTimestamp()
        End If

        ' The flags are cleared before the rebuild, so each request triggers a single rebuild.
        ' Recreating the dynamic checkboxes during Init lets ASP.NET restore their posted state
        ' before LanguagesPublish reads them.
        If LoadLanguagesNextPageInit Then
            LoadLanguagesNextPageInit = False
            LanguagesExists()
        End If
        If LoadPartLanguagesNextPageInit Then
            LoadPartLanguagesNextPageInit = False
            LanguagesExistsPart()
        End If
        ContentProperty = UtilCommon.RenderContentPropertySourcePage(CUPage)
    End Sub
#End Region

#Region "Languages"
    ''' <summary>
    ''' Rebuilds the six language lists for the detail page when getDetailPageID finds one, and for
    ''' CUPage otherwise. It also decides whether the lists are shown at all and resets the Hindu
    ''' script flag. Each list shows the same languages and differs only in its control ID suffix.
    ''' </summary>
    Sub LanguagesExists()
        Dim cuLanguages As New Renmenex.ContentUpdate.Languages
        Dim iCount As Integer = 0

        olLanguages.Controls.Clear()
        olLanguages2.Controls.Clear()
        olLanguages3.Controls.Clear()
        olLanguages4.Controls.Clear()
        olLanguages5.Controls.Clear()
        olLanguages6.Controls.Clear()

        ' Cleared first so CreateLanguageCheckboxList can use "still empty" to mean "no Hindu flag
        ' written yet".
        litJavascript.Text = String.Empty
        Dim objID As Integer = getDetailPageID(strPath)
        ' IIf treats objID 0 as "no detail page"; for example getDetailPageID returning 0
        ' processes CUPage.Id.
        Dim processingObjId As Integer = IIf(objID <> Nothing, objID, CUPage.Id)
        Dim processingPage As New Obj
        processingPage.Load(processingObjId)
        ' The loaded object gets the editor's current language code before its properties are
        ' read.
        processingPage.LanguageCode = CUPage.LanguageCode

        ' An empty object property falls back to the site setting. Either source can only switch
        ' DisplayOutputLanguages off here, never back on.
        If processingPage.Properties("DisplayOutputLanguages").Value = String.Empty Then
            ' if the setting is not in "nb_object_properties"
            ' get the setting key from "nb_settings"
            If Not UtilCommon.IsSettingTrue("DisplayOutputLanguages") Then
                DisplayOutputLanguages = False
            End If
        Else
            ' if the setting is found in "nb_object_properties"
            ' get the setting for current page
            Dim isSettingTrue As Boolean
            ' Boolean.TryParse accepts "True" or "false" in any case but not "1"; "1" or any other
            ' text fails, leaves isSettingTrue False and hides the lists.
            Boolean.TryParse(processingPage.Properties("DisplayOutputLanguages").Value, isSettingTrue)
            If Not isSettingTrue Then
                DisplayOutputLanguages = False
            End If
        End If

        ' Hidden lists return early, leaving litJavascript empty and nothing in the six lists.
        If DisplayOutputLanguages = False Then
            ' hide it
            lblLanguagesTitle.InnerHtml = "&nbsp;"
            divPagePropertiesPanelRight.Attributes.Add("style", "border-left:none")
            olLanguages.Visible = False
            olLanguages2.Visible = False
            olLanguages3.Visible = False
            olLanguages4.Visible = False
            olLanguages5.Visible = False
            olLanguages6.Visible = False
            Return
        End If

        ' show
        Dim targetedPageClass As Integer = processingPage.ClassId
        cuLanguages.Load(processingObjId)
        ' Each language is added to all six lists with suffixes "", "2" to "6", so every control
        ' ID stays unique on the page.
        For Each newLanguage As Language In cuLanguages
            CreateLanguageCheckboxList(newLanguage, targetedPageClass, "", olLanguages)
            CreateLanguageCheckboxList(newLanguage, targetedPageClass, "2", olLanguages2)
            CreateLanguageCheckboxList(newLanguage, targetedPageClass, "3", olLanguages3)
            CreateLanguageCheckboxList(newLanguage, targetedPageClass, "4", olLanguages4)
            CreateLanguageCheckboxList(newLanguage, targetedPageClass, "5", olLanguages5)
            CreateLanguageCheckboxList(newLanguage, targetedPageClass, "6", olLanguages6)

            iCount += 1
        Next

        ' When no language set the flag to 0, the script defaults to Hindu=1.
        If litJavascript.Text.Equals("") Then
            litJavascript.Text = ControlChars.CrLf & "var Hindu=1;" & ControlChars.CrLf
        End If
    End Sub

    ''' <summary>
    ''' Builds one li holding the language name label and a span.checkbox that wraps the checkbox.
    ''' IDs follow prefix + uniqueId + "~" + language id, e.g. uniqueId "3" and language 7 give
    ''' "cbLanguage3~7". The checkbox starts from the language's Publish flag.
    ''' </summary>
    Private Sub CreateLanguageCheckboxList(ByVal iLanguage As Language, _
                                           ByVal targetedPageClass As Integer, _
                                           ByVal uniqueId As String, _
                                           ByVal olLanguagesControl As System.Web.UI.HtmlControls.HtmlGenericControl)

        Dim liHTML As New System.Web.UI.HtmlControls.HtmlGenericControl("li")
        liHTML.ID = "liLanguage" & uniqueId & "~" & iLanguage.Id.ToString()
        Dim spanHTML As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        spanHTML.ID = "spLanguage" & uniqueId & "~" & iLanguage.Id.ToString()
        spanHTML.Attributes.Add("class", "checkbox")
        Dim lblHTML As New System.Web.UI.WebControls.Label
        lblHTML.ID = "lblLanguage" & uniqueId & "~" & iLanguage.Id.ToString()
        lblHTML.Text = iLanguage.Name

        If iLanguage.PublishAsChild = False Then
            lblHTML.Attributes.Add("class", "message")
            liHTML.Attributes.Add("onclick", "_getLanguageRemarkMessage(1);")
            liHTML.Attributes.Add("onmouseout", "_getLanguageRemarkMessage(2);")

            ' The first language-related reason found wins: Hindu=0 is written only while
            ' litJavascript is still empty.
            If CUPage.LanguageCode.Equals(iLanguage.Id) AndAlso litJavascript.Text.Equals("") Then
                litJavascript.Text = ControlChars.CrLf & "var Hindu=0;" & ControlChars.CrLf
            End If
        End If

        If CUPage.LanguageCode.Equals(iLanguage.Id) AndAlso iLanguage.Publish = False AndAlso litJavascript.Text.Equals("") Then
            litJavascript.Text = ControlChars.CrLf & "var Hindu=0;" & ControlChars.CrLf
        End If

        ' Languages that are neither published nor published as child are recorded. Because this
        ' method runs once per list, the same id is added once for each of the six lists.
        If iLanguage.Publish = False AndAlso iLanguage.PublishAsChild = False Then
            mLanguagesPublishNot.Add(iLanguage.Id)
        End If

        Dim cbHTML As New System.Web.UI.WebControls.CheckBox
        cbHTML.ID = "cbLanguage" & uniqueId & "~" & iLanguage.Id.ToString()
        cbHTML.Checked = False
        If iLanguage.Publish Then
            cbHTML.Checked = True
        End If

        ' For Page and BlogPage targets, a language not published as child is shown unchecked and
        ' locked, whatever its Publish flag.
        If iLanguage.PublishAsChild = False AndAlso (targetedPageClass = CUClass.Page Or targetedPageClass = CUClass.BlogPage) Then
            cbHTML.Checked = False
            cbHTML.Enabled = False
        End If

        liHTML.Controls.Add(lblHTML)
        spanHTML.Controls.Add(cbHTML)
        liHTML.Controls.Add(spanHTML)

        olLanguagesControl.Controls.Add(liHTML)
    End Sub

    ''' <summary>
    ''' Compares the first list's checkboxes (IDs without a suffix) with each language's stored
    ''' Publish flag and writes only the languages that changed. Unchecking a published language
    ''' deletes its language history; checking an unpublished one creates it. The stored procedure
    ''' then records the new state. The lists are rebuilt afterwards so they show the saved values.
    ''' </summary>
    Sub LanguagesPublish()
        If DisplayOutputLanguages = False Then
            ' don't do anything, it's already hidden
            Return
        End If
        Dim cuLanguages As New Renmenex.ContentUpdate.Languages
        Dim objID As Integer = getDetailPageID(strPath)
        Dim processingObjId As Integer = IIf(objID <> Nothing, objID, CUPage.Id)
        Dim cb As System.Web.UI.WebControls.CheckBox

        cuLanguages.Load(processingObjId)

        Try
            For Each newLanguage As Language In cuLanguages
                cb = CType(FindControl("cbLanguage~" + newLanguage.Id.ToString), System.Web.UI.WebControls.CheckBox)
                If (cb.Checked = False And newLanguage.Publish = True) Or (cb.Checked = True And newLanguage.Publish = False) Then
                    If cb.Checked = False And newLanguage.Publish = True Then
                        'not published !
                        UtilHistory.LanguageHistory.DeleteLanguage(newLanguage.Id, processingObjId)
                    Else
                        UtilHistory.LanguageHistory.MakeLanguage(newLanguage.Id, processingObjId)
                    End If

                    ' In VB the bound 4 gives five slots, exactly the five parameters filled
                    ' below.
                    Dim arParams(4) As SqlParameter
                    Dim i As Integer = 0

                    arParams(i) = New SqlParameter("@aObjectId", SqlDbType.Int)
                    arParams(i).Value = processingObjId
                    i = i + 1

                    arParams(i) = New SqlParameter("@aLanguageId", SqlDbType.Int)
                    arParams(i).Value = newLanguage.Id
                    i = i + 1

                    arParams(i) = New SqlParameter("@aPublish", SqlDbType.Bit)
                    arParams(i).Value = cb.Checked
                    i = i + 1

                    arParams(i) = New SqlParameter("@aIsChildPage", SqlDbType.Bit)
                    ' The flag is true when a detail page was found, i.e. the change applies to a
                    ' child entry rather than to CUPage.
                    arParams(i).Value = IIf(objID = Nothing, False, True)
                    i = i + 1

                    arParams(i) = New SqlParameter("@aUserId", SqlDbType.Int)
                    arParams(i).Value = Utility.UserID(Request)

                    SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Handle_PageLanguagePublish", arParams)

                End If
            Next
        Catch ex As Exception
            Throw
        End Try
        ' Rebuilding after the loop recreates the checkboxes from the freshly loaded languages.
        LanguagesExists()
    End Sub
#End Region

#Region "Languages for Part"
    ''' <summary>
    ''' Builds the single part language list. A part language is checked when the part publishes it.
    ''' Its checkbox is disabled when the page has the same language unpublished; languages missing
    ''' on the page stay enabled.
    ''' </summary>
    Sub LanguagesExistsPart()
        Dim cuLanguages As New Renmenex.ContentUpdate.Languages
        Dim cuPageLanguages As New Renmenex.ContentUpdate.Languages
        Dim liHTML As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim spanHTML As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim lblHTML As System.Web.UI.WebControls.Label
        Dim cbHTML As System.Web.UI.WebControls.CheckBox

        olLanguagesPart.Controls.Clear()
        cuPageLanguages.Load(CUPage.Id)
        cuLanguages.Load(CUPart.Id)

        For Each newlanguage As Language In cuLanguages
            liHTML = New System.Web.UI.HtmlControls.HtmlGenericControl("li")
            liHTML.ID = "liLanguagePart~" & newlanguage.Id.ToString()
            spanHTML = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
            spanHTML.ID = "spLanguagePart~" & newlanguage.Id.ToString()
            spanHTML.Attributes.Add("class", "checkbox")

            lblHTML = New System.Web.UI.WebControls.Label
            lblHTML.ID = "lblLanguagePart~" & newlanguage.Id.ToString()
            lblHTML.Text = newlanguage.Name

            If newlanguage.PublishAsChild = False Then
                lblHTML.Attributes.Add("class", "message")
                liHTML.Attributes.Add("onclick", "_getLanguageRemarkMessage(1);")
                liHTML.Attributes.Add("onmouseout", "_getLanguageRemarkMessage(2);")
            End If

            If newlanguage.Publish = False AndAlso newlanguage.PublishAsChild = False Then
                mLanguagesPublishNot.Add(newlanguage.Id)
            End If

            cbHTML = New System.Web.UI.WebControls.CheckBox
            cbHTML.ID = "cbLanguagePart~" & newlanguage.Id.ToString()
            cbHTML.Checked = False
            If newlanguage.Publish Then
                cbHTML.Checked = True
            End If

            Dim objLanguage As Language = FindPageLanguage(newlanguage.Id, cuPageLanguages)
            If Not (objLanguage Is Nothing) Then
                ' to disable the unpublish language check box
                If (objLanguage.Publish = False) Then
                    cbHTML.Enabled = False
                End If
            End If

            liHTML.Controls.Add(lblHTML)
            spanHTML.Controls.Add(cbHTML)
            liHTML.Controls.Add(spanHTML)
            olLanguagesPart.Controls.Add(liHTML)
        Next
    End Sub

    ' get page language
    Public Function FindPageLanguage(ByVal langId As Integer, ByVal pageLanguages As Renmenex.ContentUpdate.Languages) As Language
        For Each item As Language In pageLanguages
            If langId = item.Id Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Saves changed part-language checkboxes ("cbLanguagePart~id") through the part stored
    ''' procedure. Unlike the page version, it writes no history and passes no user, and it does not
    ''' rebuild the list afterwards.
    ''' </summary>
    Sub LanguagesPublishPart()
        Dim cuLanguages As New Renmenex.ContentUpdate.Languages
        Dim cb As System.Web.UI.WebControls.CheckBox

        cuLanguages.Load(CUPart.Id)

        For Each newlanguage As Language In cuLanguages
            cb = CType(FindControl("cbLanguagePart~" + newlanguage.Id.ToString), System.Web.UI.WebControls.CheckBox)
            If (cb.Checked = False And newlanguage.Publish = True) Or (cb.Checked = True And newlanguage.Publish = False) Then
                ' The bound 2 gives three slots for the object, language and publish parameters.
                Dim arParams(2) As SqlParameter
                Dim i As Integer = 0

                arParams(i) = New SqlParameter("@aObjectId", SqlDbType.Int)
                arParams(i).Value = CUPart.Id
                i = i + 1

                arParams(i) = New SqlParameter("@aLanguageId", SqlDbType.Int)
                arParams(i).Value = newlanguage.Id
                i = i + 1

                arParams(i) = New SqlParameter("@aPublish", SqlDbType.Bit)
                arParams(i).Value = cb.Checked
                i = i + 1

                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Handle_PartLanguagePublish", arParams)
            End If
        Next
    End Sub
#End Region

End Class
