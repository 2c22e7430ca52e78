Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.CUAccessRightEnum
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.ContentUpdate.UI.Provider
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class PageEditor
    Inherits System.Web.UI.Page

#Region "           Page"

    ''' <summary>
    ''' Handles saving the page properties dialog. When the page is stored as a directory
    ''' (PageAsFileDirectory "1" or "2"), the directory is renamed first. A failed rename reopens
    ''' the dialog with the error and returns before anything else is written. After that, either
    ''' this page's own fields or each detail page's row of controls are written back. A URL rewrite
    ''' clash shows pnlExistedUrlRewrite and returns early. Otherwise the handler ends by handling a
    ''' filename change, publishing the languages and reloading the frames.
    ''' </summary>
    Sub btnSavePageProperies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim path As String
        path = CUPage.Properties("PageAsFileDirectory").Value

        'bei Rename Directory
        If path = "1" Or path = "2" Then
            ' errCode starts at None and is passed to ChangePageDirectoryName; its value
            ' afterwards is what the user sees when the rename fails.
            Dim errCode As PublicFileOperationCODE
            errCode = PublicFileOperationCODE.None

            ' Keeps the typed name so that it can be put back into the box after
            ' btnPageProperties_Click has redisplayed the dialog.
            Dim tmp As String
            tmp = DirectoryNameBox.Text

            ' On failure nothing below runs: no caption, filename, status or rewrite change is
            ' applied to the page.
            If UtilDirectory.ChangePageDirectoryName(CUPage, DirectoryNameBox.Text, errCode) = False Then
                btnPageProperties_Click(sender, e)
                DirectoryNameBox.Text = tmp

                RenameErrorMessage.Visible = True

                ' The enum member name itself is shown as the message text.
                RenameErrorMessage.Text = errCode.ToString()
                Return
            End If
        End If

        'Old file name
        Dim sOldFileName As String = CUPage.Properties("Filename").Value

        ' A plain page edits its own properties from the single set of controls. A list page, or a
        ' page opened from the content list, instead edits the detail pages under it through the
        ' numbered control sets in the Else branch.
        If (Not _mIsList AndAlso Not _fromContentList) Then
            CUPage.Caption = PageCaptionBox.Text
            CUPage.Properties("Filename").Value = FilenameBox.Text

            ' Save one Page GeneralProperties
            PageRelation.Position = CType(PagePositionBox.Text, Integer)
            PageRelation.Status = CType(PageStatusDropDown.SelectedValue, RelationStatus)

            ' The object status is written only when the user has the ObjectStatus right and the
            ' selection differs from the stored value.
            If CurrentUser.ObjectStatus AndAlso CUPage.Status_Obj <> PageStatusDropDown1.SelectedValue Then
                CUPage.Status_Obj = CInt(PageStatusDropDown1.SelectedValue)
            End If

            ' WysiwygParsed is stored as "1" when checked and as an empty string otherwise.
            If WysiwygParsedCheckBox.Checked Then
                CUPage.Properties("WysiwygParsed").Value = "1"
            Else
                CUPage.Properties("WysiwygParsed").Value = ""
            End If

            ' The same path is passed as both the old and the new path, because only the filename
            ' can change in this dialog.
            Dim pagePath As String = CUPage.Properties("Path").Value

            '       Change the state of matching published objects to "To Delete" state 
            UtilCommon.ChangePublishedPagesToDeleteStatus(CUPage.Id, CUPage.ClassId,
                                                          sOldFileName, pagePath, FilenameBox.Text, pagePath)

            ' Navigable is stored inverted: an empty value means navigable and "false" means
            ' hidden from navigation.
            If NavigableCheckBox.Checked Then
                CUPage.Properties("Navigable").Value = ""
            Else
                CUPage.Properties("Navigable").Value = "false"
            End If

            ' Blog pages get their rewrite from SaveBlogUrlRewrite without the per-language loop.
            ' Other pages are handled only when rewriting is allowed for the page's web.
            If CUPage.ClassId = CUClass.BlogPage Then
                ' save blog post UrlRewrite
                UrlRewriteUtils.SaveBlogUrlRewrite(CUPage)
            Else
                If Me.AllowUrlRewrite() Then
                    Dim langCode As Integer = CUPage.LanguageCode
                    Dim langArr As Renmenex.ContentUpdate.Languages = CUPage.Languages
                    Dim inputUrlRewrite = UrlRewriteBox.Text.Trim()
                    ' A separate Obj for the same id is used so that its LanguageCode can be
                    ' switched for each language without touching CUPage.
                    Dim p As New Obj(CUPage.Id)
                    For Each l As Language In langArr
                        p.LanguageCode = l.Id

                        Dim urlRewrite = ""
                        ' Only the language being edited takes the typed value. Every other
                        ' language resubmits its stored UrlRewrite, so it is rebuilt and checked
                        ' again. Example: editing language 1 of a page that also exists in
                        ' language 2 uses the box text for 1 and the stored value for 2.
                        If l.Id <> langCode Then
                            urlRewrite = p.Properties("UrlRewrite").Value
                        Else
                            urlRewrite = inputUrlRewrite
                        End If

                        ' The caption of the current language is passed to MakeUrlRewrite together
                        ' with the raw rewrite text.
                        Dim caption = p.Properties("Caption").Value.Trim()
                        Dim webId = UtilCommon.GetWebIdOrPublishWebObjectId(p, p.Web.Id)

                        ' An empty value skips both the building step and the duplicate check, so
                        ' clearing the box clears the rewrite for that language.
                        If Not String.IsNullOrEmpty(urlRewrite) Then
                            urlRewrite = UrlRewriteUtils.MakeUrlRewrite(p, urlRewrite, caption)

                            ' MakeUrlRewrite can itself return an empty string, and then no
                            ' duplicate check is made.
                            If Not String.IsNullOrEmpty(urlRewrite) Then
                                Dim isUrlRewriteExists As Boolean = UrlRewriteUtils.CheckUrlRewriteExisted(p.Id, webId, urlRewrite)
                                ' A clash in any language ends the whole handler at this point.
                                ' Languages already handled earlier in the loop keep their updated
                                ' rewrite. LanguagesPublish and the reload script are not reached.
                                If isUrlRewriteExists Then
                                    pnlExistedUrlRewrite.Visible = True
                                    Return
                                End If
                            End If
                        End If

                        ' needSavePageLivePath records whether UpdateUrlRewrite already stored the
                        ' live path. Only when it did not is the physical forwarding checked
                        ' separately below.
                        Dim needSavePageLivePath As Boolean = False
                        Dim livePath = UrlRewriteUtils.MakeUrlRewritePageLivePath(p)

                        ' The property and the rewrite record are written only when the value
                        ' changed, tagged with the current contact.
                        If p.Properties("UrlRewrite").Value <> urlRewrite Then
                            p.Properties("UrlRewrite").Value = urlRewrite
                            Dim dto = UrlRewriteUtils.AssignUrlRewriteDto(
                                p.Id, p.LanguageCode, p.ObjName, urlRewrite, livePath, Identity.ContactId)
                            UrlRewriteUtils.UpdateUrlRewrite(dto)
                            needSavePageLivePath = True
                        End If
                        If (Not needSavePageLivePath) Then
                            UrlRewriteUtils.CheckAndSavePhysicalForwarding(p.Id, webId, livePath, p.LanguageCode)
                        End If
                    Next
                End If
            End If
        Else
            ' Save the Detail Pages General properties
            Dim placeHolder As Integer

            ' The placeholder is read from the last segment of the cleaned path only outside the
            ' content list. CInt throws if that segment is not numeric.
            If (Not _fromContentList) Then
                ' get current page place holder
                Dim _path As String() = Utility.CleanupPath(strPath)
                placeHolder = CInt(_path(_path.Length - 1))
            End If

            Dim details As List(Of Obj)

            ' From the content list, the detail pages are this page's direct children. Otherwise
            ' they are the detail pages under the placeholder.
            If (_fromContentList) Then
                details = Utility.GetDirectChildrenPages(CUPage.Id, True, CUPage.LanguageCode, True)
            Else
                details = Utility.GetParentDetailPages(placeHolder, True, CUPage.LanguageCode)
            End If
            ' Detail pages are matched to control sets 1 to 12 by their index. A thirteenth or
            ' later entry matches no branch, so ret stays False and the handler returns at that
            ' point.
            For i = 0 To details.Count - 1
                Dim detail As Obj = details(i)
                ' Each detail page is switched to the dialog's language before the controls are
                ' written into it.
                detail.LanguageCode = CUPage.LanguageCode
                Dim ret = False
                If (i = 0) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox, PageCaptionBox,
                                                           PageStatusDropDown, PageStatusDropDown1,
                                                           NavigableCheckBox, UrlRewriteBox)

                ElseIf (i = 1) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox2, PageCaptionBox2,
                                                           PageStatusDropDown2, PageStatusDropDown12,
                                                           NavigableCheckBox2, UrlRewriteBox2)
                ElseIf (i = 2) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox3, PageCaptionBox3,
                                                           PageStatusDropDown3, PageStatusDropDown13,
                                                           NavigableCheckBox3, UrlRewriteBox3)
                ElseIf (i = 3) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox4, PageCaptionBox4,
                                                           PageStatusDropDown4, PageStatusDropDown14,
                                                           NavigableCheckBox4, UrlRewriteBox4)
                ElseIf (i = 4) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox5, PageCaptionBox5,
                                                           PageStatusDropDown5, PageStatusDropDown15,
                                                           NavigableCheckBox5, UrlRewriteBox5)
                ElseIf (i = 5) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox6, PageCaptionBox6,
                                                           PageStatusDropDown6, PageStatusDropDown16,
                                                           NavigableCheckBox6, UrlRewriteBox6)
                ElseIf (i = 6) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox7, PageCaptionBox7,
                                                           PageStatusDropDown7, PageStatusDropDown17,
                                                           NavigableCheckBox7, UrlRewriteBox7)
                ElseIf (i = 7) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox8, PageCaptionBox8,
                                                           PageStatusDropDown8, PageStatusDropDown18,
                                                           NavigableCheckBox8, UrlRewriteBox8)
                ElseIf (i = 8) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox9, PageCaptionBox9,
                                                           PageStatusDropDown9, PageStatusDropDown19,
                                                           NavigableCheckBox9, UrlRewriteBox9)
                ElseIf (i = 9) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox10, PageCaptionBox10,
                                                           PageStatusDropDown10, PageStatusDropDown110,
                                                           NavigableCheckBox10, UrlRewriteBox10)
                ElseIf (i = 10) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox11, PageCaptionBox11,
                                                           PageStatusDropDown11, PageStatusDropDown111,
                                                           NavigableCheckBox11, UrlRewriteBox11)
                ElseIf (i = 11) Then
                    ret = SetControlToDetailPageProperties(detail, FilenameBox12, PageCaptionBox12,
                                                           PageStatusDropDown12, PageStatusDropDown112,
                                                           NavigableCheckBox12, UrlRewriteBox12)

                End If
                ' False comes from a URL rewrite clash (or from an index with no control set). It
                ' ends the handler before the filename handling, LanguagesPublish and the reload.
                If (Not ret) Then
                    Return
                End If
            Next

        End If

        '       Change the state of published list pages to "To Modify" state 
        If (Not sOldFileName.Equals(FilenameBox.Text.Trim(), StringComparison.OrdinalIgnoreCase)) Then
            ' Runs only when the trimmed box text differs from the old filename ignoring case. For
            ' example, "News.aspx" changed to "news.aspx" makes no call.
            ContentPropertiesUtility.SavePublishListPageFilePath(0, CUPage.Id, CUPage.LanguageCode, 0)
        End If
        ' Publishing runs after all property and rewrite changes have been applied.
        LanguagesPublish()

        ' Reloads the directory frame and then this page so that both show the saved values.
        ClientScript.RegisterClientScriptBlock(Me.GetType(), "myscript", "parent.directory.location.reload();location.href = location.href", True)

    End Sub

    ''' <summary>
    ''' Writes the newsletter caption, unless the property is locked through BlockEditing.
    ''' </summary>
    Sub btnSaveNewsletterProperies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CUPage.Properties("Caption").BlockEditing Then
            CUPage.Properties("Caption").Value = NewsletterCaptionBox.Text
        End If

        ClientScript.RegisterClientScriptBlock(Me.GetType(), "myscript", "parent.directory.location.reload();location.href = location.href", True)
    End Sub

    ''' <summary>
    ''' Writes one row of dialog controls into a detail page, mirroring the single-page branch:
    ''' filename, caption unless BlockEditing, the status of the relation to its parent, the object
    ''' status, Navigable, and the per-language URL rewrite. Returns False only after a rewrite
    ''' clash has shown pnlExistedUrlRewrite; the caller then stops.
    ''' </summary>
    Private Function SetControlToDetailPageProperties(
        ByVal parentDetailPage As Obj,
        ByVal filenameBoxControl As TextBox,
        ByVal pageCaptionBoxControl As TextBox,
        ByVal pageStatusDropDownControl As DropDownList,
        ByVal pageStatusDropDown1Control As DropDownList,
        ByVal navigableCheckBoxControl As CheckBox,
        ByVal urlRewriteBoxControl As TextBox
        ) As Boolean

        ' The filename is always written, while the caption respects BlockEditing.
        parentDetailPage.Properties("Filename").Value = filenameBoxControl.Text
        If Not parentDetailPage.Properties("Caption").BlockEditing Then
            parentDetailPage.Properties("Caption").Value = pageCaptionBoxControl.Text
        End If
        ' The status is set on the relation to the detail page's own parent, found through
        ' ParentId.
        Dim rel As Relation = parentDetailPage.GetRelationTo(parentDetailPage.ParentId)
        rel.Status = CType(pageStatusDropDownControl.SelectedValue, RelationStatus)

        If CurrentUser.ObjectStatus AndAlso parentDetailPage.Status_Obj <> pageStatusDropDown1Control.SelectedValue Then
            parentDetailPage.Status_Obj = CInt(pageStatusDropDown1Control.SelectedValue)
        End If

        If (navigableCheckBoxControl.Checked) Then
            parentDetailPage.Properties("Navigable").Value = ""
        Else
            parentDetailPage.Properties("Navigable").Value = "false"
        End If

        ' The permission check uses CUPage's web, not the detail page's web, although the lookups
        ' below use the detail page's web.
        If Me.AllowUrlRewrite() Then
            Dim detailLangCode As Integer = parentDetailPage.LanguageCode
            Dim langArr As Renmenex.ContentUpdate.Languages = parentDetailPage.Languages
            Dim inputUrlRewrite = urlRewriteBoxControl.Text.Trim()
            For Each l As Language In langArr
                ' The detail page itself switches language here. After the loop it holds the code
                ' of the last language in langArr, not detailLangCode.
                parentDetailPage.LanguageCode = l.Id

                Dim urlRewrite = ""
                ' As for a plain page, only the edited language takes the typed text, and the
                ' others resubmit their stored value.
                If l.Id <> detailLangCode Then
                    urlRewrite = parentDetailPage.Properties("UrlRewrite").Value
                Else
                    urlRewrite = inputUrlRewrite
                End If

                Dim caption = parentDetailPage.Properties("Caption").Value.Trim()
                Dim webId = UtilCommon.GetWebIdOrPublishWebObjectId(parentDetailPage, parentDetailPage.Web.Id)

                If Not String.IsNullOrEmpty(urlRewrite) Then
                    urlRewrite = UrlRewriteUtils.MakeUrlRewrite(parentDetailPage, urlRewrite, caption)

                    If Not String.IsNullOrEmpty(urlRewrite) Then
                        Dim isUrlRewriteExists As Boolean = UrlRewriteUtils.CheckUrlRewriteExisted(parentDetailPage.Id,
                                                                                                   webId, urlRewrite)
                        If isUrlRewriteExists Then
                            pnlExistedUrlRewrite.Visible = True
                            ' Languages updated earlier in this loop keep their new rewrite. The
                            ' caller stops at this detail page.
                            Return False
                        End If
                    End If
                End If

                Dim needSavePageLivePath As Boolean = False
                Dim livePath = UrlRewriteUtils.MakeUrlRewritePageLivePath(parentDetailPage)
                ' An unchanged value writes nothing and falls through to the physical forwarding
                ' check.
                If parentDetailPage.Properties("UrlRewrite").Value <> urlRewrite Then
                    parentDetailPage.Properties("UrlRewrite").Value = urlRewrite
                    Dim dto = UrlRewriteUtils.AssignUrlRewriteDto(
                        parentDetailPage.Id, parentDetailPage.LanguageCode, parentDetailPage.ObjName, urlRewrite,
                        livePath, Identity.ContactId)
                    UrlRewriteUtils.UpdateUrlRewrite(dto)
                    needSavePageLivePath = True
                End If
                If (Not needSavePageLivePath) Then
                    UrlRewriteUtils.CheckAndSavePhysicalForwarding(parentDetailPage.Id, webId,
                                                                   livePath, parentDetailPage.LanguageCode)
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Closes the duplicate rewrite message. Nothing that was skipped by the early return is
    ''' retried.
    ''' </summary>
    Sub btnCloseUrlRewriteMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pnlExistedUrlRewrite.Visible = False
    End Sub

    ''' <summary>
    ''' Shows the delete confirmation in place of the properties panel. The actual deletion happens
    ''' in btnReallyDeletePage_Click.
    ''' </summary>
    Sub btnDeletePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PageDeletePanel.Visible = True
        PagePropertiesPanel.Visible = False
    End Sub

    Sub btnCloseDeleteDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PageDeletePanel.Visible = False
        pnlNewsletterDeleteResult.Visible = False
    End Sub

    ''' <summary>
    ''' Returns WebId when it is positive. Otherwise it returns the id of Webs.Item(1), the first
    ''' entry. If the page has no Webs either, the non-positive WebId is returned unchanged.
    ''' </summary>
    Function GetWebId(pPage As Page) As Integer
        Dim wId As Integer = pPage.WebId
        If wId <= 0 AndAlso pPage.Webs IsNot Nothing AndAlso pPage.Webs.Count > 0 Then
            ' take the first "Webs" field if "WebId" field is empty
            wId = pPage.Webs.Item(1).Id
        End If
        Return wId
    End Function

    Function AllowUrlRewrite() As Boolean
        ' The web is always taken from CUPage, so the overload without an argument answers for the
        ' currently open page.
        Dim webId As Integer = UtilCommon.GetWebIdOrPublishWebObjectId(CUPage, Me.GetWebId(CUPage))
        Return (AllowUrlRewrite(webId))
    End Function

    Function AllowUrlRewrite(webId As Integer) As Boolean
        Return UrlRewriteUtils.CheckAllowUrlRewrite(webId)
    End Function

    ''' <summary>
    ''' Accepts a redirect target only if it resolves, relative to the current request, to http or
    ''' https on the same host. Example: "/Start.aspx?reload=2" gives True, and a value starting
    ''' with "//" gives False.
    ''' </summary>
    Private Function IsLocalRedirectUrl(ByVal url As String) As Boolean
        ' Empty input and input with any control character are refused before parsing.
        If String.IsNullOrEmpty(url) Then Return False
        For Each c As Char In url
            If Char.IsControl(c) Then Return False
        Next
        ' Forms starting with "//", "/\" or "\" can resolve to another host in browsers, so they
        ' are refused before Uri parsing.
        If url.StartsWith("//") OrElse url.StartsWith("/\") OrElse url.StartsWith("\") Then Return False
        Dim target As Uri = Nothing
        ' Uri.TryCreate resolves a relative value against Request.Url, while an absolute value
        ' keeps its own host for the comparison below.
        If Not Uri.TryCreate(Request.Url, url, target) Then Return False
        Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) AndAlso
            String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Collects the pages to delete and the resource files belonging to them. Each page is then
    ''' deleted according to the user's DeletePage setting. Only if something was deleted are the
    ''' resource files removed and the browser redirected.
    ''' </summary>
    Sub btnReallyDeletePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stays False when DeletePage is 0 or outside 1 to 3. In that case the loop deletes
        ' nothing, and nothing after it runs, including the redirect.
        Dim isDeleted As Object = False

        Dim currentContentId = CUPage.Id
        ' Whether the content is active is read before any deletion, because it decides the
        ' workflow step and the redirect later.
        Dim contentIsActive As Boolean = UtilCommon.IsActiveContentProperty(CUPage)

        Dim deleteResources As DeleteResourceDto

        'If Delete from Contentlist 
        Dim contentList As New List(Of Obj)
        ' From the content list, the direct children are deleted together with the page itself.
        ' Their ids are added to the resource list so their files are removed too.
        If _fromContentList Then
            contentList = Utility.GetDirectChildrenPages(CUPage.Id, True, CUPage.LanguageCode, True)
            deleteResources = UtilCommon.GetDeleteResourceFiles(CUPage)
            For Each m As Obj In contentList
                ' The Contains check keeps each id only once in PageIds.
                If Not deleteResources.PageIds.Contains(m.Id) Then
                    deleteResources.PageIds.Add(m.Id)
                End If
            Next

            ' CUPage is added to the deletion list only when its id is not already in the resource
            ' list's PageIds.
            If Not deleteResources.PageIds.Contains(CUPage.Id) Then
                contentList.Add(New Obj(CUPage.Id))
            End If
        Else
            ' Outside the content list, the last path segment is the placeholder whose detail
            ' pages are deleted.
            Dim _path As String() = Utility.CleanupPath(strPath)
            Dim pagePlaceHolder As Object = CInt(_path(_path.Length - 1))

            contentList = Utility.GetParentDetailPages(pagePlaceHolder)
            ' When the placeholder has detail pages, resources are collected from the placeholder
            ' object and that object is deleted directly. Otherwise only CUPage is deleted.
            If contentList.Count > 0 Then
                Dim par = New Obj(CInt(pagePlaceHolder))
                deleteResources = UtilCommon.GetDeleteResourceFiles(par)
                par.Delete()
            Else
                deleteResources = UtilCommon.GetDeleteResourceFiles(CUPage)
                contentList.Add(New Obj(CUPage.Id))
            End If
        End If


        For Each contentObj As Obj In contentList
            Dim pageObj = New Page(contentObj.Id)

            ' The permission check uses CUPage's web, while the rewrite is deleted under each
            ' page's own web.
            If Me.AllowUrlRewrite() Then
                Dim webId = UtilCommon.GetWebIdOrPublishWebObjectId(pageObj, Me.GetWebId(pageObj))
                UrlRewriteUtils.DeleteUrlRewrite(webId, pageObj.Id, Identity.ContactId)
            End If

            ' Settings 1 to 3 all remove the blog data and the children's shadow objects first.
            ' They differ only in the argument passed to DeleteDirectoryPage: none, True or False.
            ' Setting 0 deletes nothing.
            Select Case CurrentUser.DeletePage
                Case 0
                Case 1
                    BlogUtil.DeleteBlogPage(pageObj)
                    ObjAdmin.DeleteShadowObjectsForChildren(pageObj.Id)
                    UtilDirectory.DeleteDirectoryPage(pageObj)
                    isDeleted = True
                Case 2
                    BlogUtil.DeleteBlogPage(pageObj)
                    ObjAdmin.DeleteShadowObjectsForChildren(pageObj.Id)
                    UtilDirectory.DeleteDirectoryPage(pageObj, True)
                    isDeleted = True
                Case 3
                    BlogUtil.DeleteBlogPage(pageObj)
                    ObjAdmin.DeleteShadowObjectsForChildren(pageObj.Id)
                    UtilDirectory.DeleteDirectoryPage(pageObj, False)
                    isDeleted = True
            End Select
        Next

        If isDeleted Then
            ' Resource files are removed once, after every page in the list has been handled.
            UtilCommon.DeleteResourceFiles(deleteResources, True)
            If contentIsActive Then
                ' For active content, the Publish workflow action runs on CUPage after its pages
                ' are gone.
                UtilCommon.ExecuteWorkflowActionForContentListPage(CUPage, "Publish")
                Dim backUrl = Request.QueryString("backUrl")
                ' backUrl is used only when its decoded form passes IsLocalRedirectUrl. Any other
                ' value falls back to Start.aspx.
                If Not String.IsNullOrEmpty(backUrl) AndAlso IsLocalRedirectUrl(HttpUtility.UrlDecode(backUrl)) Then
                    Response.Redirect(HttpUtility.UrlDecode(backUrl))
                Else
                    ' reload=2 with the parent id and language reopens the start page at the
                    ' parent.
                    Response.Redirect("Start.aspx?reload=2&obj_id=" & intParentID.ToString & "&Lang=" & intLanguageID)
                End If
            Else
                Response.Redirect("Start.aspx?reload=2&obj_id=" & intParentID.ToString & "&Lang=" & intLanguageID)
            End If
        End If
    End Sub

    Sub btnCancelPageProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PagePropertiesPanel.Visible = False
    End Sub

    Sub btnCancelNewsletterProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        NewsletterPropertiesPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Sends the user to selectPage.aspx with the page library, page, parent, web and language ids
    ''' taken from the current request state.
    ''' </summary>
    Sub btnAddSubPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim strURL As String

        strURL = "selectPage.aspx?"

        strURL = strURL & "TempFolder=" & CUPage.Properties("PageLibraryID").Value
        strURL = strURL & "&Page_id=" & CUPage.Id
        strURL = strURL & "&parent_id=" & intParentID
        strURL = strURL & "&WebID=" & intWebID
        strURL = strURL & "&Lang=" & intLanguageID

        Response.Redirect(strURL)
    End Sub

    Sub btnCancelAddColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clearing ObjectSetID means the next postback carries no selected object set.
        ObjectSetAddColumn.Visible = False
        ObjectSetID.Value = ""
    End Sub

    Sub btnCancelColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clearing ObjectsetColumn means the next postback carries no selected column.
        ObjectSetColumnEditor.Visible = False
        ObjectsetColumn.Value = ""
    End Sub

    ' INSTA-375: zeigt an ob das Objekt in einer Listrealtion zum aktuellen Page liegt, nein= die Inhalt können nicht eingetragen sein
    Function IsInList(ByVal _aContainerId As Integer) As Boolean
        Dim query As String = ""
        Dim result As Integer = 0

        ' Reads the class id of one row for the container. The function returns True only when
        ' that id equals 7.
        query = " SELECT TOP 1 [Obj_Class_Id]" &
                " FROM [udvw_GetParentObjectIdByChildObjectIdObjectClassId]" &
                " WHERE [Parent_Obj_Id] = @ContainerId"

        Dim containerIdParam As New SqlParameter("@ContainerId", SqlDbType.Int)
        containerIdParam.Value = _aContainerId

        ' When no row matches, the result converts to 0, so the function returns False.
        result = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, query, containerIdParam)
        If Not result.Equals(7) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds the selected placeholder. The "Path" query value is split at "-" and scanned from the
    ''' last part to the first, and the first id that IsPlaceHolder accepts wins. Example: for
    ''' "5-12-40", 40 is checked, then 12, then 5. Parts that are not numbers are checked as 0.
    ''' Without a Path, the default placeholder of page_id is used. Without either, the result is 0.
    ''' </summary>
    Function GetPlaceHolder() As Integer
        Dim placeHolder As Integer = 0
        Dim objPath As String = Request.QueryString("Path")
        Dim placeholderObj As New Obj()

        If Not String.IsNullOrEmpty(objPath) Then
            Dim pathArr As String() = Split(objPath, "-")
            If pathArr.Length > 0 Then
                For i As Integer = pathArr.Length - 1 To 0 Step -1
                    Dim tempPlaceHolder As Integer = 0
                    Integer.TryParse(pathArr(i), tempPlaceHolder)
                    If (placeholderObj.IsPlaceHolder(tempPlaceHolder)) Then
                        placeHolder = tempPlaceHolder
                        Exit For
                    End If
                Next
            End If
        Else
            Dim curPageId As String = Request.QueryString("page_id")
            If Not String.IsNullOrEmpty(curPageId) Then
                Dim pageId As Integer = 0
                Integer.TryParse(curPageId, pageId)
                placeHolder = placeholderObj.GetDefaultPlaceHolder(pageId)
            End If
        End If
        Return placeHolder
    End Function

    ''' <summary>
    ''' Reads the partadmin flag of the current contact. A missing row, a database null or any
    ''' exception all give False. The connection is closed in Finally in every case.
    ''' </summary>
    Private Function GetPartAdmin() As Boolean
        Dim r As Boolean = False
        'Get ID from current user
        Dim intUser As Integer = Identity.ContactId
        Dim con As New SqlConnection(Utility.ConnString)
        Dim com As New SqlCommand("select partadmin from CU_CONTACT WHERE contact_id=@contact_id", con)
        Dim paramContactId As New SqlParameter
        paramContactId.ParameterName = "@contact_id"
        paramContactId.Value = intUser
        com.Parameters.Add(paramContactId)
        Try
            con.Open()
            Dim ret As Object = com.ExecuteScalar
            If Not ret Is Convert.DBNull And Not ret Is Nothing Then
                r = CBool(ret)
            End If
        Catch ex As Exception
            r = False
        Finally
            If con.State = ConnectionState.Open Then con.Close()
            con = Nothing
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Sets up the add-part button. It is hidden unless the user is a part admin and the page has
    ''' PartManageable "1". It is disabled when no placeholder is selected. It is enabled only when
    ''' the placeholder appears in the page template's controls or has ContainerType "2".
    ''' </summary>
    Private Sub CheckAddPartPermission()
        Dim allowManage As Boolean = GetPartAdmin()
        If (allowManage) Then
            If CUPage.Properties("PartManageable").Value = "1" Then
                Dim selectedPlaceHoder As Integer = GetPlaceHolder()
                If selectedPlaceHoder <= 0 Then
                    btnAddPartControl.Enabled = False
                Else
                    Dim pageTemplateFile As String = CUPage.Properties("Template").Value
                    ' The Template property holds a virtual path, which is mapped to a disk path
                    ' for IsContainPlaceHolderControl.
                    pageTemplateFile = Server.MapPath(pageTemplateFile)
                    Dim isPlaceHolderInChildPages As Boolean = Utility.IsContainPlaceHolderControl(CUPage, selectedPlaceHoder, pageTemplateFile)
                    If (Not isPlaceHolderInChildPages) Then
                        Dim selectedPlaceHoderObj As New Obj(selectedPlaceHoder)
                        If selectedPlaceHoderObj.Properties("ContainerType").Value = "2" Then 'page
                            isPlaceHolderInChildPages = True
                        End If
                    End If
                    If isPlaceHolderInChildPages Then
                        btnAddPartControl.Enabled = True
                        ' The onclick passes the language, page, placeholder and web ids to
                        ' showAddPart in that order.
                        btnAddPartControl.Attributes.Add("onclick", String.Format("showAddPart('{0}', '{1}', '{2}', '{3}')", intLanguageID.ToString(), CUPage.Id, selectedPlaceHoder.ToString(), CUPage.WebId))
                    Else
                        btnAddPartControl.Enabled = False
                    End If
                End If
            Else
                btnAddPartControl.Visible = False
            End If
        Else
            btnAddPartControl.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Parses the "pager" query value. It holds entries separated by "|", each made of four parts
    ''' separated by "-": list id, page index, Base64-encoded sort field and sort direction. Entries
    ''' with any other number of parts are skipped, and ids that are not numbers stay 0. Url is set
    ''' even when no entry was parsed.
    ''' </summary>
    Private Function MakePagerParameters() As PagerParameterCollection

        Dim returnee As New PagerParameterCollection

        Dim pagerParamValue As String = Page.Request.QueryString("pager")
        If Not String.IsNullOrEmpty(pagerParamValue) Then
            Dim pagerArr As String() = pagerParamValue.Split("|"c)
            Dim pager As String()
            Dim pagerParam As PagerParameter
            For Each s As String In pagerArr
                pager = s.Split("-"c)
                If Not (pager Is Nothing) And pager.Length = 4 Then
                    pagerParam = New PagerParameter
                    Integer.TryParse(pager(0), pagerParam.CuListID)
                    Integer.TryParse(pager(1), pagerParam.PageIndex)
                    pagerParam.SortField = Utility.Base64Decode2(pager(2))
                    pagerParam.SortDirection = Utility.Base64Decode2(pager(3))
                    returnee.Add(pagerParam)
                End If
            Next
        End If
        returnee.Url = Page.Request.Url

        Return returnee
    End Function

    ''' <summary>
    ''' Copies the newsletter into the outbox of the parent. Nothing happens unless the newsletter
    ''' has a parent and GetOutbox returns a positive id. An empty name box reuses the old ObjName.
    ''' The caption gets the name as typed, while ObjName gets MakeName's form of it. The object
    ''' sets and selection definition are copied after the object, because they need copiedNl's id.
    ''' </summary>
    Protected Sub btnMakeCopyNewsletter_Click(ByVal sender As Object, ByVal e As EventArgs)
        If NewsletterObj IsNot Nothing AndAlso NewsletterObj.ParentID > 0 Then
            Dim outboxId As Integer = NewsletterObj.GetOutbox(intParentID)
            If (outboxId > 0) Then
                Dim newName As String = txtCopyNewsletterName.Text.Trim()
                Dim nlId = CUPage.Id
                Dim newNlObj As Obj = New Obj(outboxId)
                Dim oldNlObj = New Obj(nlId)

                ' newNlObj is the outbox, not the copy. It is what CopyObjectSet receives as its
                ' first argument.
                Dim copiedNl = oldNlObj.Copy(outboxId)
                If String.IsNullOrEmpty(newName) Then
                    newName = oldNlObj.ObjName
                End If
                copiedNl.ObjName = NewsletterObj.MakeName(newName)
                copiedNl.Properties("Caption").Value = newName

                NewsletterObj.AutoLoadObjectSet(copiedNl, oldNlObj.LanguageCode)
                NewsletterObj.CopyObjectSet(newNlObj, copiedNl)
                NewsletterObj.CopySelectionDefinition(oldNlObj.Id, copiedNl.Id)

                Me.ClientScript.RegisterClientScriptBlock(Me.Page.GetType(), "RefreshCopyNewsletterScript", "<script> parent.directory.document.location.href = parent.directory.document.location.href;</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the newsletter according to the user's DeleteNewsletter setting. With 1, the page
    ''' object is removed only when DeleteNewsletter returns 0. With 2, a non-zero result sets
    ''' Status_Obj to 0 instead, and the newsletter counts as deleted either way. Exceptions are
    ''' logged and count as not deleted, which shows pnlNewsletterDeleteResult.
    ''' </summary>
    Protected Sub btnDeleteNewsletter_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim isDeleted As Boolean
        ' The outbox id is captured before any deletion and is the target of the redirect.
        Dim outBoxId As Integer = If(NewsletterObj IsNot Nothing, NewsletterObj.ParentID, 0)
        If NewsletterObj IsNot Nothing AndAlso NewsletterObj.ParentID > 0 Then
            Select Case CurrentUser.DeleteNewsletter
                Case 0
                Case 1
                    Try
                        Dim result As Integer = Newsletter.DeleteNewsletter(CUPage.Id, 1)
                        If result = 0 Then
                            CUPage.Delete()
                            isDeleted = True
                        End If
                    Catch ex As Exception
                        DevLog.Write("Page.aspx.vb", "Cannot delete newsletter" & ex.Message)
                    End Try
                Case 2
                    Try
                        Dim result As Integer = Newsletter.DeleteNewsletter(CUPage.Id, 2)
                        If result = 0 Then
                            CUPage.Delete()
                        Else
                            CUPage.Status_Obj = 0
                        End If
                        isDeleted = True
                    Catch ex As Exception
                        DevLog.Write("Page.aspx.vb", "Cannot delete newsletter" & ex.Message)
                    End Try
            End Select
        End If
        If Not isDeleted Then
            pnlNewsletterDeleteResult.Visible = True
        Else
            Response.Redirect("Start.aspx?reload=2&obj_id=" & outBoxId.ToString & "&Lang=" & intLanguageID)
        End If
    End Sub

#End Region

#Region "           IndividualContent"

    ''' <summary>
    ''' Uses the entry id set by MaskContainer1 during this request when it is positive. Otherwise
    ''' it uses the last segment of the cleaned path. EntryID_Inserted is reset in PreRender, so it
    ''' applies only within the postback that inserted the entry.
    ''' </summary>
    Private Function GetCurrentEntryID() As Integer
        Dim entryId As Integer = 0
        If MaskContainer1.EntryID_Inserted > 0 Then
            entryId = MaskContainer1.EntryID_Inserted
        Else
            Dim path As String() = Utility.CleanupPath(strPath)
            entryId = CInt(path(path.Length - 1))
        End If
        Return entryId
    End Function

    ''' <summary>
    ''' True only when the current entry has a parent and that parent is a list.
    ''' </summary>
    Private Function IsEntryPage() As Boolean
        Dim r As Boolean = False
        Dim entryId As Integer = GetCurrentEntryID()
        Dim entryObj As New Obj(entryId)
        If entryObj.Parent IsNot Nothing AndAlso entryObj.Parent.IsList() Then
            r = True
        End If
        Return r
    End Function

    ''' <summary>
    ''' Shows the individual-content button only when the IndividualContent property is neither
    ''' empty nor "0" and the NLIndivContent setting is "1". This method never hides the button.
    ''' </summary>
    Private Sub CheckIndividualContent(ByVal cont As Obj)
        If cont IsNot Nothing Then
            Dim value As String = cont.Properties("IndividualContent").Value.Trim
            Dim nlIndivContent As String = Utility.GetSettingValue("NLIndivContent")
            If value <> "" AndAlso value <> "0" AndAlso nlIndivContent = "1" Then
                btnIndividualContent.Visible = True
                ' The onclick passes the entry, page, parent, web, language, mode and path to
                ' showIndividualContent in that order.
                btnIndividualContent.Attributes.Add("onclick", String.Format("showIndividualContent('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}');", GetCurrentEntryID(), CUPage.Id, intParentID, intWebID, intLanguageID, Mode, strPath))
            End If
        End If
    End Sub

    Protected Sub btnIndividualContent_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Clears the inserted entry id so that GetCurrentEntryID falls back to the path.
        MaskContainer1.EntryID_Inserted = 0
    End Sub

#End Region

#Region "           Page_PreRender"

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Resets the inserted entry id after the controls have used it for this request, so the
        ' next request does not reuse it.
        MaskContainer1.EntryID_Inserted = 0
    End Sub

#End Region

End Class
