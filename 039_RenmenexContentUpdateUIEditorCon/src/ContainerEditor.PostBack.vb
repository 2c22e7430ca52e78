Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Web


Imports Renmenex.Contact

Partial Public Class ContainerEditor
    Inherits System.Web.UI.WebControls.WebControl


    ''' <summary>
    ''' Forwards to Obj.DeleteContainer with the caller's hardDelete flag, so the caller decides
    ''' whether the deletion is hard or soft.
    ''' </summary>
    Public Sub Delete(ByVal objId As Integer, ByVal hardDelete As Boolean)

        Obj.DeleteContainer(objId, hardDelete)

    End Sub

    ''' <summary>
    ''' Passes hardDelete as False, so every deletion through this overload, including the "Delete"
    ''' event in ProcessPostBack, is the soft variant.
    ''' </summary>
    Public Sub Delete(ByVal delObject As Obj)

        Obj.DeleteContainer(delObject, False)

    End Sub


    ' Updates the status flages ("Hide", "DisabledFlag", "UsedFlag"...) of an Image.
    Private Sub UpdateImageStatus(ByVal tempPath As String, ByVal fileName As String)
        ' LoadByFilePath fills the object from the template path and file name; an ImageID above 0
        ' is the sign that a record was found, and when none is found nothing is changed or saved.
        Dim cubImage As New CubImage()
        cubImage.LoadByFilePath(tempPath, fileName)
        If (cubImage.ImageID > 0) Then
            ' Status mapping: Live sets both Inused and Disabled, Workflowlive sets only Inused,
            ' and any other status clears both; in every found case Hide is reset and the current
            ' user is stamped before Update persists the record.
            Dim imageStatus As Status = New Obj().CheckStatus(tempPath, fileName)
            If imageStatus = Status.Live Then
                cubImage.Inused = True
                cubImage.Disabled = True
            ElseIf imageStatus = Status.Workflowlive Then
                cubImage.Inused = True
                cubImage.Disabled = False
            Else
                cubImage.Inused = False
                cubImage.Disabled = False
            End If
            cubImage.Hide = False
            cubImage.LastUser = Utility.UserID(Context.Request)
            cubImage.Update()
        End If
    End Sub

    ' Updates the status flages ("Hide", "DisabledFlag", "UsedFlag"...) of a File.
    Private Sub UpdateFileStatus(ByVal tempPath As String, ByVal fileName As String)

        ' Same lookup as for images, but a file record only carries Disabled, so Live is the
        ' single status that sets it and both other branches clear it.
        Dim cubFi As New CubFile
        cubFi.LoadByFilePath(tempPath, fileName)


        If (cubFi.FileID > 0) Then
            ' The Workflowlive and fallback branches below give the same result (Disabled =
            ' False); only a Live status disables the file.
            Dim imageStatus As Status = New Obj().CheckFileStatus(tempPath, fileName)
            If imageStatus = Status.Live Then
                cubFi.Disabled = True
            ElseIf imageStatus = Status.Workflowlive Then
                cubFi.Disabled = False
            Else
                cubFi.Disabled = False
            End If
            cubFi.Hide = False
            cubFi.LastUser = Utility.UserID(Context.Request)
            cubFi.Update()
        End If

    End Sub

    ' Updates the status flages ("Hide", "DisabledFlag", "UsedFlag"...) of a File.
    Private Sub UpdateFileStatus(ByVal cubFi As CubFile, ByVal fileStore As FileStoreStatus)
        ' Works on an already loaded CubFile and passes its TemplatePath, FileName and the given
        ' FileStoreStatus to CheckFileStatus; any exception is written to DevLog and swallowed, so
        ' a failing file does not stop the caller.
        Try

            If (cubFi.FileID > 0) Then
                Dim imageStatus As Status = New Obj().CheckFileStatus(cubFi.TemplatePath, cubFi.FileName, fileStore)
                If imageStatus = Status.Live Then
                    cubFi.Disabled = True
                ElseIf imageStatus = Status.Workflowlive Then
                    cubFi.Disabled = False
                Else
                    cubFi.Disabled = False
                End If
                cubFi.Hide = False
                cubFi.LastUser = Utility.UserID(Context.Request)
                cubFi.Update()
            End If

        Catch ex As Exception
            DevLog.Write("ContainerEditor.UpdateFileStatus", ex.ToString)

        End Try
    End Sub

    ' registert ein Javascript ab, welches dann das Directory-Frame neu l?dt.
    Private Sub RegisterScriptToReloadNavigation()
        ' Only acts when the current handler is a Page; otherwise no script is registered and the
        ' navigation frame keeps its state.
        Dim httpRequest As HttpRequest = HttpContext.Current.Request
        Dim Page As System.Web.UI.Page = TryCast(HttpContext.Current.Handler, System.Web.UI.Page)
        If Page IsNot Nothing Then
            ' Each query value (page_id, lang, mode) is URL-encoded on its own so it cannot break
            ' the query string of the Index.aspx address.
            Dim navigationStartNode As String = "Index.aspx?obj_id=" & HttpUtility.UrlEncode(httpRequest.QueryString("page_id")) & "&Lang=" & HttpUtility.UrlEncode(httpRequest.QueryString("lang")) & "&Mode=" & HttpUtility.UrlEncode(httpRequest.QueryString("mode")) & ""
            ' The whole URL is JavaScript-string-encoded before being placed inside single quotes;
            ' on document ready the script only redirects when a parent frame named "directory"
            ' exists, and the fixed key "reloadingOfIndexAspx" keeps a second registration in the
            ' same request from adding the script twice.
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "reloadingOfIndexAspx", "$(document).ready(function () {  " + _
                            "if (window.parent.frames.length > 0 && window.parent.frames[""directory""] != null && window.parent.frames[""directory""] != ""undefined"") { " + _
                            " window.parent.frames[""directory""].document.location = '" + HttpUtility.JavaScriptStringEncode(navigationStartNode) + "' ; } } ); ", True)
        End If
    End Sub

    ''' <summary>
    ''' Handles the form post for this editor: it reads which container was active and which Event
    ''' was sent, runs the matching save, delete, question or import action, and then passes the
    ''' post on to sub-container and object-set editors.
    ''' </summary>
    Public Sub ProcessPostBack()

        ' Position changes are applied first, before any event runs, whenever a container is
        ' loaded.
        If Not mContainer Is Nothing Then
            Me.updatePosition()
        End If

        Dim aktiverContainer As String = HttpContext.Current.Request.Form("ActiveContainer")

        ' ActiveContainer can carry several ids separated by commas; only the last one counts,
        ' e.g. "12,34,56" becomes "56". Trimming happens only when the first comma is past
        ' position 0.
        If Not aktiverContainer Is Nothing AndAlso aktiverContainer.IndexOf(",") > 0 Then
            aktiverContainer = aktiverContainer.Substring(aktiverContainer.LastIndexOf(",") + 1)
        End If

        ' Without an ActiveContainer field none of the post is handled by this editor, nor is it
        ' passed on to sub-editors.
        If Not aktiverContainer Is Nothing Then

            Dim SaveContainerId As String = HttpContext.Current.Request.Form("SaveContainerId")
            If Not SaveContainerId Is Nothing AndAlso SaveContainerId.Length > 0 Then
                ' SaveContainerId overrides the active container; surrounding commas are trimmed,
                ' e.g. ",42," becomes "42", and CType throws if what is left is not numeric.
                aktiverContainer = SaveContainerId.Trim(",".ToCharArray)
                mContainer.Id = CType(aktiverContainer, Integer)

                ' isForm is set True when any parent of class Form is found; nothing here sets it
                ' back to False except the ObjectSet check below, so a direct ObjectSet parent
                ' wins over a Form ancestor.
                For Each containerParent As Obj In mContainer.GetParentObjects(CUClass.Form)
                    If containerParent.ClassId = CUClass.Form Then
                        isForm = True
                        Exit For
                    End If
                Next

                If mContainer.Parent.ClassId = CUClass.ObjectSet Then
                    isForm = False
                End If
            End If

            ' Events run only when the active id is not "0" and equals this editor's container id,
            ' so on a page with many editors only the targeted one acts.
            If Not aktiverContainer = "0" And aktiverContainer = CStr(mContainer.Id) Then
                WorkflowWebUI.isActive = True


                Select Case HttpContext.Current.Request.Form("Event")
                    Case "BlogSave"
                        BlogSave(False)
                    Case "BlogSaveClose"
                        BlogSave(True)
                    Case "BlogDelete"
                        ' GetParentObjects returns a 1-based collection, so blogContainers(1) is
                        ' the first BlogPage parent; the overview URL is resolved before the
                        ' deletion and the redirect happens even when no blog page was found.
                        Dim blogContainers As Objects = mContainer.GetParentObjects(CUClass.BlogPage)
                        Dim overviewUrl As String = BlogUtil.GetBlogOverviewUrlByContainer(mContainer.Id, mContainer.LanguageCode)

                        If blogContainers.Count > 0 Then
                            BlogUtil.DeleteBlogPage(blogContainers(1))
                        End If

                        ' Response.Redirect with its default ending of the response stops the
                        ' request here, so nothing after it in this method runs.
                        HttpContext.Current.Response.Redirect(overviewUrl)


                    Case "SaveClose"
                        ' The event name is passed to Save, and updatePosition runs again
                        ' afterwards.
                        Save(HttpContext.Current.Request.Form("Event"))
                        Me.updatePosition()
                        If isBlogMode AndAlso Not isAsync Then
                            ' The regex removes "-<id>" from the URL to close the editor; the
                            ' (?![0-9]) lookahead keeps longer ids intact, e.g. with id 12,
                            ' "/page-7-12" becomes "/page-7" while "-120" is not touched.
                            HttpContext.Current.Response.Redirect(System.Text.RegularExpressions.Regex.Replace(HttpContext.Current.Request.RawUrl, "-" & aktiverContainer & "(?![0-9])", ""))
                        End If
                    Case "Save"
                        Save(HttpContext.Current.Request.Form("Event"))
                        Me.updatePosition()
                        If isBlogMode AndAlso Not isAsync Then
                            ' Redirecting to the unchanged RawUrl reloads the same page with the
                            ' editor still open, unlike SaveClose.
                            HttpContext.Current.Response.Redirect(HttpContext.Current.Request.RawUrl)
                        End If
                    Case "BlogCancel"
                        ' Cancelling a blog entry deletes its BlogPage parent; if deletion throws,
                        ' the error is logged and Exit Select skips the redirect, and with no
                        ' BlogPage parent nothing happens.
                        Dim blogContainers As Objects = mContainer.GetParentObjects(CUClass.BlogPage)
                        If blogContainers.Count > 0 Then
                            Dim overviewUrl As String = BlogUtil.GetBlogOverviewUrlByContainer(mContainer.Id, mContainer.LanguageCode)
                            Dim blogPageId As Integer = blogContainers.Item(1).Id
                            Try
                                BlogUtil.DeleteBlogPage(blogPageId)
                            Catch ex As Exception
                                DevLog.Write("ContainerEditor.ProcessPostBack", ex.ToString)
                                Exit Select
                            End Try

                            HttpContext.Current.Response.Redirect(overviewUrl)
                        End If
                    Case "Delete"
                        ' Everything under the container is marked modified before the path is cut
                        ' and the container is deleted.
                        Me.ChangeAllStatus(mContainer)

                        Me.mOpenPath = Me.GetCleanPath

                        If (ParentContainerUI IsNot Nothing) Then
                            ' The parent's open path is cut just before this container's id;
                            ' appending "-" lets an id at the end match, e.g. "5-9-12" with id 12
                            ' gives "5-9". The id must appear preceded by a dash, otherwise
                            ' IndexOf gives -1 and Substring throws.
                            ParentContainerUI.OpenPath = Me.mOpenPath.Substring(0, (Me.mOpenPath & "-").IndexOf("-" & mContainer.Id & "-"))
                        End If


                        ' The isDeleted guard keeps the deletion side effects from running a
                        ' second time for the same editor.
                        If Not isDeleted Then
                            ' Favorites and remarks are updated from the container's "file" entry
                            ' and "AnbieterId" property while the container still exists.
                            EventFavoritesRemarks.UpdateEventObject_Favorites(mContainer.ParentId, mContainer.Files("file").Id, mContainer.Properties("AnbieterId").Value, True)
                            EventFavoritesRemarks.UpdateEventObject_Remarks(mContainer.ParentId, mContainer.Files("file").Id, mContainer.Properties("AnbieterId").Value, True)

                            ' The blog page, the resources to remove and the web ids are all
                            ' collected before Delete, because each is read from the container;
                            ' the resource files are removed last, after the overview image
                            ' update.
                            Dim pageImage As Obj = BlogUtil.GetBlogPageByImage(mContainer)
                            Dim deleteFiles As DeleteResourceDto = UtilCommon.GetDeleteResourceFiles(mContainer)
                            Dim webContainer As List(Of Integer) = Utility.GetWebIds(Me.Container, -1)

                            'delete content container
                            Delete(mContainer)
                            'delete PublishValidation
                            UtilPublishCheck.DeletePublishValidationByContainer(mContainer, webContainer, True)
                            'update blog overview
                            BlogUtil.UpdateBlogOverviewImage(pageImage, mContainer.LanguageCode)
                            UtilCommon.DeleteResourceFiles(deleteFiles, True)

                        End If


                        ' These flags are set whether or not the deletion ran, so the editor is
                        ' hidden and control moves to the parent editor.
                        isDeleted = True
                        isVisible = False
                        System.Diagnostics.Trace.WriteLine("ProcessPostBack() - set isVisible to false")
                        Me.IsActive = False
                        If (ParentContainerUI IsNot Nothing) Then
                            ParentContainerUI.IsActive = True
                            ' Inside a container set the editor steps back to the set view after
                            ' the entry is gone.
                            If Me.Container.Parent.ClassId = CUClass.ObjectSet Then
                                Me.GoBackAfterEditEntryOfContainerSet(1, True)
                            End If
                        End If
                        If isBlogMode AndAlso Not isAsync Then
                            HttpContext.Current.Response.Redirect(System.Text.RegularExpressions.Regex.Replace(HttpContext.Current.Request.RawUrl, "-" & aktiverContainer & "(?![0-9])", ""))
                        End If

                    Case "QuestionDetail"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            ' Every question-related event first saves the currently posted
                            ' questions: form questions through SaveQuestions, survey questions
                            ' through SaveSurveyQuestions only when any exist; only QuestionDetail
                            ' passes True.
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(True)
                            End If
                        End If

                    Case "AnswerDetail"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(False)
                            End If
                        End If

                    Case "AddQuestion"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(False)
                            End If

                        End If
                        ' The new question gets the first free "questionN" name among the
                        ' container's children (see CheckObjName), plus one starting answer whose
                        ' caption and value become "Answer" followed by its id.
                        Dim NeueFrage As New Obj(mContainer.CreateCUObject(CUClass.Question, Me.CheckObjName("question", Me.mContainer)))
                        Dim NeueAntwortID As Integer = NeueFrage.CreateCUObject(CUClass.Answer, "Answer1")

                        Dim NeueAntwort As New Answer()
                        NeueAntwort.Load(NeueAntwortID)

                        NeueAntwort.Caption = "Answer" & NeueAntwort.Id.ToString
                        NeueAntwort.Value = NeueAntwort.Caption

                        ' QuestionType "1" is the starting type for every new question.
                        NeueFrage.Properties("QuestionType").Value = "1"


                        ' Questions is reset to Nothing after each structural change so the held
                        ' list is no longer the one from before the change.
                        mContainer.Questions = Nothing

                    Case "AddAnswer"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(False)
                            End If

                        End If
                        If HttpContext.Current.Request.Form("ActiveQuestion") <> "" Then
                            ' ActiveQuestion must be numeric; CInt throws otherwise.
                            Dim aktiveFrage As New Obj(CInt(HttpContext.Current.Request.Form("ActiveQuestion")))
                            Dim neueAntwortID As Integer = aktiveFrage.CreateCUObject(CUClass.Answer, CheckObjName("Answer", aktiveFrage))
                            Dim NeueAntwort As New Answer()
                            NeueAntwort.Load(neueAntwortID)
                            ' CheckObjName picks a free name at creation, which is then
                            ' overwritten with "Answer" plus the new id.
                            NeueAntwort.ObjName = "Answer" & neueAntwortID
                            NeueAntwort.Caption = "Answer" & NeueAntwort.Id.ToString
                            NeueAntwort.Value = NeueAntwort.Caption
                            ' A question with a MatrixId also gets the answer mirrored as a matrix
                            ' entry among its parent's questions.
                            If aktiveFrage.Properties("MatrixId").Value <> "" Then
                                'Antwort zus?tzlich als Frage kreieren
                                Me.AddMatrixAnswer(aktiveFrage.Parent.Questions, aktiveFrage)
                            End If

                            mContainer.Questions = Nothing
                        End If

                    Case "DeleteQuestion"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(False)
                            End If

                        End If
                        ' ActiveQuestion and MatrixQuestion are handled independently, so one post
                        ' can delete both a question and its matrix question.
                        If HttpContext.Current.Request.Form("ActiveQuestion") <> "" Then

                            Dim activeQuestion As New Obj(CInt(HttpContext.Current.Request.Form("ActiveQuestion")))
                            activeQuestion.Delete()
                            mContainer.Questions = Nothing
                        End If
                        'muss delteMatrixAnswer sein immer wenn Matrix existiert und nicht nur bei letzter Frage
                        If HttpContext.Current.Request.Form("MatrixQuestion") <> "" Then
                            Dim matrixQuestion As New Obj(CInt(HttpContext.Current.Request.Form("MatrixQuestion")))
                            matrixQuestion.Delete()
                            mContainer.Questions = Nothing
                        End If

                    Case "DeleteAnswer"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(False)
                            End If

                        End If
                        If HttpContext.Current.Request.Form("ActiveAnswer") <> "" Then
                            Dim activeAntwort As New Obj(CInt(HttpContext.Current.Request.Form("ActiveAnswer")))
                            ' Matrix bookkeeping runs before the answer is deleted, using the
                            ' grandparent's question list and the parent question id.
                            If activeAntwort.Parent.Properties("MatrixID").Value <> "" Then
                                Me.DeleteMatrixAnswer(activeAntwort.Parent.Parent.Questions, activeAntwort.Parent.Id, activeAntwort.Id)
                            End If
                            activeAntwort.Delete()
                            mContainer.Questions = Nothing
                        End If


                    Case "CopyQuestion"
                        'kann sowohl in Weiterbildung/Form als auch auf "Befragungen" ausgel?st werden
                        If isForm Then
                            SaveQuestions()
                        Else
                            If mContainer.Questions.Count > 0 Then
                                SaveSurveyQuestions(False)
                            End If
                        End If
                        If HttpContext.Current.Request.Form("MatrixQuestion") <> "" Then
                            Dim question As New Obj(CInt(HttpContext.Current.Request.Form("MatrixQuestion")))
                            ' A question without a MatrixId becomes the head of a new matrix by
                            ' using its own id as MatrixId.
                            If question.Properties("MatrixId").Value = "" Then
                                question.Properties("MatrixId").Value = question.Id.ToString()
                            End If

                            question.Properties("MatrixRow").Value = "1"
                            ' MatrixRow is set on the original before Copy; the copy is then
                            ' renamed "question" plus its id and placed one position after the
                            ' original under this container.
                            Dim copiedQuestion As Obj = question.Copy
                            copiedQuestion.ObjName = "question" & copiedQuestion.Id
                            'sicherstellen dass kopierte frage am richtigen ort ist
                            copiedQuestion.GetRelationTo(mContainer.Id).Position = question.GetRelationTo(mContainer.Id).Position + 1
                            'sicherstellen dass kopierte frage richtige matrix order und latest question order hat
                            copiedQuestion.Properties("MatrixId").Value = question.Properties("MatrixId").Value
                            copiedQuestion.Properties("MatrixRow").Value = "1"

                            mContainer.Questions = Nothing
                        End If
                    Case "LoadContainerSet"
                        ' Lese ContainerSet ein...
                        If HttpContext.Current.Request.Form("ActiveObjectSet") <> "" Then
                            ' A non-negative result code selects a label, e.g. 2 gives key
                            ' "LoadDataMessage2"; a negative code leaves the message empty.
                            Dim resultCode As Integer = Utility.ImportData(Container, CInt(HttpContext.Current.Request.Form("ActiveObjectSet")), Container.LanguageCode, False)
                            Dim MessageString As String = ""
                            If Not resultCode < 0 Then
                                MessageString = CULabelling.getString("LoadDataMessage" & resultCode.ToString)
                            End If
                            ' Both the object-set id and the message are JavaScript-string-encoded
                            ' because they are inserted inside single-quoted literals.
                            Dim loadMessageScript As String = "ShowLoadContainerSetMessage('Mess" & HttpUtility.JavaScriptStringEncode(HttpContext.Current.Request.Form("ActiveObjectSet")) & "','" & HttpUtility.JavaScriptStringEncode(MessageString) & "')"
                            If Not Page Is Nothing Then
                                If Not Page.ClientScript Is Nothing Then
                                    Page.ClientScript.RegisterStartupScript(Me.GetType(), _
                                                                            "LoadMessage", _
                                                                            loadMessageScript, _
                                                                            True)
                                End If
                            Else
                                ' When this control has no Page, the script is registered on the
                                ' parent editor's page instead; without either, no message is
                                ' shown.
                                If Not ParentContainerUI Is Nothing AndAlso Not ParentContainerUI.Page Is Nothing AndAlso Not ParentContainerUI.Page.ClientScript Is Nothing Then

                                    ParentContainerUI.Page.ClientScript.RegisterStartupScript(ParentContainerUI.GetType(), _
                                                                            "LoadMessage", _
                                                                            loadMessageScript, _
                                                                            True)


                                End If

                            End If
                        End If

                    Case "Checkin"
                        'container hochladen

                        If Not isDeleted Then
                            ' Only the first file (1-based Item(1)) is checked in, and only if it
                            ' is checked out and the container was not deleted.
                            If Container.Files.Count > 0 Then
                                If Container.Files.Item(1).GetCubFile.IsCheckedOut Then
                                    Container.Files.Item(1).GetCubFile.Checkin()
                                End If
                            End If
                        End If

                        If ParentContainerUI IsNot Nothing Then
                            If Container.Parent.ClassId = CUClass.ObjectSet Then
                                Me.GoBackAfterEditEntryOfContainerSet(1)
                            End If
                        End If

                End Select

            End If


            Dim SaveContainerSetId As String = HttpContext.Current.Request.Form("SaveContainerSetId")
            ' Runs after the Select for any post with an ActiveContainer field; ToLower throws if
            ' the Event field is missing, so Event has to be posted together with ActiveContainer.
            Dim ContEvent As String = HttpContext.Current.Request.Form("Event").ToLower()

            If Not Me.SubContainerUI Is Nothing Then
                'Subcontainer liegt in einem anderen Panel/Div. 
                '=> wird mit weiteren Controls geladen, aber k?nnen nicht als ParentControlls ContainerEditor.Controls zugewiesen werden.
                '=> Sie m?ssen manuell mit OnPostBack aufgerufen werden.
                Me.SubContainerUI.ProcessPostBack()
            End If
            'wichtig! Wenn ein Containerset geladen wurde (load event von divparent) und hinzufuegen (add entry) geklickt wird  svo bleibt der Submit des parentsavecontainersetform um Eintrag zu speichern
            If ContEvent = "addentry" Then
                If Not Me.SubContainerUIList Is Nothing Then
                    For Each childContainerUI As ContainerEditor In Me.SubContainerUIList
                        ' The child whose container id matches the active id handles the entry;
                        ' otherwise a child whose object-set id equals SaveContainerSetId does. In
                        ' both cases the id of the newly inserted entry is recorded, and the loop
                        ' stops at the first match.
                        If childContainerUI.Container.Id = aktiverContainer Then
                            If Not childContainerUI.mObjectSetWebUI Is Nothing Then

                                childContainerUI.mObjectSetWebUI.ProcessPostBack(childContainerUI.mObjectSetWebUI.ObjectSet.Id)
                                EntryID_Inserted = childContainerUI.mObjectSetWebUI.ParentContainerUI.SubContainerUI.Container.Id
                            End If
                            Exit For
                        Else
                            If Not childContainerUI.mObjectSetWebUI Is Nothing Then
                                If SaveContainerSetId = childContainerUI.mObjectSetWebUI.ObjectSet.Id.ToString Then
                                    childContainerUI.mObjectSetWebUI.ProcessPostBack(childContainerUI.mObjectSetWebUI.ObjectSet.Id)
                                    EntryID_Inserted = childContainerUI.mObjectSetWebUI.ParentContainerUI.SubContainerUI.Container.Id
                                    Exit For
                                End If

                            End If

                        End If
                    Next

                End If

            End If


            If Not mObjectSetWebUI Is Nothing Then
                'Subcontainer liegt in einem anderen Panel/Div. 
                '=> wird mit weiteren Controls geladen, aber k?nnen nicht als ParentControlls ContainerEditor.Controls zugewiesen werden.
                '=> Sie m?ssen manuell mit OnPostBack aufgerufen werden.
                mObjectSetWebUI.ProcessPostBack(0)

                If EntryID_Inserted = 0 AndAlso Not mObjectSetWebUI.ParentContainerUI Is Nothing AndAlso Not mObjectSetWebUI.ParentContainerUI.SubContainerUI Is Nothing AndAlso Not mObjectSetWebUI.ParentContainerUI.SubContainerUI.Container Is Nothing Then
                    EntryID_Inserted = mObjectSetWebUI.ParentContainerUI.SubContainerUI.Container.Id
                End If

            End If

            ' The exact, case-sensitive "SaveClose" value returns a child editor to the container
            ' set view after saving.
            If Not ParentContainerUI Is Nothing AndAlso HttpContext.Current.Request.Form("Event") = "SaveClose" Then
                GoBackAfterEditEntryOfContainerSet(-1)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The form field "CT&lt;id&gt;RelId" carries the new position; an empty value or "0" means the
    ''' position was not moved.
    ''' </summary>
    Private Sub updatePosition()
        'Position nach oben und unten
        If HttpContext.Current.Request.Form("CT" & mContainer.Id & "RelId") <> "" And _
            HttpContext.Current.Request.Form("CT" & mContainer.Id & "RelId") <> "0" Then

            Dim rel As Relation
            ' The relation to the parent is looked up through the path: in async mode with more
            ' than two entries the next-to-last path id is used, otherwise the entry at mLevel -
            ' 1.
            If isAsync AndAlso Me.mPathArray.Length > 2 Then
                rel = mContainer.GetRelationTo(CType(Me.mPathArray(Me.mPathArray.Length - 2), Integer))
            Else
                rel = mContainer.GetRelationTo(CType(Me.mPathArray(Me.mLevel - 1), Integer))
            End If

            ' A RelationId of 0 means no relation was found; the lookup then falls back to the
            ' direct parent, or to the next-to-last path entry when this container is the last
            ' one.
            If rel.RelationId = 0 Then
                'Handelt es sich um eine Relation innerhalb eines Multipage-Delivery
                rel = mContainer.GetRelationTo(mContainer.ParentId)
                If mContainer.Id = Me.mPathArray(Me.mPathArray.Length - 1) Then
                    rel = mContainer.GetRelationTo(CType(Me.mPathArray(Me.mPathArray.Length - 2), Integer))
                End If

            End If


            Dim newPos As Integer
            ' A non-numeric value falls back to the current position, which leads to the early
            ' exit below with nothing changed.
            If Not Integer.TryParse(HttpContext.Current.Request.Form("CT" & mContainer.Id & "RelId"), newPos) Then
                newPos = rel.Position
            End If
            'Positionierung nur wenn in derselben web (multipage/contentlink) nach oben/unten verschoben wird
            If rel.ChildId <> mContainer.Id Then
                Exit Sub
            End If

            ' Positions are 1-based; zero or negative values become 1, e.g. "-2" moves the
            ' container to position 1.
            If newPos <= 0 Then
                newPos = 1
            End If
            If rel.Position = newPos Then
                'Not Position changed
                Exit Sub
            End If
            ' Changing Position on the relation saves the new order, and the registered script
            ' reloads the page so it is shown, e.g. field "3" with current position 5 moves the
            ' container to 3 and reloads.
            rel.Position = newPos
            Dim currentPage As System.Web.UI.Page = TryCast(HttpContext.Current.Handler, System.Web.UI.Page)
            If currentPage IsNot Nothing Then
                currentPage.ClientScript.RegisterClientScriptBlock(currentPage.GetType(), "reloadingPage", "window.location.href = window.location.href", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first name CUObjName1, CUObjName2, … not used by any child of CUObj; after each
    ''' clash the suffix goes up and all children are scanned again. Example: children "question1"
    ''' and "question2" give "question3", and only "question2" gives "question1".
    ''' </summary>
    Private Function CheckObjName(ByVal CUObjName As String, ByVal CUObj As Obj) As String
        Dim NEXArtikelOK As Boolean
        Dim Stringendung As Integer = 1
        Dim NEXFrageNeu As String = CUObjName & CStr(Stringendung)

        Do
            NEXArtikelOK = True
            For Each XContent As Obj In CUObj.Objects
                If XContent.ObjName = NEXFrageNeu Then
                    NEXArtikelOK = False
                    Stringendung = Stringendung + 1
                    NEXFrageNeu = CUObjName & CStr(Stringendung)
                    Exit For
                End If
            Next
        Loop Until NEXArtikelOK

        Return NEXFrageNeu
    End Function

    ''' <summary>
    ''' The workflow of the Save event is started only when one is assigned, which a workflow id
    ''' above 0 shows.
    ''' </summary>
    Public Sub CheckWorkflow()
        'Wenn der Saveevent startet, gelten kein automatischer Workflow...
        If mContainer.Events("Save").Workflow.Id > 0 Then
            mContainer.Events("Save").Workflow.Start()

        End If
    End Sub

    ''' <summary>
    ''' Delegates marking the object and everything under it as modified to
    ''' Utility.ChangeAllStatusToModified.
    ''' </summary>
    Public Shared Sub ChangeAllStatus(ByVal obj As Obj)
        Utility.ChangeAllStatusToModified(obj)
    End Sub

    ''' <summary>
    ''' Entries are linked through object sets rather than directly, so the status is set on the
    ''' ObjectSet parent's relation to the entry; only the first relation that is not yet Modified
    ''' is changed, Exit Sub leaves both loops, and if all are Modified nothing changes.
    ''' </summary>
    Public Shared Sub ChangeEntryStatus(ByVal obj As Obj)
        If UtilCommon.IsCUEntry(obj) Then
            'CUEntries werden nicht direkt mit dem Container verbunden, 
            'sondern ?ber eine neue Struktur (<<EntriesContainer>> -> <<Entries>> 
            Dim parentObject As Obj
            For Each parentObject In obj.GetParentObjects(CUClass.ObjectSet)
                For Each parentRelations As Relation In parentObject.ChildRelations
                    If parentRelations.ChildId = obj.Id AndAlso parentRelations.Status <> RelationStatus.Modified Then
                        parentRelations.Status = RelationStatus.Modified
                        Exit Sub
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing field; otherwise the object id stored on the field's "Value"
    ''' property is wrapped in an Obj and passed to UtilHistory for the container lookup.
    ''' </summary>
    Private Function GetParentContainer(ByVal field As Field) As Container
        If field Is Nothing Then
            Return Nothing
        End If
        Dim prop As CUProperty = field.Properties("Value")
        Return UtilHistory.GetParentContainer(New Obj(prop.ObjId))
    End Function

    ''' <summary>
    ''' Only the first Product or ProductDownloadType child is handled, and Exit For stops the loop
    ''' even when the form had no value for it. Fields are named "CT&lt;container
    ''' id&gt;XId&lt;object id&gt;", e.g. CT10XId55, and the options come from the same name with a
    ''' "txt_" prefix.
    ''' </summary>
    Public Sub SaveProduct()
        Dim sobj As Obj
        For Each sobj In mContainer.Objects
            If sobj.ClassId = CUClass.Product Or sobj.ClassId = CUClass.ProductDownloadType Then

                If Not HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & sobj.Id) Is Nothing Then
                    sobj.Properties("Value").Value = HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & sobj.Id)
                    sobj.Properties("Options").Value = HttpContext.Current.Request.Form("txt_CT" & mContainer.Id & "XId" & sobj.Id)
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only containers whose ContainerType is "3" are handled; for them every Author, BlogTag and
    ''' Theme child takes its value from the form when the field was posted, missing fields keep
    ''' their stored value, and UpdateBlogSettings runs afterwards.
    ''' </summary>
    Public Sub SaveBlogSettings()
        If mContainer.Properties("ContainerType").Value <> "3" Then
            Exit Sub
        End If

        For Each sobj As Obj In mContainer.Objects

            If sobj.ClassId = CUClass.Author OrElse _
                sobj.ClassId = CUClass.BlogTag OrElse _
                sobj.ClassId = CUClass.Theme Then

                Dim formBlogSettings As String = HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & sobj.Id)
                If Not formBlogSettings Is Nothing Then
                    sobj.Properties("Value").Value = formBlogSettings
                End If
            End If
        Next
        BlogUtil.UpdateBlogSettings(mContainer)
    End Sub


End Class
