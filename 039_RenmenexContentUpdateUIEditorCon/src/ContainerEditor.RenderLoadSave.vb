' Renders a content container editor as HTML, builds the nested editor tree for the open path, and
' saves a posted container. LoadData runs first: it normalizes mOpenPath into mPathArray, picks
' the container at index mLevel, and recursively creates a child ContainerEditor and an
' ObjectSetEditor for child containers and object sets. Render then writes nested divs with the
' tab bar, a property table ordered by relation position, action buttons and status info, and
' finally lets the child editors render themselves inside the same outer div. IsActive, isVisible,
' isBlogMode and mOpenPath are shared between parent and child editors and decide which level
' shows its body and buttons. Save persists fields, dates, questions and workflow, then refreshes
' URL rewrites of the parent detail pages.
Imports System.Text
Imports System.Web

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports System.Web.UI
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.UI
Imports Renmenex.Labelling

Partial Public Class ContainerEditor
    Inherits System.Web.UI.WebControls.WebControl

#Region "property definition"

#End Region

#Region "Render HTML"
    ''' <summary>
    ''' Render the Editor
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' The whole render is wrapped so that any exception is only traced; in that case the
        ' output can stop partway, leaving open tags unclosed.
        Try
            ' Remembered here because the sort-position row near the end of the property table is
            ' only offered to editors nested under another editor.
            Dim hasParentContainer As Boolean = False
            If Not Me.ParentContainerUI Is Nothing Then
                hasParentContainer = True
            End If

            ' Falls back to "0" when Identity.UILanguageId throws, so the labelling below always
            ' gets a parseable language id.
            MaskLanguage = "0"
            Try
                MaskLanguage = Identity.UILanguageId.ToString
            Catch
            End Try

            Me.CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

            ' Because this check sits inside the outer Try, a missing writer is caught by the
            ' outer handler and only traced instead of reaching the caller.
            If writer Is Nothing Then
                Throw New ArgumentNullException("writer")
            End If

            'workflow begin
            writer.Write(mStartWorkflow)


            ' A hidden editor (isVisible False, set by Save after SaveClose) or one without a
            ' container writes nothing except the workflow start markup above.
            If Not Me.mContainer Is Nothing And isVisible Then

                'write div
                writer.WriteBeginTag("div")
                ' Level 1 is the top editor, so it gets the root CSS classes; deeper levels get
                ' the plain container classes.
                If mLevel = 1 Then
                    If Me.IsActive Then
                        writer.WriteAttribute("class", "CUContainerRootActive")
                    Else
                        writer.WriteAttribute("class", "CUContainerRootPassive")
                    End If
                Else
                    If Me.IsActive Then
                        writer.WriteAttribute("class", "CUContainerActive")
                    Else
                        ' containers of a blog content holder are always shown as active
                        If Not Me.mContainer.Parent.IsBlogContentHolder Then
                            writer.WriteAttribute("class", "CUContainerPassive")
                        Else
                            writer.WriteAttribute("class", "CUContainerActive")
                        End If
                    End If
                End If
                ' The element id "Container" plus the container id lets each nested container div
                ' be addressed individually in the page.
                writer.WriteAttribute("id", "Container" & Me.mContainer.Id)
                ' The outer div opened here is closed by the second WriteEndTag at the end of
                ' Render, after any child editors have rendered inside it.
                writer.WriteLine(">")
                writer.Indent += 1
                ' render tabs
                LoadContainerTabs()
                Me.mTabBarTable.RenderControl(writer)
                If Not Me.divPosition Is Nothing Then
                    divPosition.RenderControl(writer)
                End If

                ' render body of container
                writer.WriteBeginTag("div")
                ' Blog holders, and containers whose parent is a blog holder, add the
                ' CUBlogContainerBody class next to CUContainerBody.
                writer.WriteAttribute("class", "CUContainerBody" & IIf(Me.mContainer.Parent.IsBlogContentHolder Or Me.mContainer.IsBlogContentHolder, " CUBlogContainerBody", ""))
                writer.WriteLine(">")
                writer.Indent += 1
                ' Only the active editor writes hidden fields, the property table and buttons; an
                ' inactive parent writes just its tabs and an empty body, and its open child
                ' follows inside.
                If Me.IsActive Then
                    ' Path of opened Container
                    writer.WriteBeginTag("input")
                    ' The hidden Path, ActiveContainer and ActiveObjectSet fields are posted back
                    ' with the form so the next request can rebuild the same open path.
                    writer.WriteAttribute("name", "Path")
                    writer.WriteAttribute("type", "hidden")
                    writer.WriteAttribute("value", Me.mOpenPath)
                    writer.WriteLine(" />")

                    'ID of opened Container
                    writer.WriteBeginTag("input")
                    writer.WriteAttribute("name", "ActiveContainer")
                    writer.WriteAttribute("type", "hidden")
                    writer.WriteAttribute("value", Me.mContainer.Id.ToString())
                    writer.WriteLine(" />")

                    'ID of Active ObjectSet
                    writer.WriteBeginTag("input")
                    writer.WriteAttribute("name", "ActiveObjectSet")
                    writer.WriteAttribute("type", "hidden")
                    ' ActiveObjectSet is always written empty here.
                    writer.WriteAttribute("value", "")
                    writer.WriteLine(" />")

                    'meta source page
                    writer.WriteLine(UtilCommon.RenderContentPropertySourcePage(Me.mContainer))

                    ' render property and relation list
                    writer.WriteBeginTag("table")
                    writer.WriteAttribute("cellspacing", "0")
                    writer.WriteAttribute("cellpadding", "0")
                    writer.Write(">")
                    writer.WriteLine()
                    writer.Indent += 1


                    ' The SortedList orders the child elements by relation position, so rows come
                    ' out in ascending position order regardless of load order.
                    Dim structElementTable As SortedList(Of Int32, Obj) = New SortedList(Of Int32, Obj)
                    Dim relAll As Relations
                    ' Both PARENT_CHILD and RELATION links are loaded, ordered by
                    ' obj_relations.position.
                    relAll = Me.mContainer.LoadChildRelation(RelationType.PARENT_CHILD, RelationType.RELATION, True, "obj_relations.position")

                    For Each rel As Relation In relAll
                        ' Two relations with the same position cannot both be stored; e.g.
                        ' positions 3, 1, 3 keep the first element at 3, and the second one is
                        ' only logged and not rendered.
                        If Not structElementTable.ContainsKey(rel.Position) Then
                            structElementTable.Add(rel.Position, rel.ChildObj)
                        Else
                            Utility.LogDev("EditorControls.ContainerEditor", "Render", "ContainerEidtor.vb", "key:" & rel.Position, "Key already exists")
                        End If
                    Next rel
                    ' Fields ArticleCat
                    For Each elementObj As Obj In structElementTable.Values
                        ' Each element class has its own row renderer; classes with no Case, and
                        ' the unrendered structural ones listed at the end, produce no row.
                        Select Case elementObj.ClassId
                            Case CUClass.Field
                                RenderFieldItem(writer, elementObj)
                                Exit Select
                            Case CUClass.DateField ' Date
                                RenderDateFieldItem(writer, elementObj)
                                Exit Select
                            Case CUClass.Link
                                RenderLinkItem(writer, elementObj)
                                Exit Select
                            Case CUClass.File
                                RenderFileItem(writer, elementObj)
                                Exit Select
                            Case CUClass.Image
                                RenderImageItem(writer, elementObj)
                                Exit Select
                            Case CUClass.Product
                                RenderProductItem(writer, elementObj)
                                Exit Select
                            Case CUClass.ProductCategory
                                RenderProductCategoryItem(writer, elementObj)
                                Exit Select
                            Case CUClass.ProductDownloadType
                                RenderProductDownloadType(writer, elementObj)
                                Exit Select
                            Case CUClass.ContactVoting
                                ' Contact voting produces no row here; the flag makes a
                                ' ContactVotingEditor render after the button panel.
                                Me.hasContactVotingObject = True
                                Exit Select
                            Case CUClass.Author
                                RenderAuthorItem(writer, elementObj)
                                Exit Select
                            Case CUClass.BlogTag ' Blog Tags
                                RenderBlogTag(writer, elementObj)
                            Case CUClass.Theme ' Blog Themes
                                RenderThemeItem(writer, elementObj)
                                Exit Select
                            Case CUClass.ProductList
                                RenderProductList(writer, elementObj)
                                Exit Select
                            Case CUClass.ObjectSet
                                ' Object sets render inline only in blog mode; outside blog mode
                                ' they are rendered later by mObjectSetWebUI, below the button
                                ' panel.
                                If isBlogMode Then
                                    ' Object Sets are enabled if we are in async mode, it means sub containers are open, or
                                    ' if isn't async mode, ObjectsSets must be enable only if there is not an open sub container
                                    System.Diagnostics.Trace.WriteLine("=== Rendering ObjectSetId: " & elementObj.Id & " - " & elementObj.ObjName)

                                    ' render Object Set List
                                    Me.RenderObjectSet(writer, elementObj)

                                    ' render table
                                    writer.WriteFullBeginTag("tr")
                                    writer.WriteFullBeginTag("td")
                                    writer.Write("&nbsp;")
                                    writer.WriteEndTag("td")

                                    ' render open article editor
                                    writer.WriteFullBeginTag("td")

                                    ' The open sub editor is rendered inside the object set's
                                    ' table cell and then marked as rendered, so the sub-container
                                    ' pass at the end of Render skips it.
                                    If Not Me.SubContainerUI Is Nothing Then
                                        If Not Me.SubContainerUI.isRendered Then
                                            Me.SubContainerUI.RenderControl(writer)
                                            Me.SubContainerUI.isRendered = True
                                        End If
                                    End If

                                    writer.WriteEndTag("td")
                                    writer.WriteEndTag("tr")
                                End If
                                Exit Select
                            Case CUClass.ContentPageList 'Bloglink
                                RenderContentPageListItem(writer, elementObj)
                                Exit Select
                            Case 8 ' Container
                                'not rendered
                                Exit Select
                            Case 10 ' Workflow
                                'not rendered
                                Exit Select
                            Case 11 ' TextStruct
                                'not rendered
                                Exit Select
                            Case 13 ' FieldStruct
                                'not rendered
                                Exit Select
                        End Select
                    Next elementObj

                    ' render sort pos field
                    Try
                        ' The position field appears for nested editors outside blog mode, and
                        ' always in async mode.
                        If (hasParentContainer AndAlso Not isBlogMode) Or isAsync Then
                            Dim posRelation As Relation
                            ' In async mode at level 0 the parent id is the second-to-last path
                            ' element; otherwise it is the element one level above, e.g. path
                            ' "5-12-40" at mLevel 2 uses "12".
                            If isAsync AndAlso mLevel = 0 Then ' from a Blog
                                posRelation = Me.mContainer.GetRelationTo(CInt(mPathArray(mPathArray.Length - 2)))
                            Else
                                posRelation = Me.mContainer.GetRelationTo(CInt(mPathArray(mLevel - 1)))
                            End If
                            writer.WriteFullBeginTag("tr")
                            writer.WriteBeginTag("td")
                            writer.WriteAttribute("class", "FieldCaption")
                            writer.Write(">")
                            writer.Write(CULabelling.getString("PositionLabel"))
                            writer.WriteEndTag("td")
                            writer.WriteFullBeginTag("td")
                            writer.WriteBeginTag("input")
                            ' The field name "CT" + container id + "RelId" ties the posted
                            ' position value to this container.
                            writer.WriteAttribute("name", "CT" & Me.mContainer.Id & "RelId")
                            writer.WriteAttribute("type", "text")
                            writer.WriteAttribute("size", "3")
                            writer.WriteAttribute("value", posRelation.Position.ToString())
                            writer.WriteLine(" />")
                            writer.WriteEndTag("td")
                            writer.WriteEndTag("tr")
                            writer.WriteLine()
                        End If
                    Catch ex As Exception
                        System.Diagnostics.Trace.WriteLine("Render() error: " & ex.Message)
                    End Try

                    ' end pro/rel table
                    writer.Indent -= 1
                    writer.WriteEndTag("table")
                    writer.WriteLine()

                    ' render workflow 
                    Me.WorkflowWebUI.RenderEditor(writer)

                    ' Forms render their question list; other containers render survey questions
                    ' only if they have any.
                    If Me.isForm Then
                        ' render questions if it is a form
                        QuestionList(Me.mContainer.Questions, writer)
                    Else
                        'poll questions
                        If mContainer.Questions.Count > 0 Then
                            SurveyQuestionList(mContainer.Questions, writer)
                        End If
                    End If

                    ' render button panel       
                    writer.WriteBeginTag("div")
                    writer.WriteAttribute("class", "action")
                    writer.WriteLine(">")
                    writer.Indent += 1

                    'check if user is allow to save action
                    If Not Me.mContainer.IsReadOnly AndAlso Not Me.mContainer.Parent.IsBlogContentHolder Then
                        'save BLOG changes
                        If Me.isObjectSetEntry Then
                            writer.WriteBeginTag("input")
                            writer.WriteAttribute("name", "button")
                            writer.WriteAttribute("type", "submit")
                            writer.WriteAttribute("id", "SaveCloseButton")
                            If Me.isBlogMode Then
                                ' The open path is JavaScript-string-encoded because it sits
                                ' inside single quotes in the generated script.
                                writer.WriteAttribute("onclick", String.Format("saveContainerAsync(this,{0},{1},'{2}', true); return false;", Me.mContainer.Id, Me.mContainer.Parent.Id, HttpUtility.JavaScriptStringEncode(Me.mOpenPath)))
                            Else
                                writer.WriteAttribute("onclick", "sendButton('SaveClose',this, " & Me.mContainer.Id & ")")
                            End If
                            Dim lbl As String = String.Format("{0} / {1}", Me.CULabelling.getString("SaveButton"), Me.CULabelling.getString("Close2Button"))
                            writer.WriteAttribute("value", lbl)
                            writer.WriteLine(" />")
                        End If

                        'save changes
                        Dim Rol As New Renmenex.ContentUpdate.Role(Identity.RoleId)
                        ' The page counts as locked only when PageProp_Locked is exactly "1"; null
                        ' or empty means unlocked.
                        Dim bIsLockedTemp As Boolean = Not String.IsNullOrEmpty(Me.PageProp_Locked) AndAlso Me.PageProp_Locked.Equals("1")

                        ' A role with EditLockedObjects may save even a locked page; otherwise the
                        ' Save button appears only when the page is not locked.
                        If (Rol.EditLockedObjects Or Not bIsLockedTemp) AndAlso Not Me.mContainer.Parent.IsBlogContentHolder Then
                            writer.WriteBeginTag("input")
                            writer.WriteAttribute("name", "button")
                            writer.WriteAttribute("type", "submit")

                            writer.WriteAttribute("id", "SaveButton-" & Me.mContainer.Id)

                            If Me.isBlogMode Then
                                writer.WriteAttribute("onclick", String.Format("saveContainerAsync(this,{0},{1},'{2}', false); return false;", Me.mContainer.Id, Me.mContainer.Parent.Id, HttpUtility.JavaScriptStringEncode(Me.mOpenPath)))
                            Else
                                writer.WriteAttribute("onclick", "sendButton('Save',this," & Me.mContainer.Id & ")")
                            End If
                            writer.WriteAttribute("value", Me.CULabelling.getString("SaveButton"))
                            writer.WriteLine(" />")
                        End If


                        ' show "Copy and delete Newsletter" buttons when role === newsletter
                        If Not Newsletter Is Nothing Then
                            ' Copy and delete newsletter buttons are suppressed when the container
                            ' is opened from within an object set (see
                            ' IsShowDeleteCopyNewsletter); each button also needs its own
                            ' permission check to pass.
                            If Me.IsShowDeleteCopyNewsletter Then
                                If Newsletter.CheckCopyNewsletter(Containers.ParentObj.Parent.UserId) Then
                                    ' render copy button
                                    writer.WriteBeginTag("input")
                                    writer.WriteAttribute("name", "button")
                                    writer.WriteAttribute("type", "button")
                                    writer.WriteAttribute("id", "CopyNewsletter")
                                    writer.WriteAttribute("onclick", "showCopyNewsletters();")
                                    writer.WriteAttribute("value", Me.CULabelling.getString("CopyNewsletterLabel"))
                                    writer.WriteLine(" />")
                                End If

                                If Newsletter.CheckDeleteNewsletter(Containers.ParentObj.Parent.UserId) Then
                                    ' render delete button
                                    writer.WriteBeginTag("input")
                                    writer.WriteAttribute("name", "button")
                                    writer.WriteAttribute("type", "button")
                                    writer.WriteAttribute("id", "DeleteNewsletter")
                                    writer.WriteAttribute("onclick", "showNewsletterDeleteConfirm();")
                                    writer.WriteAttribute("value", Me.CULabelling.getString("DeleteNewsletterLabel"))
                                    writer.WriteLine(" />")
                                End If
                            End If
                        End If

                        'delete BLOG item
                        If Me.isObjectSetEntry AndAlso Not Me.mContainer.Parent.IsBlogContentHolder Then
                            writer.WriteBeginTag("input")
                            writer.WriteAttribute("name", "button")
                            writer.WriteAttribute("type", "button")
                            If Me.isBlogMode Then
                                writer.WriteAttribute("onclick", String.Format("deleteContainerAsync(this,{0},{1},'{2}'); return false;", Me.mContainer.Id, Me.mContainer.Parent.Id, HttpUtility.JavaScriptStringEncode(Me.mOpenPath)))
                            Else
                                writer.WriteAttribute("onclick", "sendButton('Delete',this, " & Me.mContainer.Id & ")")
                            End If

                            writer.WriteAttribute("value", Me.CULabelling.getString("DeleteButton"))
                            writer.WriteLine(" />")
                        End If


                    End If


                    'close BLOG item
                    If Me.isObjectSetEntry AndAlso Not Me.mContainer.Parent.IsBlogContentHolder Then
                        writer.WriteBeginTag("input")
                        writer.WriteAttribute("name", "button")
                        writer.WriteAttribute("type", "button")
                        ' When the current post is an AddEntry event, cancel sends a Delete action
                        ' instead of navigating away.
                        If (HttpContext.Current.Request.Form("Event") = "AddEntry") Then
                            writer.WriteAttribute("onclick", "sendButton('Delete',this)")
                        Else
                            If isBlogMode Then
                                writer.WriteAttribute("onclick", "closeEditor(this)")
                            Else
                                ' The final True argument makes WriteAttribute HTML-encode the
                                ' attribute value, in addition to the JavaScript encoding of
                                ' mCancelUrl.
                                writer.WriteAttribute("onclick", "document.location.href='" & HttpUtility.JavaScriptStringEncode(Me.mCancelUrl) & "'", True)
                            End If
                        End If

                        writer.WriteAttribute("value", Me.CULabelling.getString("CancelButton"))
                        writer.WriteLine(" />")
                    End If


                    'check self News file in container. If exist, show checkin button
                    If HasContainerCheckedOutFile() Then
                        writer.WriteBeginTag("input")
                        writer.WriteAttribute("name", "button")
                        writer.WriteAttribute("type", "submit")
                        writer.WriteAttribute("id", "CheckinButton")
                        writer.WriteAttribute("onclick", "sendButton('Checkin',this)")
                        writer.WriteAttribute("value", CULabelling.getString("FileManager_CheckinDocument"))
                        writer.WriteLine(" />")
                    End If

                    ' GetRSSObjID returns a positive id only when an RSS object exists; zero or
                    ' less suppresses the button.
                    Dim rssObjID As Int32 = GetRSSObjID(Me.mContainer.Id)
                    ' render the rss button
                    If rssObjID > 0 Then
                        writer.WriteBeginTag("input")
                        writer.WriteAttribute("name", "rssbutton")
                        writer.WriteAttribute("type", "button")
                        writer.WriteAttribute("onclick", "RSSFeedWindow(" & rssObjID & "," & Me.mContainer.LanguageCode & "," & Me.mContainer.WebId & ")")
                        writer.WriteAttribute("value", "RSSFeed")
                        writer.WriteLine(" />")
                    End If


                    ' Closes the action div with its matching Indent decrement.
                    writer.Indent -= 1
                    writer.WriteEndTag("div")
                    writer.WriteLine()

                    ' Rendering errors of the object set editor are traced and swallowed so the
                    ' voting editor and info list still render.
                    If Not Me.mObjectSetWebUI Is Nothing AndAlso Not Me.isBlogMode Then
                        Try
                            Me.mObjectSetWebUI.RenderControl(writer)
                        Catch ex As Exception
                            System.Diagnostics.Trace.WriteLine("ContainerEditor.Render() render objectSet error: " & ex.Message)
                        End Try
                    End If

                    ' The voting editor gets this container and the parent editor, so it renders
                    ' as part of this container's body.
                    If Me.hasContactVotingObject Then
                        Dim votingEditor As New ContactVotingEditor()
                        votingEditor.CurrentContainer = Me.mContainer
                        votingEditor.ParentContainerUI = Me.ParentContainerUI
                        votingEditor.RenderControl(writer)
                    End If

                    ' hide "----" and tooltip in blog mode in container - begin

                    If Not Me.mContainer.Parent.IsBlogContentHolder Then
                        'print modified and language status of container 
                        writer.WriteBeginTag("div")
                        writer.WriteAttribute("class", "CUContainerInfo")
                        writer.WriteLine(">")
                        writer.Indent += 1
                        writer.WriteBeginTag("ol")
                        writer.WriteLine(">")

                        ' Each list item is written only when its value is non-empty, so the list
                        ' can be empty.
                        If Not Me.mContainer.Modified = "" Then
                            writer.WriteFullBeginTag("li")
                            writer.Write(CULabelling.getString("ModifiedLabel") & ":" & Me.mContainer.Modified)
                            writer.WriteEndTag("li")
                        End If

                        If Not Me.mContainer.LastUserName = "" Then
                            writer.WriteFullBeginTag("li")
                            ' With the ObjectLastUserProfilInfo setting on, the last user is
                            ' rendered through GenerateLastUserInfo instead of as the plain name.
                            If UtilCommon.IsSettingTrue("ObjectLastUserProfilInfo") Then
                                writer.Write(" {0}: {1}", CULabelling.getString("LastUserLabel"), GenerateLastUserInfo(Me.mContainer.LastUserName, Me.mContainer.LastUserId))
                            Else
                                writer.Write(" {0}: {1}", CULabelling.getString("LastUserLabel"), Me.mContainer.LastUserName)
                            End If
                            writer.WriteEndTag("li")
                        End If


                        writer.WriteEndTag("ol")
                        writer.WriteLine()
                        writer.Indent -= 1
                        writer.WriteEndTag("div")
                        writer.WriteLine()
                    End If
                    ' hide "----" and tooltip in blog mode in container - end

                End If

                ' A list of child editors takes precedence; the single SubContainerUI is used only
                ' when no list is set.
                If Not Me.SubContainerUIList Is Nothing Then

                    For Each scUI As ContainerEditor In Me.SubContainerUIList
                        scUI.RenderControl(writer)
                    Next

                ElseIf Not Me.SubContainerUI Is Nothing Then

                    ' The child inherits the newsletter, and the pager parameters only if it has
                    ' none, right before rendering.
                    Me.SubContainerUI.Newsletter = Me.Newsletter
                    ' Deleted children and children already rendered inline in an object set cell
                    ' are skipped, so no child is written twice.
                    If Not Me.SubContainerUI.isDeleted AndAlso Not Me.SubContainerUI.isRendered Then
                        If (Me.SubContainerUI.PagerParameters Is Nothing) Then
                            Me.SubContainerUI.PagerParameters = Me.PagerParameters
                        End If
                        Me.SubContainerUI.RenderControl(writer)
                    End If

                End If

                ' First close ends the body div, second ends the outer container div, undoing the
                ' two Indent increments.
                writer.Indent -= 1
                writer.WriteEndTag("div")
                writer.WriteLine()
                writer.Indent -= 1
                writer.WriteEndTag("div")
                writer.WriteLine()
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Render() - Error: " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns False when the second-to-last id in the open path is an object set, e.g. in
    ''' "5-30-40" the object loaded for 30 is checked; paths with fewer than two ids return True.
    ''' </summary>
    Private Function IsShowDeleteCopyNewsletter() As Boolean
        Dim IsCopyOrDeleteNewsletter As Boolean = True
        If Not Me.mOpenPath Is Nothing AndAlso Me.mOpenPath.Length > 0 Then
            Dim listIDs() As String = Split(Me.mOpenPath, "-")
            If listIDs.Length > 1 Then
                Dim objID As Int32 = 0
                ' An unparsable id leaves objID at 0 and the class check is made on that.
                Int32.TryParse(listIDs(listIDs.Length - 2), objID)
                If (New Obj(objID).ClassId = CUClass.ObjectSet) Then
                    IsCopyOrDeleteNewsletter = False
                End If
            End If
        End If
        Return IsCopyOrDeleteNewsletter
    End Function

