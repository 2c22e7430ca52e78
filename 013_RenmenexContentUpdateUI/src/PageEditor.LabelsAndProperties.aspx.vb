' Fills the editor's buttons, labels and popup headings with localized text from CULabelling, and
' handles the clicks that open the part, page and newsletter property panels. Opening page
' properties reads the current path: for a plain page it fills one panel from CUPage and
' PageRelation, while for a list page (or when the editor came from a content list) it fetches the
' related detail pages and fills up to twelve repeated panels through
' SetDetailPagePropertiesToControl. Both property-opening handlers call a language loader and then
' set a flag for a later request. Saving part properties publishes the part's languages and then
' reloads the parent frame's directory window on the client.
Imports System.Collections.Generic
Imports Renmenex.Contact
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data

Imports Newtonsoft.Json

Imports System.Data.SqlClient

Partial Public Class PageEditor
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Every caption is looked up by key at run time: Value is set on HTML input buttons, Text on
    ''' server web controls, and InnerText or InnerHtml on HTML generic controls. The property
    ''' panels suffixed 2 through 6 receive the same keys as the first panel.
    ''' </summary>
    Sub Labelling()
        btnPublish.Value = CULabelling.getString("PublishButton")
        btnNotification.Value = CULabelling.getString("NotificationButton")
        btnPreview.Value = CULabelling.getString("PreviewButton")
        btnPlainText.Value = CULabelling.getString("TextPreviewButton")
        btnCategories.Value = CULabelling.getString("CategoriesButton")
        btnStatistic.Value = CULabelling.getString("StatisticsButton")
        btnSurveyOptions.Value = CULabelling.getString("SurveyOptionsButton")
        btnSurveyStatistic.Value = CULabelling.getString("SurveyStatisticButton")

        btnPageProperties.Text = CULabelling.getString("PagePropertyButton")
        btnNewsletterProperties.Text = CULabelling.getString("NewsletterPropertyButton")
        btnAddSubPage.Text = CULabelling.getString("AddPageLabel")

        lblStatus.Text = CULabelling.getString("StatusLabel")

        DeleteLiteral.Text = CULabelling.getString("ConfirmDeletePageMessage")
        btnReallyDeletePage.Text = CULabelling.getString("OKButton")
        btnCanelPageDelete.Text = CULabelling.getString("CancelButton")

        PageCaptionlabel.InnerText = CULabelling.getString("PageTitleLabel")
        Filenamelabel.InnerText = CULabelling.getString("FilenameLabel")
        DirectoryNamelabel.InnerText = CULabelling.getString("DirectoryNameLabel")
        PagePositionlabel.InnerText = CULabelling.getString("PositionLabel")
        PageStatuslabel.InnerText = CULabelling.getString("StatusLabel")
        Navigablelabel.InnerText = CULabelling.getString("VisibleInNavigationLabel")
        ' The WysiwygParselabel text is applied only when the lookup returns something non-empty.
        ' An empty translation leaves the text that the markup already holds, and the same guard
        ' is repeated for each numbered copy below.
        If Not CULabelling.getString("WysiwygParselabel").Equals("") Then
            WysiwygParsedlabel.InnerText = CULabelling.getString("WysiwygParselabel")
        End If

        propertiesTitle.InnerText = CULabelling.getString("PagePropertiesLabel")

        PageCaptionlabel2.InnerText = CULabelling.getString("PageTitleLabel")
        Filenamelabel2.InnerText = CULabelling.getString("FilenameLabel")
        DirectoryNamelabel2.InnerText = CULabelling.getString("DirectoryNameLabel")
        PagePositionlabel2.InnerText = CULabelling.getString("PositionLabel")
        PageStatuslabel2.InnerText = CULabelling.getString("StatusLabel")
        Navigablelabel2.InnerText = CULabelling.getString("VisibleInNavigationLabel")
        If Not CULabelling.getString("WysiwygParselabel").Equals("") Then
            WysiwygParsedlabel2.InnerText = CULabelling.getString("WysiwygParselabel")
        End If

        propertiesTitle2.InnerText = CULabelling.getString("PagePropertiesLabel")

        PageCaptionlabel3.InnerText = CULabelling.getString("PageTitleLabel")
        Filenamelabel3.InnerText = CULabelling.getString("FilenameLabel")
        DirectoryNamelabel3.InnerText = CULabelling.getString("DirectoryNameLabel")
        PagePositionlabel3.InnerText = CULabelling.getString("PositionLabel")
        PageStatuslabel3.InnerText = CULabelling.getString("StatusLabel")
        Navigablelabel3.InnerText = CULabelling.getString("VisibleInNavigationLabel")
        If Not CULabelling.getString("WysiwygParselabel").Equals("") Then
            WysiwygParsedlabel3.InnerText = CULabelling.getString("WysiwygParselabel")
        End If

        propertiesTitle3.InnerText = CULabelling.getString("PagePropertiesLabel")

        PageCaptionlabel4.InnerText = CULabelling.getString("PageTitleLabel")
        Filenamelabel4.InnerText = CULabelling.getString("FilenameLabel")
        DirectoryNamelabel4.InnerText = CULabelling.getString("DirectoryNameLabel")
        PagePositionlabel4.InnerText = CULabelling.getString("PositionLabel")
        PageStatuslabel4.InnerText = CULabelling.getString("StatusLabel")
        Navigablelabel4.InnerText = CULabelling.getString("VisibleInNavigationLabel")
        If Not CULabelling.getString("WysiwygParselabel").Equals("") Then
            WysiwygParsedlabel4.InnerText = CULabelling.getString("WysiwygParselabel")
        End If

        propertiesTitle4.InnerText = CULabelling.getString("PagePropertiesLabel")

        PageCaptionlabel5.InnerText = CULabelling.getString("PageTitleLabel")
        Filenamelabel5.InnerText = CULabelling.getString("FilenameLabel")
        DirectoryNamelabel5.InnerText = CULabelling.getString("DirectoryNameLabel")
        PagePositionlabel5.InnerText = CULabelling.getString("PositionLabel")
        PageStatuslabel5.InnerText = CULabelling.getString("StatusLabel")
        Navigablelabel5.InnerText = CULabelling.getString("VisibleInNavigationLabel")
        If Not CULabelling.getString("WysiwygParselabel").Equals("") Then
            WysiwygParsedlabel5.InnerText = CULabelling.getString("WysiwygParselabel")
        End If

        propertiesTitle5.InnerText = CULabelling.getString("PagePropertiesLabel")

        PageCaptionlabel6.InnerText = CULabelling.getString("PageTitleLabel")
        Filenamelabel6.InnerText = CULabelling.getString("FilenameLabel")
        DirectoryNamelabel6.InnerText = CULabelling.getString("DirectoryNameLabel")
        PagePositionlabel6.InnerText = CULabelling.getString("PositionLabel")
        PageStatuslabel6.InnerText = CULabelling.getString("StatusLabel")
        Navigablelabel6.InnerText = CULabelling.getString("VisibleInNavigationLabel")
        If Not CULabelling.getString("WysiwygParselabel").Equals("") Then
            WysiwygParsedlabel6.InnerText = CULabelling.getString("WysiwygParselabel")
        End If

        propertiesTitle6.InnerText = CULabelling.getString("PagePropertiesLabel")

        btnSavePageProperies.Text = CULabelling.getString("SaveButton")
        btnDeletePage.Text = CULabelling.getString("DeletePageButton")
        btnCanelPageProperties.Text = CULabelling.getString("CancelButton")

        lblLanguage.Text = CULabelling.getString("LanguageLabel")

        NewsletterPropertiesTitle.InnerText = CULabelling.getString("NewsletterPropertiesLabel")
        NewsletterCaptionLabel.InnerText = CULabelling.getString("NewsletterTitleLabel")
        btnSaveNewsletterProperies.Text = CULabelling.getString("SaveButton")
        btnCanelNewsletterProperties.Text = CULabelling.getString("CancelButton")

        btnSaveColumn.Value = CULabelling.getString("SaveButton")
        btnCancelColumn.Text = CULabelling.getString("CancelButton")

        PopupTitle.InnerText = CULabelling.getString("ObjectsetColumnEditorLabel")
        ColumnCaptionlabel.InnerText = CULabelling.getString("ColumnNameLabel")
        ColumnPositionlabel.InnerText = CULabelling.getString("PositionLabel")
        GroupNamelabel.InnerText = CULabelling.getString("GroupNameLabel")

        ' Only the first item of FieldTypeDropdown is relabelled. Indexing Items(0) throws if the
        ' dropdown has no items, so the markup must declare at least one.
        FieldTypeDropdown.Items(0).Text = CULabelling.getString("TextfieldLabel")

        AddColumnPopupTitle.InnerText = CULabelling.getString("AddColumnLabel")
        FieldCaptionlabel.InnerText = CULabelling.getString("CaptionLabel")
        FieldTypelabel.InnerText = CULabelling.getString("FieldTypeLabel2")

        btnSaveAddedColumn.Value = CULabelling.getString("SaveButton")
        btnCancelAddColumn.Text = CULabelling.getString("CancelButton")
        btnDeleteColumn.Value = CULabelling.getString("DeleteButton")

        btnAddPartControl.Text = CULabelling.getString("AddPart")

        hedCopyNewsletter.InnerHtml = CULabelling.getString("CopyNewsletterLabel")
        lblCopyNewsletterName.InnerHtml = CULabelling.getString("NameLabel")
        btnCacelCopyNewsletter.Text = CULabelling.getString("CancelButton")
        btnMakeCopyNewsletter.Text = CULabelling.getString("CopyLabel")

        lblDeleteNewsletterConfirm.InnerHtml = CULabelling.getString("DeleteNewsletterConfirmLabel")
        btnConfirmDeleteNewsletter.Text = CULabelling.getString("YesLabel")
        btnCancelDeleteNewsletter.Text = CULabelling.getString("NoLabel")

        ' The message label starts out with the delete-failed text, which becomes the text it
        ' shows unless other code changes it.
        lblNewsletterActionMessage.InnerText = CULabelling.getString("DeleteNewsletterMessageFailedLabel")
        btnCloseNewsletterMessage.Text = CULabelling.getString("OkButton")

        btnCacelPreviewNewsletter.Text = CULabelling.getString("CancelButton")
        btnPreviewNewsletter.Text = CULabelling.getString("PreviewButton")
        hedPreviewNewsletter.InnerHtml = CULabelling.getString("NewsletterPreviewWithConditionLabel")
        lblShowNoContent.Text = CULabelling.getString("ShowNoContentLabel")
        lblShowAllContent.Text = CULabelling.getString("ShowAllContentLabel")
        lblShowWithCriteria.Text = CULabelling.getString("CriteriaLabel")

        lblLanguagesTitle.InnerText = CULabelling.getString("OutputLanguageLabel")
        lblLanguagesInfo.Text = CULabelling.getString("OutputLanguageMessage")

        lblLanguagesTitle2.InnerText = CULabelling.getString("OutputLanguageLabel")
        lblLanguagesInfo2.Text = CULabelling.getString("OutputLanguageMessage")

        lblLanguagesTitle3.InnerText = CULabelling.getString("OutputLanguageLabel")
        lblLanguagesInfo3.Text = CULabelling.getString("OutputLanguageMessage")

        ' The part language title appends CUPart.Caption in brackets, so CUPart must already be
        ' loaded when Labelling runs. For example, a part captioned Intro yields the
        ' OutputLanguageLabel text followed by " [Intro]".
        lblLanguagesTitlePart.InnerText = CULabelling.getString("OutputLanguageLabel") & " [" & CUPart.Caption & "]"
        lblLanguagesInfoPart.Text = CULabelling.getString("OutputLanguageMessage")

        btnPartProperty.Text = CULabelling.getString("PartPropertyLabel")

        lblDeleteVotesText.InnerText = CULabelling.getString("DeleteVotesTextLabel")
        btnDeleteAgendaItemVotes.Text = CULabelling.getString("DeleteAgendaItemVotes")
        btnDeleteVotingPageVotes.Text = CULabelling.getString("DeleteVotingPageVotes")
        btnCancelDeleteVoting.Text = CULabelling.getString("CancelButton")
        btnShowHistory.Text = CULabelling.getString("PartHistoryLabel")
        TimestampLabel.InnerText = CULabelling.getString("TimestampLabel")
        ShowHistoryTitle.InnerHtml = CULabelling.getString("ShowPartHistoryTitle")
        btnShow.Text = CULabelling.getString("ShowButton")
        btnCloseShowHistoryPanel.Text = CULabelling.getString("Close2Button")

        'show url rewrite 
        lblExistedUrlRewriteMessage.InnerText = CULabelling.getString("UrlRewriteExisted_Message")
        btnCloseUrlRewriteMessage.Text = CULabelling.getString("Close2Button")

        ' This is the only control checked for Nothing, so Labelling still runs when btnBackToList
        ' is not present on the page; every other control referenced above must exist.
        If Not btnBackToList Is Nothing Then
            btnBackToList.Text = CULabelling.getString("BackLabel")
        End If
       
    End Sub
    Sub btnClosePartHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PartHistoryPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Shows the part panel, loads the part's language state, and then sets
    ''' LoadPartLanguagesNextPageInit so that a later request can act on it.
    ''' </summary>
    Sub btnPartProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PartPropertiesPanel.Visible = True

        LanguagesExistsPart()
        LoadPartLanguagesNextPageInit = True
    End Sub

    ''' <summary>
    ''' Opens the page properties panel and fills it in one of two ways, depending on whether the
    ''' path points at a list page. The page's language state is loaded first and
    ''' LoadLanguagesNextPageInit is raised, just as the part handler does for parts.
    ''' </summary>
    Sub btnPageProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PagePropertiesPanel.Visible = True

        LanguagesExists()
        LoadLanguagesNextPageInit = True

        ' The eight status rows are made visible only when the current user's ObjectStatus is
        ' True; otherwise they keep the visibility set in the markup.
        If CurrentUser.ObjectStatus = True Then
            liPageStatus1.Visible = True
            liPageStatus12.Visible = True
            liPageStatus13.Visible = True
            liPageStatus14.Visible = True
            liPageStatus15.Visible = True
            liPageStatus16.Visible = True
            liPageStatus17.Visible = True
            liPageStatus18.Visible = True
        End If

        ' AllowUrlRewrite is evaluated once here, and the result drives both the row's visibility
        ' and whether UrlRewriteBox is filled in the single-page branch.
        Dim allowRewrite As Boolean = AllowUrlRewrite()
        If allowRewrite Then
            liUrlRewrite.Visible = True

        Else
            liUrlRewrite.Visible = False

        End If

        ' The directory-name row appears only for PageAsFileDirectory "1" or "2"; any other value,
        ' including empty, hides it. RenameErrorMessage is reset only in the visible case.
        Dim pageAsFileDirectory As String = CUPage.Properties("PageAsFileDirectory").Value
        If pageAsFileDirectory = "1" Or pageAsFileDirectory = "2" Then
            liDirectoryName.Visible = True
            DirectoryNameBox.Text = CUPage.Properties("DirectoryName").Value
            RenameErrorMessage.Visible = False
        Else
            liDirectoryName.Visible = False

        End If

        ' The last element of the cleaned path is the container id, and the element before it, if
        ' any, is the page tested for IsList. For example, a cleaned path of {"12","40"} gives
        ' container 40 and checks page 12. CInt throws on a non-numeric element, and an empty
        ' array makes the index -1.
        Dim arrPath As String() = Utility.CleanupPath(strPath)
        Dim intContainerId As Integer = CInt(arrPath(arrPath.Length - 1))
        Dim objContainer As Container

        Dim isListPage As Boolean = False
        If arrPath.Length > 1 Then
            Dim intPageId As Integer = CInt(arrPath(arrPath.Length - 2))

            Dim objCurrentDetailPage As Obj = New Obj(intPageId)
            isListPage = objCurrentDetailPage.IsList
        End If
        ' The hidden field receives CStr of a Boolean, so client code sees "True" or "False".
        IsList.Value = CStr(isListPage)

        Dim currentPageStatus1 As String = ""
        ' Single-page branch: used only when the parent is not a list and the editor was not
        ' opened from a content list. The values come straight from CUPage and its relation
        ' PageRelation.
        If Not isListPage And Not _fromContentList Then
            PageCaptionBox.Text = CUPage.Caption
            FilenameBox.Text = CUPage.Properties("Filename").Value
            PagePositionBox.Text = CStr(PageRelation.Position)
            currentPageStatus1 = CStr(CUPage.Status_Obj)

            If allowRewrite Then
                UrlRewriteBox.Text = CUPage.Properties("UrlRewrite").Value
            End If

            ' Only the value "false", in any letter case, unchecks the box; an empty value or any
            ' other text leaves it checked.
            If CUPage.Properties("Navigable").Value.ToLower = "false" Then
                NavigableCheckBox.Checked = False
            Else
                NavigableCheckBox.Checked = True
            End If

            ' Each item's Value is parsed with CDbl and compared to PageRelation.Status, and the
            ' item is retitled with the key "Status" plus its value; for example, value "2" uses
            ' key Status2. A non-numeric item value makes CDbl throw.
            Dim ddl As DropDownList = PageStatusDropDown
            ddl.ClearSelection()
            For i As Integer = 0 To ddl.Items.Count - 1
                If CDbl(ddl.Items(i).Value) = PageRelation.Status Then
                    ddl.Items(i).Selected = True
                End If
                ddl.Items(i).Text = CULabelling.getString("Status" & ddl.Items(i).Value)
            Next
            ' This dropdown matches by string against CStr(Status_Obj) rather than numerically.
            ' Value "1" matches a status of 1, but "01" would not.
            Dim ddl1 As DropDownList = PageStatusDropDown1
            ddl1.ClearSelection()
            For i As Integer = 0 To ddl1.Items.Count - 1
                If ddl1.Items(i).Value = currentPageStatus1 Then
                    ddl1.Items(i).Selected = True
                End If
                ddl1.Items(i).Text = CULabelling.getString("PageStatus" & ddl1.Items(i).Value)
            Next

            ' The box is checked only when WysiwygParsed is exactly "1"; any other value clears
            ' it.
            If CUPage.Properties("WysiwygParsed").Value.ToLower = "1" Then
                WysiwygParsedCheckBox.Checked = True
            Else
                WysiwygParsedCheckBox.Checked = False
            End If
        Else
            ' List branch: _mIsList records that the panels now show detail pages rather than
            ' CUPage itself.
            _mIsList = True

            Dim lstDetailPages As List(Of Obj)
            ' From a content list, the details are CUPage's direct children in its language;
            ' otherwise they are the detail pages above the container.
            If _fromContentList Then
                lstDetailPages = Utility.GetDirectChildrenPages(CUPage.Id, True, CUPage.LanguageCode, True)
            Else
                lstDetailPages = Utility.GetParentDetailPages(intContainerId, True, CUPage.LanguageCode)
            End If

            ' The first panel is already visible, so a count of N reveals panels 2 through N,
            ' capped at 12. For example, three detail pages reveal panels 2 and 3. A list with no
            ' items leaves only the first panel, with its controls unfilled by this branch.
            If lstDetailPages.Count > 0 Then
                If lstDetailPages.Count > 1 Then
                    PagePropertiesPanel2.Visible = True
                End If
                If lstDetailPages.Count > 2 Then
                    PagePropertiesPanel3.Visible = True
                End If
                If lstDetailPages.Count > 3 Then
                    PagePropertiesPanel4.Visible = True
                End If
                If lstDetailPages.Count > 4 Then
                    PagePropertiesPanel5.Visible = True
                End If
                If lstDetailPages.Count > 5 Then
                    PagePropertiesPanel6.Visible = True
                End If
                If lstDetailPages.Count > 6 Then
                    PagePropertiesPanel7.Visible = True
                End If
                If lstDetailPages.Count > 7 Then
                    PagePropertiesPanel8.Visible = True
                End If
                If lstDetailPages.Count > 8 Then
                    PagePropertiesPanel9.Visible = True
                End If
                If lstDetailPages.Count > 9 Then
                    PagePropertiesPanel10.Visible = True
                End If
                If lstDetailPages.Count > 10 Then
                    PagePropertiesPanel11.Visible = True
                End If
                If lstDetailPages.Count > 11 Then
                    PagePropertiesPanel12.Visible = True
                End If

                ' Each detail page is switched to CUPage's language before it is read, so captions
                ' and properties come out in the editor's language. Items past the twelfth have no
                ' matching branch and are not shown.
                For i As Integer = 0 To lstDetailPages.Count - 1
                    Dim objParentDetailPage As Obj = lstDetailPages.Item(i)
                    objParentDetailPage.LanguageCode = CUPage.LanguageCode

                    ' The first detail page fills the primary controls. Outside the content-list
                    ' case, its filename may then be replaced by one built from the container.
                    If i = 0 Then
                        currentPageStatus1 = CStr(objParentDetailPage.Status_Obj)
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite, PagePositionBox, WysiwygParsedCheckBox, FilenameBox, PageCaptionBox, propertiesTitle, UrlRewriteBox, NavigableCheckBox, PageStatusDropDown, PageStatusDropDown1)

                        If Not _fromContentList Then
                            ' This query reads the first Value from the view for the container's
                            ' parent row with Obj_Class_Id 3 and Obj_Prop_Field_Id 20.
                            ' intContainerId is an Integer, so the concatenation inserts only
                            ' digits.
                            Dim strSqlText As String = " SELECT TOP 1 [Value] FROM [udvw_GetParentObjectIdByChildObjectIdObjectClassId]" _
                                & " WHERE [Child_Obj_Id] = " & intContainerId & " AND [Obj_Class_Id] = 3 AND [Obj_Prop_Field_Id] = 20"

                            Dim oResult As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, strSqlText)

                            Dim Getfilename_F As String
                            ' When the query returns no row, oResult is Nothing and the value
                            ' becomes "", which skips the filename override below.
                            If Not oResult Is Nothing Then
                                Getfilename_F = CStr(oResult)
                            Else
                                Getfilename_F = ""
                            End If

                            Dim Getfilename_C As String
                            ' The override happens only when the parent value equals the detail
                            ' page's Filename and also equals the master filename returned by the
                            ' stored procedure. All three must agree before FilenameBox is
                            ' rewritten.
                            If Getfilename_F <> "" And Getfilename_F = objParentDetailPage.Properties("Filename").Value Then
                                strSqlText = " EXECUTE _udsp_GetMasterFilenameByContainerId " & intContainerId
                                oResult = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, strSqlText)
                                If Not oResult Is Nothing Then
                                    Getfilename_C = CStr(oResult)
                                Else
                                    Getfilename_C = ""
                                End If
                                If Getfilename_F.Equals(Getfilename_C) Then
                                    objContainer = New Container(intContainerId)
                                    ' This container is read with intLanguageID, not with
                                    ' CUPage.LanguageCode as used for the detail pages.
                                    objContainer.LanguageCode = intLanguageID
                                    ' The generated name is the container id, then the title with
                                    ' spaces turned into underscores and passed through
                                    ' ReplaceCharacter, then ".html". For example, container 40
                                    ' titled Spring news gives 40Spring_news.html, if
                                    ' ReplaceCharacter leaves it unchanged. An empty result keeps
                                    ' the existing filename.
                                    Dim PageCaption_C As String = objContainer.Fields("Titel").Value.Replace(" ", "_")
                                    PageCaption_C = Utility.ReplaceCharacter(PageCaption_C)
                                    If Not PageCaption_C.Equals("") Then
                                        FilenameBox.Text = intContainerId & PageCaption_C & ".html"
                                    End If
                                End If
                            End If
                        End If

                    ElseIf i = 1 Then
                        ' Index i fills the controls suffixed i+1. The second status dropdown uses
                        ' the suffix "1" followed by i+1, so i=1 passes PageStatusDropDown12 and
                        ' i=9 passes PageStatusDropDown110.
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite2, PagePositionBox2, WysiwygParsedCheckBox2, FilenameBox2, PageCaptionBox2, propertiesTitle2, UrlRewriteBox2, NavigableCheckBox2, PageStatusDropDown2, PageStatusDropDown12)

                    ElseIf i = 2 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite3, PagePositionBox3, WysiwygParsedCheckBox3, FilenameBox3, PageCaptionBox3, propertiesTitle3, UrlRewriteBox3, NavigableCheckBox3, PageStatusDropDown3, PageStatusDropDown13)

                    ElseIf i = 3 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite4, PagePositionBox4, WysiwygParsedCheckBox4, FilenameBox4, PageCaptionBox4, propertiesTitle4, UrlRewriteBox4, NavigableCheckBox4, PageStatusDropDown4, PageStatusDropDown14)

                    ElseIf i = 4 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite5, PagePositionBox5, WysiwygParsedCheckBox5, FilenameBox5, PageCaptionBox5, propertiesTitle5, UrlRewriteBox5, NavigableCheckBox5, PageStatusDropDown5, PageStatusDropDown15)

                    ElseIf i = 5 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite6, PagePositionBox6, WysiwygParsedCheckBox6, FilenameBox6, PageCaptionBox6, propertiesTitle6, UrlRewriteBox6, NavigableCheckBox6, PageStatusDropDown6, PageStatusDropDown16)

                    ElseIf i = 6 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite7, PagePositionBox7, WysiwygParsedCheckBox7, FilenameBox7, PageCaptionBox7, propertiesTitle7, UrlRewriteBox7, NavigableCheckBox7, PageStatusDropDown7, PageStatusDropDown17)

                    ElseIf i = 7 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite8, PagePositionBox8, WysiwygParsedCheckBox8, FilenameBox8, PageCaptionBox8, propertiesTitle8, UrlRewriteBox8, NavigableCheckBox8, PageStatusDropDown8, PageStatusDropDown18)

                    ElseIf i = 8 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite9, PagePositionBox9, WysiwygParsedCheckBox9, FilenameBox9, PageCaptionBox9, propertiesTitle9, UrlRewriteBox9, NavigableCheckBox9, PageStatusDropDown9, PageStatusDropDown19)

                    ElseIf i = 9 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite10, PagePositionBox10, WysiwygParsedCheckBox10, FilenameBox10, PageCaptionBox10, propertiesTitle10, UrlRewriteBox10, NavigableCheckBox10, PageStatusDropDown10, PageStatusDropDown110)

                    ElseIf i = 10 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite11, PagePositionBox11, WysiwygParsedCheckBox11, FilenameBox11, PageCaptionBox11, propertiesTitle11, UrlRewriteBox11, NavigableCheckBox11, PageStatusDropDown11, PageStatusDropDown111)

                    ElseIf i = 11 Then
                        SetDetailPagePropertiesToControl(objParentDetailPage, liUrlRewrite12, PagePositionBox12, WysiwygParsedCheckBox12, FilenameBox12, PageCaptionBox12, propertiesTitle12, UrlRewriteBox12, NavigableCheckBox12, PageStatusDropDown12, PageStatusDropDown112)

                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the newsletter panel and prefills its caption box from CUPage.Caption; nothing is
    ''' saved here.
    ''' </summary>
    Sub btnNewsletterProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        NewsletterPropertiesPanel.Visible = True
       
        NewsletterCaptionBox.Text = CUPage.Caption

    End Sub

    ''' <summary>
    ''' Copies one detail page's properties into one panel's control set, given as parameters so
    ''' that all twelve panels can share the same code. The position box and the WYSIWYG box are
    ''' disabled, and the position shown comes from PageRelation rather than from the detail page,
    ''' so every panel shows the same position.
    ''' </summary>
    Private Sub SetDetailPagePropertiesToControl(ByVal parentDetailPage As Obj, ByVal liUrlRewriteControl As HtmlGenericControl, ByVal pagePositionBoxControl As TextBox, ByVal wysiwygParsedCheckBoxControl As CheckBox, ByVal filenameBoxControl As TextBox, ByVal pageCaptionBoxControl As TextBox, ByVal propertiesTitleControl As HtmlGenericControl, ByVal urlRewriteBoxControl As TextBox, ByVal navigableCheckBoxControl As CheckBox, ByVal pageStatusDropDownControl As DropDownList, ByVal pageStatusDropDown1Control As DropDownList)

        pagePositionBoxControl.Enabled = False
        wysiwygParsedCheckBoxControl.Enabled = False


        pagePositionBoxControl.Text = CStr(PageRelation.Position)
        filenameBoxControl.Text = parentDetailPage.Properties("Filename").Value
        pageCaptionBoxControl.Text = parentDetailPage.Caption

        'get LANGUAGE 
        Dim languageName As String = parentDetailPage.Web.Caption

        ' The language name defaults to the caption of the page's own web. It is replaced only
        ' when PublishWebObject parses to a positive id that differs from that web's id; in that
        ' case the other web is loaded in CUPage's language and its caption is used. A non-numeric
        ' value or zero keeps the default.
        Dim objWeb As Obj
        Dim intLanguagesPubilshWebId As Integer = 0
        If Int32.TryParse(parentDetailPage.Properties("PublishWebObject").Value, intLanguagesPubilshWebId) Then
            If intLanguagesPubilshWebId > 0 AndAlso intLanguagesPubilshWebId <> parentDetailPage.Web.Id Then
                objWeb = New Obj(intLanguagesPubilshWebId)
                objWeb.LanguageCode = CUPage.LanguageCode
                languageName = objWeb.Caption
            End If
        End If
        ' The resulting title is the panel label, three spaces, the page caption, " - ", and the
        ' language name.
        propertiesTitleControl.InnerText = CULabelling.getString("PagePropertiesLabel") & "   " & parentDetailPage.Caption & " - " & languageName

        ' AllowUrlRewrite is evaluated again for each panel, and the rewrite box is filled only
        ' when rewriting is allowed.
        Dim allowRewrite As Boolean = AllowUrlRewrite()
        If allowRewrite Then
            liUrlRewriteControl.Visible = True
            urlRewriteBoxControl.Text = parentDetailPage.Properties("UrlRewrite").Value
        Else
            liUrlRewriteControl.Visible = False
        End If

        ' Same rule as the single-page branch: only "false", in any letter case, unchecks the box.
        If parentDetailPage.Properties("Navigable").Value.ToLower = "false" Then
            navigableCheckBoxControl.Checked = False
        Else
            navigableCheckBoxControl.Checked = True
        End If

        ' The status is taken from the detail page's own relation to its parent, not from
        ' PageRelation. Item texts are relabelled in the same way as in the single-page branch.
        Dim parentRelation As Relation = parentDetailPage.GetRelationTo(parentDetailPage.ParentId)
        Dim ddl As DropDownList = pageStatusDropDownControl
        ddl.ClearSelection()
        For i As Integer = 0 To ddl.Items.Count - 1
            If CDbl(ddl.Items(i).Value) = parentRelation.Status Then
                ddl.Items(i).Selected = True
            End If
            ddl.Items(i).Text = CULabelling.getString("Status" & ddl.Items(i).Value)
        Next
        Dim ddl1 As DropDownList = pageStatusDropDown1Control
        ddl1.ClearSelection()
        For i As Integer = 0 To ddl1.Items.Count - 1
            ' Unlike the single-page branch, this match is numeric through CDbl, so "01" would
            ' match a status of 1 here.
            If CDbl(ddl1.Items(i).Value) = parentDetailPage.Status_Obj Then
                ddl1.Items(i).Selected = True
            End If
            ddl1.Items(i).Text = CULabelling.getString("PageStatus" & ddl1.Items(i).Value)
        Next

    End Sub

    ''' <summary>
    ''' Publishes the part's language settings, then registers a startup script that reloads the
    ''' window named directory in the parent frame. The script runs when the response loads in the
    ''' browser, so it only works when this page is hosted in a frame whose parent exposes
    ''' directory.
    ''' </summary>
    Sub btnSavePartProperies_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LanguagesPublishPart()

        ClientScript.RegisterClientScriptBlock(Me.GetType(), "myscript", "parent.directory.location.reload();", True)
       
    End Sub

End Class