#End Region
    'the whole part of pre-code, before RenderContainer.aspx.vb will use it
#Region "before Load()"
    ''' <summary>
    ''' Each Page must have exactly one ContainerEditor in which the containers are loaded
    ''' - workflow (only in old editor)
    ''' - parent relation position field (only in old editor)
    ''' - property fields
    ''' - input of child containers is forbidden
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub LoadData(Optional ByVal PreOpen As Boolean = False)
        ' PreOpen marks the editor as already having its container, so no container is searched by
        ' path and no default is chosen.
        Dim bIsActive As Boolean = PreOpen

        ' Strips an anchor suffix such as "#anchor-3" from the path before it is split into ids.
        mOpenPath = Regex.Replace(mOpenPath, "\#anchor\-?[0-9]*", "")
        ' The path is cleaned and de-duplicated, then rejoined with hyphens, so mPathArray holds
        ' one id per nesting level.
        Me.mOpenPath = String.Join("-", Utility.RemoveDuplicate(Utility.CleanupPath(Me.mOpenPath)))
        Me.mPathArray = Me.mOpenPath.Split("-"c)

        ' Every editor starts active; it becomes inactive below when it opens a child, or when its
        ' own child deactivates it.
        Me.IsActive = True

        If Not PreOpen AndAlso Me.mContainer Is Nothing Then
            ' The container whose id equals the path element at index mLevel is opened, e.g. path
            ' "5-12-40" at mLevel 1 opens container 12 if it is in mContainers.
            If mLevel < mPathArray.Length Then
                For Each cont As Container In Me.mContainers
                    If cont.Id = CInt(mPathArray(mLevel)) Then
                        Me.mContainer = cont
                        'For the blog case begin
                        bIsActive = True
                        'For the blog case end
                        Exit For
                    End If
                Next cont
            Else
                System.Diagnostics.Trace.WriteLine("mLevel: " & mLevel)
            End If
        Else
            bIsActive = True
        End If

        ''''BLOG
        If Not Me.mContainer Is Nothing AndAlso Me.mContainer.IsBlogContentHolder Then
            ' A blog content holder is loaded through LoadBLogContainer instead of choosing a
            ' child container.
            Me.LoadBLogContainer(Me.mContainer)
        ElseIf Not bIsActive AndAlso Not Me.mContainers Is Nothing AndAlso Me.mContainers.Count _
           > 0 Then
            ' no container open, so open first one
            mContainer = Me.mContainers.Item(1)

            ' When the first container is of ContainerType "1" but has no children, the first
            ' ContainerType "1" container that does have children is preferred.
            If Me.mContainers.Count > 1 AndAlso Me.mContainer.Properties("ContainerType").Value = "1" AndAlso Me.mContainer.Containers.Count = 0 Then
                For Each cont As Container In Me.mContainers
                    If cont.Properties("ContainerType").Value = "1" AndAlso cont.Containers.Count > 0 Then
                        Me.mContainer = cont
                        Exit For
                    End If
                Next
            ElseIf Me.mContainer.IsBlogContentHolder Then
                Me.LoadBLogContainer(Me.mContainer)
            ElseIf Me.mContainers.Count > 1 AndAlso Me.mContainer.Containers.Count = 0 Then
                For Each cont As Container In Me.mContainers
                    If Not cont.Properties("visible").Value = "hidden" Then
                        Me.mContainer = cont
                        Exit For
                    End If
                Next
            End If


            ' The chosen id is appended so that child editors and hidden fields see it as part of
            ' the open path; mPathArray is then rebuilt from the cleaned path.
            mOpenPath = mOpenPath & "-" & mContainer.Id
            ' get open path as array
            mPathArray = Utility.CleanupPath(Me.mOpenPath)
        ElseIf Not Me.ParentContainerUI Is Nothing Then
            'some containers open, so this one isn't active
            Me.isBlogMode = Me.ParentContainerUI.isBlogMode
            If Not Me.isBlogMode Then
                Me.ParentContainerUI.IsActive = False
            End If
            ' Tells the parent which object set holds the container being edited.
            Me.ParentContainerUI.editingObjectSetId = Me.mContainer.ParentId
        End If


        ' get URL for Cancel button
        Me.mCancelUrl = HttpContext.Current.Request.Url.PathAndQuery
        If Not Me.mCancelUrl Is Nothing Then
            Try
                ' E.g. path "5-12-40" at mLevel 2 becomes "5"; at mLevel 0 the count is negative,
                ' Join throws, and the catch keeps the unmodified URL.
                Me.mCancelUrl = Me.mCancelUrl.Replace(Me.mOpenPath, String.Join("-", Me.mPathArray, 0, Me.mLevel - 1))
            Catch ex As Exception
            End Try
        End If

        'Load Container 
        If Me.mContainers Is Nothing Then
            ' add containers
            mContainers = New Containers()
            System.Diagnostics.Trace.WriteLine("Add obj:" & Me.mContainer.ObjName & " - " & Me.mContainer.Id)
            mContainers.AddObj(Me.mContainer.ObjName, Me.mContainer)
        End If

        If Not Me.mContainer Is Nothing Then

            ' Form status is passed on to child editors so they render and save question lists
            ' too.
            If Me.mContainer.ClassId = CUClass.Form Then
                Me.isForm = True
            End If

            'load child containers
            If Me.mContainer.Containers.Count > 0 Then
                ' The child editor works one level deeper on the same open path and shares this
                ' editor's labelling, pager parameters and newsletter.
                Me.SubContainerUI = New ContainerEditor()
                Me.SubContainerUI.Containers = Me.mContainer.Containers
                Me.SubContainerUI.Level = Me.mLevel + 1
                Me.SubContainerUI.OpenPath = Me.mOpenPath
                Me.SubContainerUI.CULabelling = Me.CULabelling
                Me.SubContainerUI.ParentContainerUI = Me
                Me.SubContainerUI.isForm = Me.isForm
                Me.SubContainerUI.PagerParameters = Me.PagerParameters
                Me.SubContainerUI.Newsletter = Me.Newsletter
                System.Diagnostics.Trace.WriteLine("mContainer.LoadData: " & Me.mContainer.Id & ", Name: " & Me.mContainer.ObjName & " - set me.IsActive=false")
                ' LoadData runs recursively down the open path; isBlogMode is copied only after
                ' the child's load, which took its own value from this parent.
                Me.SubContainerUI.LoadData(False)
                Me.SubContainerUI.isBlogMode = Me.isBlogMode
                ' Opening a child makes this editor inactive unless it was pre-opened, so normally
                ' only the deepest open container renders its body.
                If Not PreOpen Then
                    Me.IsActive = False
                End If
            End If

            'load object sets
            If Me.mContainer.ObjectSets.Count > 0 Then
                Me.mObjectSetWebUI = New ObjectSetEditor()
                Me.mObjectSetWebUI.ObjectSets = Me.mContainer.ObjectSets

                ' Inside a blog content holder the object set path is rebuilt from the first path
                ' id, the holder id and this container's id, e.g. "5-30-40".
                If Me.mContainer.Parent.IsBlogContentHolder Then
                    Me.mObjectSetWebUI.Level = Me.mLevel + 1
                    Me.mObjectSetWebUI.OpenPath = Utility.CleanupPath(Me.mOpenPath)(0) & "-" & Me.mContainer.Parent.Id & "-" & Me.mContainer.Id
                Else
                    Me.mObjectSetWebUI.Level = Me.mLevel + 1
                    Me.mObjectSetWebUI.OpenPath = Me.mOpenPath
                End If

                Me.mObjectSetWebUI.ParentContainerUI = Me
                Me.mObjectSetWebUI.CULabelling = Me.CULabelling
                Me.mObjectSetWebUI.LoadData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves fields and dates; when the blog was not yet saved the result of
    ''' BlogUtil.UpdateBlogEntry is returned, otherwise True.
    ''' </summary>
    Public Function SaveContent(ByVal isBlogSaved As Boolean) As Boolean
        Me.SaveFields()
        Me.SaveDates()

        If Not isBlogSaved Then
            Return BlogUtil.UpdateBlogEntry(Me.mContainer)
        Else
            Return isBlogSaved
        End If
    End Function
#End Region
    'the whole part of pre-code, RenderContainer.aspx.vb uses it
#Region "moved from RenderContainer.aspx.vb"
    ''' <summary>
    ''' Persists a posted container and then refreshes the state that depends on it: search index,
    ''' modified info, questions, workflow, favorites, page events and detail-page URL rewrites.
    ''' </summary>
    Private Sub Save(ByVal evt As String)
        'try to save product HTML-Data before Fields and Dates
        'because in html-data there could be stand another
        'url-link, date or field.
        SaveProduct()
        SaveFields()
        SaveDates()
        SaveBlogSettings()

        ' update index file for search
        Me.UpdateSearchIndex()

        ' update modified information
        ObjAdmin.UpdateLastModifyInformation(Me.mContainer)

        If Me.isForm Then
            SaveQuestions()
        Else
            'poll questions
            If mContainer.Questions.Count > 0 Then
                ' Survey answers are saved only for non-form containers that have questions,
                ' mirroring the rendering choice in Render.
                Me.SaveSurveyQuestions(False)
            End If

        End If

        ' process worklofws
        Me.WorkflowWebUI.ProcessPostBack()


        ' Status propagation runs only when hasChanged is set.
        If hasChanged Then
            ChangeAllStatus(Me.mContainer)
        End If


        'Update of FavoritesFunctions
        EventFavoritesRemarks.UpdateFavoritesRemarksFunctions(Me.mContainer.Parent.Id, Me.mContainer.Id, Me.mContainer.Properties("AnbieterId").Value, Me.mContainer.LanguageCode)

        Dim objPage As Obj

        objPage = UtilCommon.GetParentPageOfObj(Me.mContainer)
        'Function supposed to get the objId of the Page Seite that owns the pressed object (Container obj or any other) of the page.
        'For Product Remarks Functions is supposed to search in the parents the first Product, and then get the Page Seite.
        If objPage.Status_Obj.Equals(1) AndAlso objPage.Visible Then ' published
            EventPageExtension.CONT_Even_Pages_Changed(objPage)
        End If


        If Not ParentContainerUI Is Nothing Then
            ' Inside an object set, a container that has questions stays open after saving;
            ' otherwise SaveClose hides this editor and returns the active state to the parent.
            If Container.Parent.ClassId = CUClass.ObjectSet Then
                If Me.mContainer.GetChildObjects(CUClass.Question).Count > 0 Then
                    ParentContainerUI.OpenPath = Me.mOpenPath
                    isVisible = True
                    Me.IsActive = True
                Else
                    If evt.Equals("SaveClose", StringComparison.OrdinalIgnoreCase) Then
                        ' The parent's path is cut just before this container's id, e.g. "5-12-40"
                        ' with id 40 gives "5-12"; appending "-" lets the search also match the
                        ' last id.
                        ParentContainerUI.OpenPath = Me.mOpenPath.Substring(0, (Me.mOpenPath & "-").IndexOf("-" & Me.mContainer.Id & "-"))
                        System.Diagnostics.Trace.WriteLine("Save() - set isVisible to false")
                        Me.isVisible = False
                        Me.IsActive = False
                        Me.ParentContainerUI.IsActive = True
                        Me.ParentContainerUI.isVisible = True
                    End If
                End If
            End If
        End If

        ' update all parent container detailpages.
        Dim detailpages As List(Of Obj) = Utility.GetParentDetailPages(Me.mContainer.Id, True, Me.mContainer.LanguageCode)
        If detailpages.Count > 0 Then
            For i As Integer = 0 To detailpages.Count - 1
                Dim detailpage As Obj = detailpages(i)
                Dim detailpagewebid As Int32 = UtilCommon.GetWebIdOrPublishWebObjectId(detailpage, detailpage.Web.Id)
                ''for each language
                If UrlRewriteUtils.CheckAllowUrlRewrite(detailpagewebid) Then
                    Dim allLangs As Renmenex.ContentUpdate.Languages = detailpage.Languages
                    For Each lang As Renmenex.ContentUpdate.Language In allLangs
                        ' Setting LanguageCode switches which language's property values are read
                        ' and written in the steps below.
                        detailpage.LanguageCode = lang.Id
                        '' Urlrewrite and calculate new url rewrite
                        Dim DetailPageUrlRewritePropertyStr As String = detailpage.Properties("UrlRewrite").Value.Trim
                        Dim DetailPageCaptionStr As String = detailpage.Properties("Caption").Value.Trim
                        '' if url rewrite is set then recalculate it
                        If Not String.IsNullOrEmpty(DetailPageUrlRewritePropertyStr) Then
                            Dim newUrlrewriteStr As String = UrlRewriteUtils.MakeUrlRewrite(detailpage, DetailPageUrlRewritePropertyStr, DetailPageCaptionStr)
                            ' When the helper reports the recomputed value as existing, Exit Sub
                            ' leaves Save entirely, so the remaining detail pages, CheckWorkflow
                            ' and the modified-date update do not run.
                            If Not String.IsNullOrEmpty(newUrlrewriteStr) AndAlso UrlRewriteUtils.CheckUrlRewriteExisted(detailpage.Id, detailpagewebid, newUrlrewriteStr, Nothing) Then
                                Exit Sub
                            Else
                                DetailPageUrlRewritePropertyStr = newUrlrewriteStr
                            End If
                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        Dim isUpdatedUrlRewritePhysicalForwarding As Boolean = False
                        ' The old live path is taken before the property changes, so it still
                        ' holds the previous URL.
                        Dim oldUrl As String = UrlRewriteUtils.MakeUrlRewritePageLivePath(detailpage)
                        ' A changed value is written to the page and stored through
                        ' UrlRewriteUtils.UpdateUrlRewrite with the old URL and the current
                        ' contact.
                        If detailpage.Properties("UrlRewrite").Value <> DetailPageUrlRewritePropertyStr Then
                            detailpage.Properties("UrlRewrite").Value = DetailPageUrlRewritePropertyStr

                            'update urlrewrite to database
                            Dim objDto As UrlRewriteDto = UrlRewriteUtils.AssignUrlRewriteDto(detailpage.Id, detailpage.LanguageCode, detailpage.ObjName, DetailPageUrlRewritePropertyStr, oldUrl, Renmenex.ContentUpdate.Identity.ContactId)
                            UrlRewriteUtils.UpdateUrlRewrite(objDto)
                            isUpdatedUrlRewritePhysicalForwarding = True
                        End If
                        ' Physical forwardings are checked only for languages whose rewrite did
                        ' not change.
                        If Not isUpdatedUrlRewritePhysicalForwarding Then
                            ' Checking to update physical forwardings.
                            UrlRewriteUtils.CheckAndSavePhysicalForwarding(detailpage.Id, detailpagewebid, oldUrl, detailpage.LanguageCode)
                        End If


                    Next

                End If
            Next
        End If

        ' The workflow check and the modified-date update run last, after all detail pages have
        ' been handled.
        CheckWorkflow()
        'update content propery Modified Date and Modified BY (contact)
        ObjAdmin.UpdateContentPropertyModifiedDate(Me.mContainer, 0, Identity.ContactId)

    End Sub

#End Region
End Class
