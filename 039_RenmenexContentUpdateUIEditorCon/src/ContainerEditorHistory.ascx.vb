Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Text
Imports System.IO
Imports Renmenex.ContentUpdate
Imports System.ComponentModel
Imports Renmenex.Contact

''' <summary>
''' Editor control that renders one level of a container tree as a snapshot tied to TimestampId,
''' showing child objects that still exist or were deleted. LoadData must run before Render.
''' LoadData picks the container from OpenPath at index Level. It then builds a chain of nested
''' ContainerEditorHistory instances through SubContainerUI and ParentContainerUI, one per level.
''' Render writes the tab bar for every level and the editable body for the active one. It then
''' recurses into SubContainerUI, so one Render call on the root emits the whole open path.
''' </summary>
<ToolboxData("<{0}:ContainerEditor runat=server></{0}:ContainerEditor>")> _
Public Class ContainerEditorHistory

	Inherits ContainerEditor

       ''' <summary>
       ''' Backed by the session under a fixed key, so every instance in the same session reads and
       ''' writes the same value. When nothing has been stored yet the getter returns 0 rather than
       ''' failing on the conversion.
       ''' </summary>
       Public Property EntryID_Inserted() As Integer
           Get
               If HttpContext.Current.Session("_EntryID_Inserted_") Is Nothing Then
                   Return 0
               End If
               Return Convert.ToInt32(HttpContext.Current.Session("_EntryID_Inserted_"))
           End Get
           Set(ByVal value As Integer)
               HttpContext.Current.Session("_EntryID_Inserted_") = value
           End Set
       End Property


	''' <summary>
	''' The container this level displays. It is either assigned from outside before LoadData or
	''' chosen there from mContainers, and the workflow editor, the tabs and the body all read from
	''' it.
	''' </summary>
	Private mContainer As Container

	''' <summary>
	''' Sibling containers at this level. LoadData searches them for the id named in the path, and
	''' LoadContainerTabs turns each visible one into a tab.
	''' </summary>
	Private mContainers As Containers
	''' <summary>
	''' Dash-separated chain of container ids, for example "0-12-30". Element mLevel is the id
	''' expected at this level and the elements before it are the ancestors. LoadData may append the
	''' chosen id when the path does not name one yet.
	''' </summary>
	Private mOpenPath As String
	''' <summary>
	''' Depth of this editor in the chain, 1 for the root. It indexes mPathArray directly, so with
	''' path "0-12-30" level 1 looks for 12 and level 2 looks for 30. Element 0 is always a prefix
	''' above the first level.
	''' </summary>
	Private mLevel As Integer
	''' <summary>
	''' Written verbatim into the output before any container markup at the start of Render.
	''' </summary>
	Private mStartWorkflow As String
	''' <summary>
	''' Editor for the container's object sets. It is created by LoadData only when the container
	''' has object sets, and Render draws it below the body.
	''' </summary>
	Private mObjectSetWebUI As ObjectSetEditorHistory
	''' <summary>
	''' Split form of mOpenPath, kept in step with it each time LoadData changes the path.
	''' </summary>
	Private mPathArray() As String
	''' <summary>
	''' Created lazily by the WorkflowWebUI getter, so the Save workflow is only loaded when the
	''' active body is actually rendered.
	''' </summary>
	Private mWorkflowWebUI As WorkflowEditor
	''' <summary>
	''' True only for the deepest open level. LoadData sets it first and clears it again once a
	''' sub-container editor exists, and a child that finds its container deactivates its parent.
	''' </summary>
	Private misActive As Boolean
	''' <summary>
	''' One-row table of tabs filled by LoadContainerTabs during Render and then rendered into the
	''' output.
	''' </summary>
	Private mTabBarTable As New Table
	''' <summary>
	''' Current request path and query with the open path cut back to the parent level. It is
	''' computed in LoadData.
	''' </summary>
	Private mCancelUrl As String
       Private hasChanged As Boolean = False
       ''' <summary>
       ''' Point in history that all loads of deleted objects use. It stays Integer.MaxValue when
       ''' the caller never sets it, and LoadData copies it to every child editor.
       ''' </summary>
       Private mTimestampId As Integer = Integer.MaxValue

	''' <summary>
	''' Link to the editor one level up. Render uses its presence to decide whether to show the
	''' Position field, and LoadData deactivates it once this level has been resolved.
	''' </summary>
	Public ParentContainerUI As ContainerEditorHistory
	''' <summary>
	''' Editor for the next level down. LoadData creates it when the chosen container has
	''' sub-containers, and Render renders it inside this level's body div.
	''' </summary>
	Public SubContainerUI As ContainerEditorHistory

       Property Container() As Container
           Get
               Return mContainer
           End Get
           Set(ByVal value As Container)
               mContainer = value
           End Set
       End Property

       Property Containers() As Containers
           Get
               Return mContainers
           End Get
           Set(ByVal value As Containers)
               mContainers = value
           End Set
       End Property

       Property WorkflowWebUI() As WorkflowEditor
           Get
               ' Lazy creation assumes mContainer is already set and has a "Save" event. The new
               ' editor takes the current active flag and loads its data immediately.
               If mWorkflowWebUI Is Nothing Then
                   mWorkflowWebUI = New WorkflowEditor
                   mWorkflowWebUI.Workflow = mContainer.Events("Save").Workflow()
                   mWorkflowWebUI.isActive = misActive
                   mWorkflowWebUI.LoadData()
               End If
               Return mWorkflowWebUI
           End Get
           Set(ByVal value As WorkflowEditor)
               mWorkflowWebUI = value
           End Set
       End Property

       Property OpenPath() As String
           Get
               Return mOpenPath
           End Get
           Set(ByVal value As String)
               mOpenPath = value
           End Set
       End Property

       Property Level() As Integer
           Get
               Return mLevel
           End Get
           Set(ByVal value As Integer)
               mLevel = value
           End Set
       End Property

       Property IsActive() As Boolean
           Get
               Return misActive
           End Get
           Set(ByVal value As Boolean)
               ' Keeps an already created workflow editor in step. If none exists yet, the getter
               ' will copy misActive when it creates one.
               misActive = value
               If mWorkflowWebUI IsNot Nothing Then mWorkflowWebUI.isActive = value
           End Set
       End Property

       Property TimestampId() As Integer
           Get
               Return mTimestampId
           End Get
           Set(ByVal value As Integer)
               ' Render copies this onto the Container, and LoadData passes it to the
               ' sub-container and object-set editors.
               mTimestampId = value
           End Set
       End Property

       ''' <summary>
       ''' UI language id as text. Render sets it at the start, with "0" as the fallback.
       ''' GenerateLastUserInfo converts it back to an integer, so that function depends on Render
       ''' having run first.
       ''' </summary>
       Private MaskLanguage As String

       ''' <summary>
       ''' Passed down to sub-container editors in LoadData and again in Render when a child has
       ''' none of its own.
       ''' </summary>
       Public PagerParameters As PagerParameterCollection

       ''' -----------------------------------------------------------------------------
       ''' <summary>
       ''' Display the ContainerEditor.
       ''' </summary>
       ''' -----------------------------------------------------------------------------
       Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
           ' Render runs everything inside one Try. Any exception, including the
           ' ArgumentNullException for a missing writer, is logged by the Catch at the end and
           ' never reaches the caller, and markup already written stays in the output. The outer
           ' div and the tab bar are drawn for every level. The fields, workflow, questions,
           ' object sets and info list appear only when IsActive, and the sub-container is always
           ' rendered last, inside the body div.
           Dim blnHasParent As Boolean
           Dim relation As Relation
           Dim usedChildObjects As List(Of Integer)
           Dim sortChilds As SortedList(Of String, Obj)
           Dim availableDeletedChilds As SortedList(Of String, Obj)
           Try
               ' Only nested levels have a parent editor, and only they get the Position input
               ' further down, because that needs the parent id taken from the path.
               blnHasParent = False
               If Not ParentContainerUI Is Nothing Then
                   blnHasParent = True
               End If

               ' "0" stays in place if reading the identity's UI language throws, because the
               ' exception is swallowed. The labelling then uses language 0.
               MaskLanguage = "0"
               Try
                   MaskLanguage = Identity.UILanguageId.ToString()
               Catch generatedExceptionName As Exception
               End Try
               CULabelling = New Renmenex.Labelling.Labelling(CType(MaskLanguage, Integer))

               ' This check runs after the labelling is built. Because it sits inside the outer
               ' Try, the exception it throws is caught and logged like any other.
               If writer Is Nothing Then
                   Throw New ArgumentNullException("writer")
               End If

               writer.Write(mStartWorkflow)
               If Not Me.Container Is Nothing And IsVisible Then
                   ' Stamps the container with this editor's timestamp before any of its children
                   ' are rendered.
                   Me.Container.TimestampId = TimestampId

                   writer.WriteBeginTag("div")

                   ' Four CSS classes come from the pair of root-or-nested and active-or-passive.
                   ' For example, level 1 active gives CUContainerRootActive and level 3 passive
                   ' gives CUContainerPassive.
                   If mLevel = 1 Then
                       If IsActive Then
                           writer.WriteAttribute("class", "CUContainerRootActive")
                       Else
                           writer.WriteAttribute("class", "CUContainerRootPassive")
                       End If
                   Else
                       If IsActive Then
                           writer.WriteAttribute("class", "CUContainerActive")
                       Else
                           writer.WriteAttribute("class", "CUContainerPassive")
                       End If
                   End If

                   ' Gives each container block a unique element id such as "Container42", built
                   ' from the container id.
                   writer.WriteAttribute("id", "Container" & Me.Container.Id)
                   writer.WriteLine(">"c)

                   ' Every Indent increment here is matched by a decrement near the end of the
                   ' method, so the nesting of the written HTML stays balanced.
                   writer.Indent += 1

                   ' Must run before the table is rendered, because it fills mTabBarTable from the
                   ' current container and siblings.
                   LoadContainerTabs()

                   mTabBarTable.RenderControl(writer)

                   writer.WriteBeginTag("div")
                   writer.WriteAttribute("class", "CUContainerBody")
                   writer.WriteLine(">"c)

                   writer.Indent += 1

                   ' Passive levels skip the whole body, so a parent level shows only its tabs
                   ' wrapped around the child editor.
                   If IsActive Then
                       ' These three hidden fields post the open path and the active container id
                       ' back with the form. ActiveObjectSet always starts empty.
                       writer.WriteBeginTag("input")
                       writer.WriteAttribute("name", "Path")
                       writer.WriteAttribute("type", "hidden")
                       writer.WriteAttribute("value", mOpenPath)
                       writer.WriteLine(" />")
                       writer.WriteBeginTag("input")
                       writer.WriteAttribute("name", "ActiveContainer")
                       writer.WriteAttribute("type", "hidden")
                       writer.WriteAttribute("value", mContainer.Id.ToString())
                       writer.WriteLine(" />")
                       writer.WriteBeginTag("input")
                       writer.WriteAttribute("name", "ActiveObjectSet")
                       writer.WriteAttribute("type", "hidden")
                       writer.WriteAttribute("value", "")
                       writer.WriteLine(" />")


                       writer.WriteBeginTag("table")
                       writer.WriteAttribute("cellspacing", "0")
                       writer.WriteAttribute("cellpadding", "0")
                       writer.Write(">"c)
                       writer.WriteLine()

                       writer.Indent += 1

                       ' Replaced straight away by the helper's result. Only children whose ids
                       ' appear in that list pass the filter below.
                       usedChildObjects = New List(Of Integer)
                       usedChildObjects = UtilHistory.GetExistedChildObjects(Me.Container)

                       sortChilds = New SortedList(Of String, Obj)

                       For Each relation In Me.Container.ChildRelations
                           ' SortedList orders entries by this string key, so render order follows
                           ' how the helper turns position and child id into text. For example,
                           ' two children at the same position still get distinct keys because the
                           ' child id is part of the key.
                           Dim key As String = UtilHistory.GetSafeNumberSortedInString(relation.Position, relation.ChildId)
                           ' Only the first relation with a given key is kept. A later one with
                           ' the same key is logged and left out.
                           If Not sortChilds.ContainsKey(key) Then
                               If usedChildObjects.Contains(relation.ChildId) Then
                                   sortChilds.Add(key, relation.ChildObj)

                               End If
                           Else
                               ' ERROR: add duplicaet key!
                               Utility.LogDev("EditorControls.ContainerEditor", "Render", "ContainerEidtor.vb", "key:" & relation.Position, "Key alredy exists")
                           End If


                       Next

                       ' Deleted children available at this timestamp are merged into the same
                       ' sorted list. Where a key is already taken by a live child, the live one
                       ' stays and the deleted one is silently skipped.
                       availableDeletedChilds = New SortedList(Of String, Obj)
                       availableDeletedChilds = UtilHistory.GetAvailableDeletedChildObjects(Me.Container)
                       For Each k As String In availableDeletedChilds.Keys()
                           If Not sortChilds.ContainsKey(k) Then
                               sortChilds.Add(k, availableDeletedChilds(k))
                           Else
                               ' ERROR: add duplicaet key!
                           End If
                       Next
                       ' Each child's class id picks its row renderer. ObjectSet and class id 8
                       ' fall into a case with no body, and any other class id matches no case, so
                       ' neither produces a row here.
                       For Each obj As Obj In sortChilds.Values
                           Select Case obj.ClassId
                               Case CUClass.Field
                                   RenderFieldItem(writer, obj)
                               Case CUClass.DateField
                                   RenderDateFieldItem(writer, obj)
                               Case CUClass.Link
                                   RenderLinkItem(writer, obj)
                               Case CUClass.File
                                   RenderFileItem(writer, obj)
                               Case CUClass.Image
                                   RenderImageItem(writer, obj)
                               Case CUClass.ObjectSet, 8
                           End Select
                       Next

                       If blnHasParent Then
                           ' mPathArray(mLevel - 1) is the parent's id. With path "0-12-30" at
                           ' level 2 that is 12, and its relation's Position fills an input named
                           ' like "CT30RelId".
                           relation = Me.Container.GetRelationTo(CType(mPathArray(mLevel - 1), Integer))
                           writer.WriteFullBeginTag("tr")
                           writer.WriteBeginTag("td")
                           writer.WriteAttribute("class", "FieldCaption")
                           writer.Write(">"c)
                           writer.Write(CULabelling.getString("PositionLabel"))
                           writer.WriteEndTag("td")
                           writer.WriteFullBeginTag("td")
                           writer.WriteBeginTag("input")
                           writer.WriteAttribute("name", "CT" & Me.Container.Id & "RelId")
                           writer.WriteAttribute("type", "text")
                           writer.WriteAttribute("size", "3")
                           writer.WriteAttribute("value", relation.Position.ToString())
                           writer.WriteLine(" />")
                           writer.WriteEndTag("td")
                           writer.WriteEndTag("tr")
                           writer.WriteLine()
                       End If

                       writer.Indent -= 1
                       writer.WriteEndTag("table")
                       writer.WriteLine()

                       ' Drawn after the field table and before the questions, using the editor
                       ' the WorkflowWebUI getter creates on first use.
                       WorkflowWebUI.RenderEditor(writer)

                       ' isForm is set by LoadData when the container is a Form. Forms always get
                       ' the form-field editor, while other containers get the survey list only if
                       ' they actually have questions.
                       If isForm Then
                           QuestionList(Me.Container.Questions, writer)


                       Else
                           'if polls, then show the questions list
                           If Me.Container.Questions.Count > 0 Then
                               SurveyQuestionList(Me.Container.Questions, writer)
                           End If
                       End If

                       'show objectsets below the editor
                       If Not mObjectSetWebUI Is Nothing Then
                           ' Object sets are drawn inside the active body, after the questions.
                           mObjectSetWebUI.RenderControl(writer)
                       End If

                       writer.WriteBeginTag("div")
                       writer.WriteAttribute("class", "CUContainerInfo")
                       writer.WriteLine(">"c)
                       writer.Indent += 1
                       writer.WriteBeginTag("ol")
                       writer.WriteLine(">"c)

                       ' Each info line appears only when its value is non-empty, so the ol can be
                       ' empty.
                       If Me.Container.Modified <> "" Then
                           writer.WriteFullBeginTag("li")
                           writer.Write(CULabelling.getString("ModifiedLabel") & ":" & Me.Container.Modified)
                           writer.WriteEndTag("li")
                       End If
                       If Me.Container.LastUserName <> "" Then
                           writer.WriteFullBeginTag("li")
                           Dim strConfig As String = Utility.GetSettingValue("ObjectLastUserProfilInfo")
                           ' The setting is accepted as "1" or as "true" in any letter case. When
                           ' it is on, the last user's name becomes the profile popup built by
                           ' GenerateLastUserInfo; otherwise the plain name is written.
                           If strConfig.Equals("1") Or strConfig.Equals("true", StringComparison.CurrentCultureIgnoreCase) Then
                               writer.Write(" " & CULabelling.getString("LastUserLabel") & ": " & GenerateLastUserInfo(Me.Container.LastUserName, Me.Container.LastUserId))
                           Else
                               writer.Write(" " & CULabelling.getString("LastUserLabel") & ": " & Me.Container.LastUserName)
                           End If
                           writer.WriteEndTag("li")
                       End If

                       writer.WriteEndTag("ol")
                       writer.WriteLine()
                       writer.Indent -= 1
                       writer.WriteEndTag("div")
                       writer.WriteLine()

                   End If

                   If Not SubContainerUI Is Nothing Then

                       ' Copied on every render, so the child always shows this level's current
                       ' Newsletter value, not the one it had when LoadData ran.
                       SubContainerUI.Newsletter = Me.Newsletter

                       If Not SubContainerUI.isDeleted Then
                           ' The parent's pager parameters are used only if the child has none of
                           ' its own.
                           If SubContainerUI.PagerParameters Is Nothing Then SubContainerUI.PagerParameters = Me.PagerParameters
                           SubContainerUI.RenderControl(writer)
                       End If
                   End If

                   ' Closes the body div, so the sub-container editor rendered just above ends up
                   ' inside this level's body even when this level is passive.
                   writer.Indent -= 1
                   writer.WriteEndTag("div")
                   writer.WriteLine()


                   writer.Indent -= 1
                   writer.WriteEndTag("div")
                   writer.WriteLine()

               End If

           Catch ex As Exception
               ' The catch-all keeps a failure at one level from propagating. The page then gets
               ' whatever partial markup was written before the exception.
               Utility.LogDev("EditorControls.ContainerEditor", "Render.Catch", "ContainerEidtor.vb", "", ex.ToString())
           End Try
       End Sub

#Region "Util"
       ''' <summary>
       ''' Looks at the second-to-last element of the open path, which is the parent of the current
       ''' container. For "0-12-30" that is 12. The result is False only when that parent is an
       ''' ObjectSet. A path with one element, an empty path or no path gives True, and a
       ''' non-numeric element parses to 0.
       ''' </summary>
       Private Function IsShowDeleteCopyNewsletter() As Boolean
           Dim Visible As Boolean = True

           If mOpenPath IsNot Nothing AndAlso mOpenPath.Length > 0 Then
               Dim pathArray() As String = Split(mOpenPath, "-")
               If pathArray.Length > 1 Then
                   Dim n As Integer = 0
                   Integer.TryParse(pathArray(UBound(pathArray) - 1), n)
                   Dim parent As New Obj(n)

                   If parent.ClassId = CUClass.ObjectSet Then
                       Visible = False
                   End If
               End If
           End If
           Return Visible
       End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Load the ContainerEditor.
	''' </summary>
	''' -----------------------------------------------------------------------------
       Public Overrides Sub LoadData(Optional ByVal PreOpen As Boolean = False)
           ' PreOpen counts as already loaded, which suppresses the fallback choice of a default
           ' container below.
           Dim blnisLoaded As Boolean = PreOpen
           Dim sSeparators As String = "-"
           Dim cSeparator As Char() = sSeparators.ToCharArray()

           ' mOpenPath must be set before LoadData; Split cannot run on Nothing. For "0-12-30" the
           ' result is three elements.
           mPathArray = mOpenPath.Split(cSeparator)

           ' Starts as active; cleared again below once a sub-container editor has been created.
           IsActive = True

           If mContainer Is Nothing Then

               ' Searches the siblings for the id at this level's path position. CType throws if
               ' that element is not numeric, for example on an empty path segment.
               If mLevel < mPathArray.Length Then
                   For Each containerObj As Container In mContainers
                       If containerObj.Id = CType(mPathArray(mLevel), Integer) Then
                           mContainer = containerObj
                           blnisLoaded = True
                           Exit For
                       End If
                   Next
               End If
           Else
               blnisLoaded = True
           End If

           ' Reached only when neither the path nor the caller supplied a container. The first
           ' sibling (collection index 1) is the default, and the branches below may replace it.
           If Not blnisLoaded AndAlso mContainers.Count > 0 Then
               mContainer = mContainers(1)

               ' When the default is a type "1" container without children and there are siblings,
               ' the first type "1" sibling that has children is chosen instead. If none has
               ' children, the first sibling stays selected.
               If mContainers.Count > 1 AndAlso mContainer.Properties("ContainerType").Value = "1" AndAlso mContainer.Containers.Count = 0 Then
                   'ContainerTyp 1 = Platzhalter
                   'Eine Startseite weglassen, wenn noch weitere Seiten im Baum existieren
                   For Each Seite As Container In mContainers
                       If Seite.Properties("ContainerType").Value = "1" AndAlso Seite.Containers.Count > 0 Then
                           mContainer = Seite
                           Exit For
                       End If
                   Next
               ElseIf mContainers.Count > 1 AndAlso mContainer.Containers.Count = 0 Then
                   'Eine Startseite weglassen, wenn noch weitere Seiten im Baum existieren
                   For Each Seite As Container In mContainers
                       'eine Startseite weglassen, die versteckt ist
                       If Not Seite.Properties("visible").Value = "hidden" Then
                           mContainer = Seite
                           Exit For
                       End If
                   Next
               End If

               mPathArray = mOpenPath.Split(cSeparator)

               ' The chosen id is appended when it is not already in the path, so "0-12" becomes
               ' "0-12-30" and the tab links and child levels see the complete path. The test
               ' searches the whole array, not just this level's position.
               If Array.IndexOf(mPathArray, mContainer.Id.ToString) < 0 Then
                   mOpenPath = mOpenPath + "-" + mContainer.Id.ToString
                   mPathArray = mOpenPath.Split(cSeparator)
               End If
           Else
               ' This branch also runs when nothing was loaded but the sibling list is empty. In
               ' both cases the parent level is no longer the active one.
               If Not ParentContainerUI Is Nothing Then ParentContainerUI.IsActive = False
           End If

           mCancelUrl = HttpContext.Current.Request.Url.PathAndQuery
           If Not mCancelUrl Is Nothing Then
               ' Replaces the open path in the URL with its first mLevel - 1 elements. At level 2
               ' with "0-12-30" that is "0", and at level 1 it is an empty string, because
               ' String.Join with a count of 0 returns empty.
               mCancelUrl = mCancelUrl.Replace(mOpenPath, String.Join("-", mPathArray, 0, mLevel - 1))
           End If
           ' This is reached with no sibling list only when a Container was assigned beforehand.
           ' Wrapping that container alone lets LoadContainerTabs still draw a single tab for it.
           If mContainers Is Nothing Then
               mContainers = New Containers
               mContainers.AddObj(Me.Container.ObjName, Me.Container)
           End If

           If Not mContainer Is Nothing Then

               ' Once set, isForm is never set back to False here, and it is handed down to every
               ' sub-container editor.
               If mContainer.ClassId = CUClass.Form Then isForm = True

               If mContainer.Containers.Count > 0 Then
                   ' The child editor inherits the path, labelling, form flag, pager, newsletter
                   ' and timestamp. Its own LoadData then recurses further until a level has no
                   ' sub-containers, which builds the whole chain in one call.
                   SubContainerUI = New ContainerEditorHistory

                   SubContainerUI.Containers = mContainer.Containers
                   SubContainerUI.Level = mLevel + 1
                   SubContainerUI.OpenPath = mOpenPath
                   SubContainerUI.CULabelling = CULabelling
                   SubContainerUI.ParentContainerUI = Me
                   SubContainerUI.isForm = isForm

                   SubContainerUI.PagerParameters = Me.PagerParameters
                   SubContainerUI.Newsletter = Me.Newsletter

                   SubContainerUI.TimestampId = TimestampId

                   SubContainerUI.LoadData(False)

                   ' A level that has a child editor is never the active one, so only the deepest
                   ' level renders its body.
                   IsActive = False
               End If
               If mContainer.ObjectSets.Count > 0 Then

                   ' Set up like the sub-container editor, one level deeper and with the same
                   ' path, labelling and timestamp. Its LoadData runs right away.
                   mObjectSetWebUI = New ObjectSetEditorHistory
                   mObjectSetWebUI.ObjectSets = mContainer.ObjectSets
                   mObjectSetWebUI.Level = mLevel + 1
                   mObjectSetWebUI.OpenPath = mOpenPath
                   mObjectSetWebUI.ParentContainerUI = Me
                   mObjectSetWebUI.CULabelling = CULabelling

                   mObjectSetWebUI.TimestampId = TimestampId

                   mObjectSetWebUI.LoadData()
               End If
           End If
           ' When no live container was found, or the found one has id 0, the last path element is
           ' loaded as a deleted container at TimestampId. For "0-12-30" that is 30. Split always
           ' returns at least one element, so the length test always passes, and CType throws on a
           ' non-numeric last element.
           If (mContainer Is Nothing OrElse mContainer.Id = 0) And mPathArray.Length > 0 Then
               If mContainer Is Nothing Then mContainer = New Container
               mContainer.LoadDeleted(CType(mPathArray(mPathArray.Length - 1), Integer), TimestampId)
           End If
       End Sub

       ''' <summary>
       ''' Returns the base name with the smallest counter from 1 up that no child of CUObj already
       ''' uses. For example, with children Answer1 and Answer2, the base "Answer" gives "Answer3".
       ''' After each clash the scan starts over from the first child.
       ''' </summary>
       Private Function CheckObjName(ByVal CUObjName As String, ByVal CUObj As Obj) As String

           Dim objNameOK As Boolean
           Dim CUObjCount As Integer = 1
           Dim CUObjNameNew As String = CUObjName & CUObjCount

           Do
               objNameOK = True
               For Each CUChildObj As Obj In CUObj.Objects
                   If CUChildObj.ObjName = CUObjNameNew Then
                       objNameOK = False
                       CUObjCount = CUObjCount + 1
                       CUObjNameNew = CUObjName & CUObjCount
                       Exit For
                   End If
               Next
           Loop Until objNameOK
           Return CUObjNameNew
       End Function

       ''' <summary>
       ''' Turns server-tag delimiters into code tags and replaces character code 150 with the ndash
       ''' entity. Nothing else in the string changes.
       ''' </summary>
       Private Function CleanUp(ByVal value As String) As String
           value = value.Replace("<%", "<code>")
           value = value.Replace("%>", "</code>")
           value = value.Replace(Chr(150), "&ndash;")
           Return value

       End Function

       ''' <summary>
       ''' Replaces only the lowercase accented letters listed with ASCII, and removes apostrophes,
       ''' dots, spaces, slashes and asterisks. For example, "Büro 2.0" becomes "Buero20", while
       ''' uppercase accented letters are left as they are.
       ''' </summary>
       Private Function CleanUpObjName(ByVal value As String) As String
           value = value.Replace("ä", "ae")
           value = value.Replace("ö", "oe")
           value = value.Replace("ü", "ue")
           value = value.Replace("é", "e")
           value = value.Replace("à", "a")
           value = value.Replace("è", "e")
           value = value.Replace("'", "")
           value = value.Replace(".", "")
           value = value.Replace(" ", "")
           value = value.Replace("/", "")
           value = value.Replace("*", "")

           Return value

       End Function

#End Region

       ''' <summary>
       ''' Returns either the bare username or an anchor followed by a hidden panel with up to three
       ''' sections: person, address and contact. The bare name is returned when the contact id
       ''' finds no contact or when all three sections would be empty. Language-dependent lookups
       ''' use MaskLanguage, so Render must have set it first.
       ''' </summary>
       Private Function GenerateLastUserInfo(ByVal username As String, ByVal contactId As Integer) As String
           Dim content As New StringBuilder
           Dim objContact As New Contact.Contact(contactId.ToString)
           Dim displayInfo As New StringBuilder

           ' When contactId not exist.
           If String.IsNullOrEmpty(objContact.ContactID) Then Return username

           Dim iSalutationId As Integer = 0
           ' Non-numeric ids in the contact record parse to 0. The emptiness checks below treat 0
           ' the same as missing text.
           Integer.TryParse(objContact.SalutationID, iSalutationId)
           Dim iCountryCode As Integer = 0
           Integer.TryParse(objContact.CountryCode, iCountryCode)
           Dim iRegionID As Integer = 0
           Integer.TryParse(objContact.RegionID, iRegionID)

           Dim objSal As New Contact.Salutation()
           objSal.LanguageID = CType(MaskLanguage, Integer)
           objSal.ID = iSalutationId
           ' Käme was in Gesellschaft, Nachname, Vorname, Anrede, Berufsbezeichnung rein, dann
           ' wird die linke Spalte von a rangezeigt mit der Überschrift "Person"
           Dim hasPersonalInfo As Boolean = True
           ' Personal info counts as empty only when company, surname, first name and job are all
           ' empty and the salutation is either unset (id 0 or below) or has no text.
           If (String.IsNullOrEmpty(objContact.Company) And String.IsNullOrEmpty(objContact.SurName) And String.IsNullOrEmpty(objContact.FirstName) And String.IsNullOrEmpty(objContact.Job) And (iSalutationId <= 0 Or String.IsNullOrEmpty(objSal.SalutationText))) Then
               hasPersonalInfo = False
           End If

           Dim objCountry As New Contact.Country()
           objCountry.ID = iCountryCode
           objCountry.LanguageID = CType(MaskLanguage, Integer)
           ' Country and region are loaded in the UI language so their names can be shown. An id
           ' of 0 counts as empty in the check below.
           objCountry.Load()
           Dim objRegion As New Contact.Region()
           objRegion.ID = iRegionID
           objRegion.LanguageID = CType(MaskLanguage, Integer)
           objRegion.Load()
           Dim hasAdress As Object = True
           ' The address section is shown when any single address line, post box, city, postal
           ' code, district, country name or region name is present.
           If (String.IsNullOrEmpty(objContact.Address1) And String.IsNullOrEmpty(objContact.Address2) And String.IsNullOrEmpty(objContact.PostBox) And String.IsNullOrEmpty(objContact.City) And String.IsNullOrEmpty(objContact.PostalCode) And String.IsNullOrEmpty(objContact.District) And (iCountryCode <= 0 Or String.IsNullOrEmpty(objCountry.CountryName)) And (iRegionID <= 0 Or String.IsNullOrEmpty(objRegion.RegionName))) Then
               hasAdress = False
           End If

           Dim hasContactInfo As Object = True
           If (String.IsNullOrEmpty(objContact.Phone) And String.IsNullOrEmpty(objContact.Email)) Then
               hasContactInfo = False
           End If
           ' With nothing to show in any section, the caller just gets the plain name and no popup
           ' markup.
           If hasAdress = False And hasContactInfo = False And hasPersonalInfo = False Then Return username
           Dim objLab As New Contact.Labelling(CType(MaskLanguage, Integer))

           ' The username becomes the anchor text. The panel after it starts with display:none, so
           ' it takes no space until something changes that style.
           displayInfo.AppendFormat("<a id=""ContactUsername"" href=""#"">{0}</a>", username)
           displayInfo.AppendLine("<div class=""CUContainerBody"" id=""ProfilePanel"" style=""display:none"">")

           If hasPersonalInfo Then
               displayInfo.AppendLine("            <div ID=""pnlPerson"" class=""PartS"">")
               displayInfo.AppendFormat("              <h2 id=""PersonTitleLabel"" >{0}</h2>", objLab.GetString("pnlPerson"))
               displayInfo.AppendLine("                <table class=""InfoTable"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
               ' Each row comes from WriteContactProperty, which HTML-encodes the value but not
               ' the label. Empty values produce no row.
               If Not String.IsNullOrEmpty(objContact.Company) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("Company"), objContact.Company))
               If Not String.IsNullOrEmpty(objSal.SalutationText) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("SalutationID"), objSal.SalutationText))
               If Not String.IsNullOrEmpty(objContact.SurName) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("SurName"), objContact.SurName))
               If Not String.IsNullOrEmpty(objContact.FirstName) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("FirstName"), objContact.FirstName))
               If Not String.IsNullOrEmpty(objContact.Job) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("adrJob"), objContact.Job))

               displayInfo.AppendLine("                </table>")
               displayInfo.AppendLine("            </div>")
           End If

           If hasAdress Then
               displayInfo.AppendLine("            <div ID=""pnlAddress"" class=""PartS"">")
               displayInfo.AppendFormat("                <h2 id=""AddressTitleLabel"">{0}</h2>", objLab.GetString("pnlAddress"))
               displayInfo.AppendLine("                <table class=""InfoTable"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
               If Not String.IsNullOrEmpty(objContact.Address1) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("Address1"), objContact.Address1))
               If Not String.IsNullOrEmpty(objContact.Address2) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("Address2"), objContact.Address2))
               If Not String.IsNullOrEmpty(objContact.PostBox) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("PostBox"), objContact.PostBox))
               If Not String.IsNullOrEmpty(objCountry.CountryName) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("CountryCode"), objCountry.CountryName))
               If Not String.IsNullOrEmpty(objContact.PostalCode) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("PostalCode"), objContact.PostalCode))
               If Not String.IsNullOrEmpty(objContact.City) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("City"), objContact.City))
               If Not String.IsNullOrEmpty(objRegion.RegionName) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("Region"), objRegion.RegionName))
               If Not String.IsNullOrEmpty(objContact.District) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("adrDistrict"), objContact.District))
               displayInfo.AppendLine("                </table>")
               displayInfo.AppendLine("            </div>")
           End If

           If hasContactInfo Then
               displayInfo.AppendLine("            <div ID=""pnlContact"" class=""PartS"">")
               displayInfo.AppendFormat("              <h2 id=""ContactTitleLabel"">{0}</h2>", objLab.GetString("pnlContact"))
               displayInfo.AppendLine("                <table class=""InfoTable"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
               If Not String.IsNullOrEmpty(objContact.Phone) Then displayInfo.AppendLine(WriteContactProperty(objLab.GetString("Phone"), objContact.Phone))
               ' Email is the only row built inline, because its value is shown as a mailto link.
               ' The encoded address serves as both the href target and the visible text.
               If Not String.IsNullOrEmpty(objContact.Email) Then displayInfo.AppendLine(String.Format("<tr><td width=""110"">{0}</td><td><a href=""mailto:{1}"">{1}</a></td></tr>", objLab.GetString("Email"), HttpUtility.HtmlEncode(objContact.Email)))
               displayInfo.AppendLine("                </table>")
               displayInfo.AppendLine("            </div>")
           End If
           displayInfo.AppendLine("</div>")

           Return displayInfo.ToString
       End Function

       ''' <summary>
       ''' Builds a two-cell table row with a fixed 110-pixel label column. Only the value is
       ''' HTML-encoded; the label is inserted as it is.
       ''' </summary>
       Private Function WriteContactProperty(ByVal label As String, ByVal value As String) As String
           Return String.Format("<tr><td width=""110"">{0}</td><td>{1}</td></tr>", label, HttpUtility.HtmlEncode(value))

       End Function

       ''' <summary>
       ''' Makes a string usable inside a single-quoted JavaScript literal within an HTML attribute.
       ''' Backslashes are escaped first so the escapes added afterwards are not doubled, then the
       ''' result is HTML-encoded for the attribute. For example, "it's" becomes "it\'s" before
       ''' encoding. Nothing becomes an empty string.
       ''' </summary>
       Private Function EncodeJsAttributeValue(ByVal value As String) As String
           If value Is Nothing Then Return ""
           Return HttpUtility.HtmlEncode(value.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n"))
       End Function

	''' <summary>
	''' Writes one table row with two fieldsets: the list of form fields and the form's mail
	''' properties. Every field name is prefixed "CT{container}QId{question}", for example
	''' "CT42QId7Name", so the values posted back can be matched to the right container and
	''' question. Only the question whose id equals the request's ActiveQuestion is expanded with a
	''' detail block.
	''' </summary>
	Public Sub QuestionList(ByVal questions As Questions, ByVal writer As System.Web.UI.HtmlTextWriter)
		If writer Is Nothing Then
			Throw New ArgumentNullException("writer")
		End If

		If questions Is Nothing Then
			Throw New ArgumentNullException("questions")
		End If

		Dim Question_Id As String
		Dim question As Question
		Dim ContainerObj As Obj

		writer.Write("<tr><td colspan=""2"">")

		writer.Write("<fieldset class=""FormProperties"">")
		writer.Write("<legend>" & CULabelling.getString("FormfieldsLabel") & "</legend>")
		' Carries the currently expanded question through the next post. Its value is the request
		' value, HTML-encoded.
		writer.Write("<input type=""hidden"" name=""ActiveQuestion"" value=""" & HttpUtility.HtmlEncode(HttpContext.Current.Request("ActiveQuestion")) & """ />")
		writer.Write("<input type=""hidden"" name=""ActiveAnswer"" value="""" />")
		writer.Write("<input type=""hidden"" name=""PreviousActiveAnswer"" value="""" />")

		writer.Write("<ul>")

		writer.Write("<li><label>" & CULabelling.getString("FieldlabelLabel") & "</label><label>" & CULabelling.getString("FieldTypeLabel") & "</label></li>")

		For Each question In questions
			Question_Id = "CT" & mContainer.Id & "QId" & question.Id
               ' The question's Cols property is set to "30" when empty, before MaskBox renders
               ' it, so the caption box always has a width.
               If question.Properties("Cols").Value = "" Then question.Properties("Cols").Value = "30"
			'Fragentextfeld & Aktion
			writer.Write("<li>")
			' Every "Id{question}" in the question's own markup is renamed to the
			' container-prefixed id, so "Id7" becomes "CT42QId7".
			writer.Write(question.MaskBox.Replace("Id" & question.Id, Question_Id))

			writer.Write("<select name=""" & Question_Id & "QuestionType"" >")
			' The type codes "1", "0", "2", "3", "4", "5", "6" and "7" map to the labelled field
			' types in this order. MakeOption marks the one equal to the stored QuestionType.
			writer.Write(MakeOption(CULabelling.getString("TextBoxLabel"), "1", question.Properties("QuestionType").Value))
			writer.Write(MakeOption(CULabelling.getString("CheckboxLabel"), "0", question.Properties("QuestionType").Value))
			writer.Write(MakeOption(CULabelling.getString("DropdownListLabel"), "2", question.Properties("QuestionType").Value))
               writer.Write(MakeOption(CULabelling.getString("HiddenLabel"), "3", question.Properties("QuestionType").Value))
               writer.Write(MakeOption(CULabelling.getString("DateLabel"), "4", question.Properties("QuestionType").Value))
               writer.Write(MakeOption(CULabelling.getString("FF_Topic"), "5", question.Properties("QuestionType").Value))
               writer.Write(MakeOption(CULabelling.getString("FF_TopicList"), "6", question.Properties("QuestionType").Value))
               writer.Write(MakeOption(CULabelling.getString("FF_Captcha"), "7", question.Properties("QuestionType").Value))
               writer.Write("</select>")
			' Detail is a submit button that calls questionDetail with the question id. Delete
			' appears only for the question that is already expanded.
			writer.Write(" <input type=""submit"" name=""button"" OnClick=""questionDetail(" & question.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ class=""button"" />")
			If System.Web.HttpContext.Current.Request("ActiveQuestion") = CStr(question.Id) Then
				writer.Write(" <input type=""button"" name=""Delete"" OnClick=""sendButton('DeleteQuestion',this)"" value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /> ")
			End If

			' Text in the Information property is written as it is, inside a FieldInfo div, and
			' only when it is not blank after trimming.
			Dim Info As String = question.Properties("Information").Value
			If Not Info.Trim = String.Empty Then
				writer.Write("<div class=""FieldInfo"">" & Info & "</div>")
			End If

			writer.Write("</li>" & vbCrLf)

			'Detail anzeigen wenn FragenID = aktuelle FragenID
			If System.Web.HttpContext.Current.Request("ActiveQuestion") = CStr(question.Id) Then
				' The detail block opens a nested list that the code after the Select Case closes,
				' whatever the question type.
				writer.Write("<li class=""detail""><ul>")
				Question_Id = "CT" & mContainer.Id & "QId" & question.Id
				'Fragentext
				writer.Write("<li><label>" & CULabelling.getString("FormFieldNameLabel") & "</label><input type=""text"" name=""" & Question_Id & "Name""  value=""" & HttpUtility.HtmlEncode(question.Caption) & """ /></li>")

				'Position
				writer.Write("<li><label>" & CULabelling.getString("PositionLabel") & "</label><input type=""text"" size=""4"" name=""" & Question_Id & "Pos""  value=""" & question.GetRelationTo(mContainer.Id).Position & """  class=""xs"" /></li>")

				'Max Length berechnen 
                   writer.Write("<li><label>" & CULabelling.getString("MaxLengthLabel") & "</label><input type=""text"" name=""" & Question_Id & "MaxLength"" size=""4""  value=""" & question.Properties("MaxLength").Value & """ class=""" & "xs" & """ /></li>")
                   ' The custom validation message is shown for every type, next to the maximum
                   ' length.
                   writer.Write("<li><label>" & CULabelling.getString("IndividualValidateMessage") & "</label><input type=""text"" name=""" & Question_Id & "ValidationMessage"" value=""" & question.Properties("ValidationMessage").Value & """ class=""" & "xl" & """ /></li>")
                   Dim Checked As String
                   Dim CheckedStyle As String


                   ' The detail inputs depend on the question type code. "1" and "4" are text and
                   ' date boxes, "0" and "5" are checkbox groups, "2" and "6" are dropdown lists,
                   ' "3" is hidden and "7" is captcha. Any other code adds nothing.
                   Select Case question.Properties("QuestionType").Value

                       Case "1"
                           ' Size settings live on the first answer (1-based index), so a text
                           ' question must have at least one answer for this to render.
                           writer.Write("<li><label>" & CULabelling.getString("LengthLabel") & "</label><input type=""text"" size=""4"" name=""" & Question_Id & "Cols""  value=""" & question.Answers(1).Properties("Cols").Value & """ class=""" & "xs" & """ /></li>")
                           writer.Write("<li><label>" & CULabelling.getString("RowsLabel") & "</label><input type=""text"" size=""4"" name=""" & Question_Id & "Rows""  value=""" & question.Answers(1).Properties("Rows").Value & """ class=""" & "xs" & """ /></li>")
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryTypeLabel") & "</label>")
                           Dim javaValidate As String = question.Properties("Validate").Value
                           ' The mandatory box is ticked when Validate contains "1" anywhere or
                           ' contains "RequiredTextbox". For example, "1;2" and
                           ' "RequiredTextbox;Email" both tick it.
                           If (question.Properties("Validate").Value.IndexOf("1") > -1) Or (question.Properties("Validate").Value.IndexOf("RequiredTextbox") > -1) Then
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateTextBox"" value=""" & "RequiredTextbox" & """ checked=""checked"" class=""checkbox"" />")
                           Else
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateTextBox"" value=""" & "RequiredTextbox" & """ class=""checkbox"" />")
                           End If
                           ' Strips the mandatory markers so only the format rule is left to
                           ' preselect. "RequiredTextbox;Email" becomes "Email", and "1;2" becomes
                           ' an empty string. Because "EmptyText" is removed too, the None option
                           ' is never preselected, but as the first option it shows whenever
                           ' nothing else matches.
                           Dim validatetxt As String = question.Properties("Validate").Value.Replace("1;2", "").Replace("1;", "").Replace("1", "").Replace("EmptyText", "").Replace("None;", "").Replace("RequiredTextbox;", "")
                           writer.Write("<Select Name=""" & Question_Id & "Validate"" class=""" & "m" & """ >")
                           writer.Write(MakeOption(CULabelling.getString("NoneLabel"), "EmptyText", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("EMailAddressLabel"), "Email", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("DigitsLabel"), "Digits", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("IntegersLabel"), "Integers", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("DecimalLabel"), "Decimal", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("PhoneLabel"), "Phone", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("CurrencyLabel"), "Currency", validatetxt))
                           writer.Write("</Select></li>")

                       Case "4"
                           writer.Write("<li><label>" & CULabelling.getString("LengthLabel") & "</label><input type=""text"" size=""4"" name=""" & Question_Id & "Cols""  value=""" & question.Answers(1).Properties("Cols").Value & """ class=""" & "xs" & """ /></li>")
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryTypeLabel") & "</label>")
                           Dim javaValidate As String = question.Properties("Validate").Value
                           If (question.Properties("Validate").Value.IndexOf("1") > -1) Or (question.Properties("Validate").Value.IndexOf("RequiredTextbox") > -1) Then
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateTextBox"" value=""" & "RequiredTextbox" & """ checked=""checked"" class=""checkbox"" />")
                           Else
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateTextBox"" value=""" & "RequiredTextbox" & """ class=""checkbox"" />")
                           End If
                           Dim validatetxt As String = question.Properties("Validate").Value.Replace("1;2", "").Replace("1;", "").Replace("1", "").Replace("EmptyText", "").Replace("None;", "").Replace("RequiredTextbox;", "")
                           writer.Write("<Select Name=""" & Question_Id & "Validate"" class=""" & "m" & """ >")
                           ' Date fields offer only None or Date as a format, using the same
                           ' stripping of mandatory markers.
                           writer.Write(MakeOption(CULabelling.getString("NoneLabel"), "EmptyText", validatetxt))
                           writer.Write(MakeOption(CULabelling.getString("DateLabel"), "Date", validatetxt))
                           writer.Write("</Select></li>")


                       Case "0"
                           'CheckBox Gruppe
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " (" & CULabelling.getString("MandatoryLabel") & ")</label>")
                           ' For checkbox groups the mandatory marker is "Boxes" instead of
                           ' "RequiredTextbox". A "1" anywhere in Validate also ticks the box.
                           If (question.Properties("Validate").Value.IndexOf("1") > -1) Or (question.Properties("Validate").Value.IndexOf("Boxes") > -1) Then
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateCheckBox"" value=""" & "Boxes" & """ checked=""checked"" class=""checkbox"" />")
                           Else
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateCheckBox"" value=""" & "Boxes" & """ class=""checkbox"" />")
                           End If
                           writer.Write("</li>")
                           writer.Write("<li><label>" & CULabelling.getString("QuestionDesignLabel") & ":</label>")
                           writer.Write("<Select Name=""" & Question_Id & "QuestionDesign"" class=""" & "m" & """ >")
                           writer.Write(MakeOption(CULabelling.getString("VerticalLabel"), "2", question.Properties("QuestionDesign").Value))
                           writer.Write(MakeOption(CULabelling.getString("HorizontalLabel"), "1", question.Properties("QuestionDesign").Value))
                           writer.Write("</Select>")
                           writer.Write("</li>")


                           ' The multiple-answers switch is offered only when there is more than
                           ' one answer. With a single answer, a hidden input always posts
                           ' MultipleAnswer as "1".
                           If question.Answers.Count > 1 Then
                               If question.Properties("MultipleAnswer").Value = "1" Then
                                   writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & Question_Id & "MultipleAnswer""  value=""1"" checked=""true"" class=""checkbox"" /></li>")
                               Else
                                   writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & Question_Id & "MultipleAnswer""  value=""1"" class=""checkbox"" /></li>")
                               End If

                           Else
                               writer.Write("<input type=""hidden"" name=""" & Question_Id & "MultipleAnswer"" value=""1"" />")
                           End If

                           writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label></li>")

                           ' These fixed values start the "description equals value" box as ticked
                           ' and hide the separate value inputs. The list item holding that box
                           ' also gets the hiding style.
                           Checked = "checked=""checked"""
                           CheckedStyle = "style=""display: none;"""

                           writer.Write(String.Format("<li {0}><label>{1}</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""{2}DetailQuestion"" value=""1"" {3}></li>", CheckedStyle, CULabelling.getString("DescEqualValueLabel"), Question_Id, Checked))
                           writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span {2} class=""TxtAnswerInput"">{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel"), CheckedStyle))

                           ' Each answer gets a preselection box "BId{answer}", a caption input
                           ' "AId{answer}Caption", a value input "AId{answer}" and a delete button
                           ' that calls deleteAnswer with the answer id.
                           For Each answer As Answer In question.Answers

                               writer.Write("<li><label class=""xs"">" + CULabelling.getString("CheckedLabel") & "</label>")
                               If answer.Properties("Checked").Value = "1" Then
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                               Else
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" class=""checkbox"" />")
                               End If
                               ' Caption and value go through EncodeJsAttributeValue for the
                               ' onchange argument and through HtmlEncode for the value attribute.
                               ' The script then gets the old text as its fallback.
                               writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & EncodeJsAttributeValue(answer.Caption) & "' );"" name=""" & Question_Id & "AId" & answer.Id & "Caption"" " & " value=""" & HttpUtility.HtmlEncode(answer.Caption) & """ />")
                               writer.Write("<input type=""text"" class=""TxtAnswerInput"" " & CheckedStyle & " onchange=""check_TxtInputValue(this,'" & EncodeJsAttributeValue(answer.Value) & "' );"" name=""" & Question_Id & "AId" & answer.Id & """ " & " value=""" & HttpUtility.HtmlEncode(answer.Value) & """ /><input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & answer.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""" & "button" & """ /></li>")


                           Next

                           writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                           ' Both helper scripts are written after the answer list of the expanded
                           ' question, which provides the functions its onchange handlers call.
                           writer.Write(Script_HideValueInput())
                           writer.Write(Script_CheckCaptionValueInput())

                       ' Dropdown lists use the same answer layout as checkbox groups. The
                       ' mandatory marker here is "EmptyText", and there is no design or
                       ' multiple-answer setting.
                       Case "2"
                           writer.Write("<li><label>" & CULabelling.getString("ObjectNameLabel") & "</label><label>" & CULabelling.getString("ValueLabel") & "</label></li>")

                           'ValidationDropDown
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryLabel") & "</label>")

                           If (question.Properties("Validate").Value.IndexOf("1") > -1) Or (question.Properties("Validate").Value.IndexOf("EmptyText") > -1) Then
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateDropDown""  value=""" & "EmptyText" & """ checked=""checked"" class=""checkbox"" />")
                           Else
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateDropDown""  value=""" & "EmptyText" & """ class=""checkbox"" />")
                           End If

                           writer.Write("</li>")

                           writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label>")

                           Checked = "checked=""checked"""
                           CheckedStyle = "style=""display: none;"""

                           writer.Write(String.Format("<li {0}><label>{1}</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""{2}DetailQuestion"" value=""1"" {3}></li>", CheckedStyle, CULabelling.getString("DescEqualValueLabel"), Question_Id, Checked))
                           writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span class=""TxtAnswerInput"" {2}>{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel"), CheckedStyle))

                           For Each answer As Answer In question.Answers

                               writer.Write("<li><label class=""xs"">" & CULabelling.getString("CheckedLabel") & "</label>")
                               If answer.Properties("Checked").Value = "1" Then
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                               Else
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" class=""checkbox"" />")
                               End If
                               ' Same four controls per answer as the checkbox case, with the
                               ' answer's caption and value inserted directly into the markup.
                               writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & answer.Caption & "' );"" name=""" & Question_Id & "AId" & answer.Id & "Caption"" " & " value=""" & answer.Caption & """ /> <input type=""text"" class=""TxtAnswerInput"" " & CheckedStyle & "onchange=""check_TxtInputValue(this,'" & answer.Value & "' );"" name=""" & Question_Id & "AId" & answer.Id & """ " & " value=""" & answer.Value & """ ><input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & answer.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""" & "button" & """ /> </li>")


                           Next

                           writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                           writer.Write(Script_HideValueInput())
                           writer.Write(Script_CheckCaptionValueInput())

                           'Ende Dropdown

                       Case "6"

                           ' Topic lists repeat the dropdown layout and add a per-answer recipient
                           ' field, shown in the next loop.
                           writer.Write("<li><label>" & CULabelling.getString("ObjectNameLabel") & "</label><label>" & CULabelling.getString("ValueLabel") & "</label></li>")

                           'ValidationDropDown
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryLabel") & "</label>")

                           If (question.Properties("Validate").Value.IndexOf("1") > -1) Or (question.Properties("Validate").Value.IndexOf("EmptyText") > -1) Then
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateDropDown""  value=""" & "EmptyText" & """ checked=""checked"" class=""checkbox"" />")
                           Else
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateDropDown""  value=""" & "EmptyText" & """ class=""checkbox"" />")
                           End If

                           writer.Write("</li>")

                           writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label>")

                           Checked = "checked=""checked"""
                           CheckedStyle = "style=""display: none;"""

                           writer.Write(String.Format("<li {0}><label>{1}</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""{2}DetailQuestion"" value=""1"" {3}></li>", CheckedStyle, CULabelling.getString("DescEqualValueLabel"), Question_Id, Checked))
                           writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span class=""TxtAnswerInput"" {2}>{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel"), CheckedStyle))

                           For Each answer As Answer In question.Answers

                               writer.Write("<li><label class=""xs"">" & CULabelling.getString("CheckedLabel") & "</label>")
                               If answer.Properties("Checked").Value = "1" Then
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                               Else
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" class=""checkbox"" />")
                               End If
                               writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & answer.Caption & "' );"" name=""" & Question_Id & "AId" & answer.Id & "Caption"" " & " value=""" & answer.Caption & """ /> <input type=""text"" " & CheckedStyle & " class=""TxtAnswerInput""  onchange=""check_TxtInputValue(this,'" & answer.Value & "' );"" name=""" & Question_Id & "AId" & answer.Id & """ " & " value=""" & answer.Value & """ ><input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & answer.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""" & "button" & """ /> </li>")

                               ' Each option's recipient is read from the answer's TextAnswer
                               ' property and posted as "AId{answer}Email".
                               writer.Write("<li><label style=""text-align: right;"">" & CULabelling.getString("FF_Sendto") & "</label><input type=""text"" name=""" & Question_Id & "AId" & answer.Id & "Email"" " & " value=""" & HttpUtility.HtmlEncode(answer.Properties("TextAnswer").Value) & """ style=""width: 284px; margin-left: 20px;""/></li>")
                           Next

                           writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                           writer.Write(Script_HideValueInput())
                           writer.Write(Script_CheckCaptionValueInput())

                       Case "3"
                           ' A hidden field has one value input for its first answer. The stored
                           ' value is passed through UtilWysiwyg.EditorEmailDecrypt before it is
                           ' shown.
                           writer.Write("<li><label>" & CULabelling.getString("ValueLabel") & " </label><input type=""text"" name=""" & Question_Id & "AId" & question.Answers(1).Id & """ " & " value=""" & UtilWysiwyg.EditorEmailDecrypt(question.Answers(1).Value) & """ ></li>")
                       ' Topic checkbox groups combine the checkbox-group settings with the
                       ' per-answer recipient field of topic lists.
                       Case "5"
                           'CheckBox Gruppe
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " (" & CULabelling.getString("MandatoryLabel") & ")</label>")
                           If (question.Properties("Validate").Value.IndexOf("1") > -1) Or (question.Properties("Validate").Value.IndexOf("Boxes") > -1) Then
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateCheckBox"" value=""" & "Boxes" & """ checked=""checked"" class=""checkbox"" />")
                           Else
                               writer.Write("<input type=""checkbox"" name=""" & Question_Id & "ValidateCheckBox"" value=""" & "Boxes" & """ class=""checkbox"" />")
                           End If
                           writer.Write("</li>")
                           writer.Write("<li><label>" & CULabelling.getString("QuestionDesignLabel") & ":</label>")
                           writer.Write("<Select Name=""" & Question_Id & "QuestionDesign"" class=""" & "m" & """ >")
                           writer.Write(MakeOption(CULabelling.getString("VerticalLabel"), "2", question.Properties("QuestionDesign").Value))
                           writer.Write(MakeOption(CULabelling.getString("HorizontalLabel"), "1", question.Properties("QuestionDesign").Value))
                           writer.Write("</Select>")
                           writer.Write("</li>")

                           If question.Answers.Count > 1 Then
                               If question.Properties("MultipleAnswer").Value = "1" Then
                                   writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & Question_Id & "MultipleAnswer""  value=""1"" checked=""true"" class=""checkbox"" /></li>")
                               Else
                                   writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & Question_Id & "MultipleAnswer""  value=""1"" class=""checkbox"" /></li>")
                               End If
                           Else
                               writer.Write("<input type=""hidden"" name=""" & Question_Id & "MultipleAnswer"" value=""1"" />")
                           End If

                           writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label></li>")

                           Checked = "checked=""checked"""
                           CheckedStyle = "style=""display: none;"""

                           writer.Write(String.Format("<li {0}><label>{1}</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""{2}DetailQuestion"" value=""1"" {3}></li>", CheckedStyle, CULabelling.getString("DescEqualValueLabel"), Question_Id, Checked))
                           writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span class=""TxtAnswerInput"" {2}>{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel"), CheckedStyle))

                           For Each answer As Answer In question.Answers

                               writer.Write("<li><label>" & CULabelling.getString("CheckedLabel") & "</label>")
                               If answer.Properties("Checked").Value = "1" Then
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                               Else
                                   writer.Write("<input type=""checkbox"" name=""" & Question_Id & "BId" & answer.Id & """  value=""1"" class=""checkbox"" />")
                               End If
                               writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & answer.Caption & "' );"" name=""" & Question_Id & "AId" & answer.Id & "Caption"" " & " value=""" & answer.Caption & """ />")
                               writer.Write("<input type=""text"" class=""TxtAnswerInput"" " & CheckedStyle & " onchange=""check_TxtInputValue(this,'" & answer.Value & "' );"" name=""" & Question_Id & "AId" & answer.Id & """ " & " value=""" & answer.Value & """ />")
                               writer.Write("<input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & answer.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /></li>")

                               writer.Write("<li><label style=""text-align: right;"">" & CULabelling.getString("FF_Sendto") & "</label><input type=""text"" name=""" & Question_Id & "AId" & answer.Id & "Email"" " & " value=""" & HttpUtility.HtmlEncode(answer.Properties("TextAnswer").Value) & """ style=""width: 284px; margin-left: 20px;""/></li>")


                           Next

                           writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                           writer.Write(Script_HideValueInput())
                           writer.Write(Script_CheckCaptionValueInput())

                       ' Captcha reuses Cols for the box length and Rows for the error-page text.
                       ' The mandatory flag is not editable: a hidden input always posts "1".
                       Case "7"
                           writer.Write("<li><label>" & CULabelling.getString("LengthLabel") & "</label><input type=""text"" size=""4"" name=""" & Question_Id & "Cols""  value=""" & question.Answers(1).Properties("Cols").Value & """ class=""" & "xs" & """ /></li>")
                           writer.Write("<li><label>" & CULabelling.getString("CaptchaErrorSite") & "</label><input type=""text"" size=""40"" name=""" & Question_Id & "Rows""  value=""" & question.Answers(1).Properties("Rows").Value & """ /></li>")
                           ' ", Typ" is removed from the label text because captcha fields have no
                           ' type choice.
                           writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryTypeLabel").Replace(", Typ", "") & "</label>")
                           'Cant be empty because of usability
                           writer.Write("<input type=""hidden"" name=""" & Question_Id & "ValidateTextBox"" value=""1"" />")

                       Case Else

                   End Select

				writer.Write("</ul>")
				writer.Write("</li>" & vbCrLf)
			End If

		Next
		writer.Write("</ul>")

           writer.Write("<div class=""action""><input type=""button"" name=""button"" OnClick=""sendButton('AddQuestion',this)"" value=""" & CULabelling.getString("AddNewFormfieldButton") & """ class=""button"" /></div>")
		writer.Write("</fieldset>")


		'-----------------Formulareigenschaften-------------------
		ContainerObj = mContainer.Parent
		ContainerObj.LanguageCode = mContainer.LanguageCode

		writer.Write("<fieldset class=""FormProperties"">")
		writer.Write("<legend>" & CULabelling.getString("FormPropertiesLabel") & "</legend>")
		writer.Write("<ol>")

		' Sender, recipient, subject and button label are each HTML-encoded into fixed field names
		' that have no container prefix.
		writer.Write("<li><label>" & CULabelling.getString("SenderLabel") & "</label><input type=""text"" name=""FormSenderBox""  value=""" & HttpUtility.HtmlEncode(ContainerObj.Properties("sender").Value) & """ class=""" & "xl" & """ /></li>")
		writer.Write("<li><label>" & CULabelling.getString("RecipientLabel") & "</label><input type=""text"" name=""FormRecipientBox""  value=""" & HttpUtility.HtmlEncode(ContainerObj.Properties("Recipient").Value) & """ class=""" & "xl" & """ /></li>")
		writer.Write("<li><label>" & CULabelling.getString("SubjectLabel") & "</label><input type=""text"" name=""FormSubjectBox""  value=""" & HttpUtility.HtmlEncode(ContainerObj.Properties("Subject").Value) & """ class=""" & "xl" & """ /></li>")
		writer.Write("<li><label>" & CULabelling.getString("SendButtonLabel") & "</label><input type=""text"" name=""FormButtonBox""  value=""" & HttpUtility.HtmlEncode(ContainerObj.Properties("ButtonLabelling").Value) & """ class=""" & "xl" & """ /></li>")

		writer.Write("</ol></fieldset>")

		writer.Write("</td></tr>")
	End Sub


       ''' <summary>
       ''' New survey questionlist layout
       ''' </summary>
       Public Sub SurveyQuestionList(ByVal questions As Questions, ByVal writer As System.Web.UI.HtmlTextWriter)
           ' Survey layout of the question list. Consecutive questions that share a non-empty
           ' MatrixId form one matrix: only the first gets the full header, type selector and
           ' answer list, and every member gets a numbered detail row. LastMatrixID remembers the
           ' previous question's matrix so the code can tell where a new group starts.
           Dim Question_Id As String
           Dim Question_Type As Integer
           Dim MultipleAnswer As String
           Dim Selection As String
           Dim LastMatrixID As String = ""

           If (questions Is Nothing) Then
               Throw New ArgumentNullException("questions")
           End If
           If (writer Is Nothing) Then
               Throw New ArgumentNullException("writer")
           End If

           writer.Write("<tr><td colspan=""2"">")

           writer.Write("<fieldset class=""FormProperties"">")
           writer.Write("<legend>" & CULabelling.getString("QuestionsLabel") & "</legend>")
           ' ActiveQuestion and ActiveAnswer are written back from the request, so the expanded
           ' question and answer stay expanded after the post. MatrixQuestion starts empty.
           writer.Write("<input type=""hidden"" name=""ActiveQuestion"" value=""" & HttpUtility.HtmlEncode(HttpContext.Current.Request("ActiveQuestion")) & """ />")
           writer.Write("<input type=""hidden"" name=""ActiveAnswer"" value=""" & HttpUtility.HtmlEncode(HttpContext.Current.Request("ActiveAnswer")) & """ />")
           writer.Write("<input type=""hidden"" name=""PreviousActiveAnswer"" value="""" />")
           writer.Write("<input type=""hidden"" name=""MatrixQuestion"" value="""" />")


           writer.Write("<ul>")
           Dim QCount As Integer = 0
           For Each Question As Question In questions

               Question_Id = "CT" & mContainer.Id & "QId" & Question.Id

               ' Survey questions get a default width of "68" instead of the form editor's "30".
               If Question.Properties("Cols").Value = "" Then Question.Properties("Cols").Value = "68"

               ' A header is written when the matrix id changes or is empty. For MatrixIds "",
               ' "M", "M", "M", "" the first, second and fifth questions get headers, and the
               ' third and fourth only get matrix detail rows.
               If LastMatrixID <> Question.Properties("MatrixId").Value Or Question.Properties("MatrixId").Value = "" Then
                   QCount += 1

                   writer.Write("<li><label class=""s"">" & CULabelling.getString("QuestionTypeLabel") & "</label>")

                   MultipleAnswer = "0"
                   If Question.Properties("MultipleAnswer").Value <> "" Then
                       MultipleAnswer = Question.Properties("MultipleAnswer").Value
                   End If

                   Question_Type = 0
                   If Question.Properties("QuestionType").Value <> "" Then
                       ' Only the first character of QuestionType is used, converted implicitly to
                       ' an integer, so "5" gives 5. Question_Type is set only inside this header
                       ' branch, so the later members of a matrix keep the header question's type.
                       Question_Type = Left(Question.Properties("QuestionType").Value, 1)
                   End If

                   ' Type and multiple-answer flag are combined to match the option values. Type 0
                   ' with multiple "1" gives "0;1" and selects Checkbox, while an empty
                   ' MultipleAnswer counts as "0".
                   Selection = Question_Type & ";" & MultipleAnswer

                   writer.Write("<Select name=""" & Question_Id & "QuestionType"" class=""m"" >")

                   writer.Write(MakeOption(CULabelling.getString("OptionFieldLabel"), "0;0", Selection))
                   writer.Write(MakeOption(CULabelling.getString("CheckboxLabel"), "0;1", Selection))
                   writer.Write(MakeOption(CULabelling.getString("DropdownListLabel"), "2;0", Selection))
                   writer.Write(MakeOption(CULabelling.getString("TextAnswerLabel"), "1;0", Selection))
                   ' Polls whose parent object is named "PollQuestion" get no matrix options.
                   If questions.ParentObj.ObjName <> "PollQuestion" Then
                       writer.Write(MakeOption(CULabelling.getString("MatrixOptionLabel"), "5;0", Selection))
                       writer.Write(MakeOption(CULabelling.getString("MatrixCheckboxLabel"), "5;1", Selection))
                   End If
                   writer.Write("</Select>")


                   writer.Write("<input type=""submit"" name=""button"" class=""button"" OnClick=""questionDetail(" & Question.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ />")
                   If HttpContext.Current.Request("ActiveQuestion") = CStr(Question.Id) Then
                       writer.Write("<input type=""button"" name=""Delete"" class=""button"" OnClick=""sendButton('DeleteQuestion',this)""  value=""" & CULabelling.getString("DeleteButton") & """ />")
                   End If


                   writer.Write("</li>" & vbCrLf)
                   If HttpContext.Current.Request("ActiveQuestion") = CStr(Question.Id) Then
                       writer.Write("<li class=""detail""><ul>")
                       Question_Id = "CT" & mContainer.Id & "QId" & Question.Id

                       '*****************************************
                       ' Position, QuestionFieldType                 
                       '*****************************************
                       writer.Write("<li>")
                       ' Position is read from the question's relation to the current container.
                       writer.Write("<label>" & CULabelling.getString("PositionLabel") & "</label><input type=""text"" name=""" & Question_Id & "Pos""  value=""" & Question.GetRelationTo(mContainer.Id).Position & """ class=""xs"" /></li>")

                       ' Chooses a plain textfield ("0") or the Wysiwyg editor ("1") for the
                       ' question text. The stored value also decides how the question is wrapped
                       ' further down.
                       Selection = Question.Properties("wysiwyg").Value
                       writer.Write("<li><label>" & CULabelling.getString("FieldTypeLabel") & "</label>")
                       writer.Write("<Select name=""" & Question_Id & "QuestionFieldType"" class=""m"" >")
                       writer.Write(MakeOption(CULabelling.getString("TextfieldLabel"), "0", Selection))
                       writer.Write(MakeOption("Wysiwyg", "1", Selection))
                       writer.Write("</Select>")
                       writer.Write("</li>")

                       ' Only text (1) and choice or matrix (0, 5) questions get extra settings.
                       ' Dropdowns (2) and any other type fall through to the Case Else with
                       ' nothing more.
                       Select Case Question_Type
                           Case 1
                               '*****************************************
                               'Normal text                 
                               '*****************************************
                               writer.Write("<li><label>" & CULabelling.getString("LengthLabel") & "</label><input type=""text"" name=""" & Question_Id & "Cols""  value=""" & Question.Answers(1).Properties("Cols").Value & """ class=""xs"" /></li>")
                               writer.Write("<li><label>" & CULabelling.getString("RowsLabel") & "</label><input type=""text"" name=""" & Question_Id & "Rows""  value=""" & Question.Answers(1).Properties("Rows").Value & """ class=""xs"" /></li>")

                               'Validation
                               writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & "</label>")
                               writer.Write("<Select Name=""" & Question_Id & "Validate"" class=""m"" >")
                               ' Validation codes are "" for none, "1" for mandatory, "2" for
                               ' email and "1;2" for mandatory email, matched exactly against the
                               ' stored value.
                               writer.Write(MakeOption(CULabelling.getString("NoneLabel"), "", Question.Properties("Validate").Value))
                               writer.Write(MakeOption(CULabelling.getString("MandatoryLabel"), "1", Question.Properties("Validate").Value))
                               writer.Write(MakeOption(CULabelling.getString("EMailAddressLabel"), "2", Question.Properties("Validate").Value))
                               writer.Write(MakeOption(CULabelling.getString("EMailMandatoryLabel"), "1;2", Question.Properties("Validate").Value))
                               writer.Write("</Select>")
                               writer.Write("</li>")

                           Case 0, 5
                               'Check-Option Box und Dropdown
                               If Question.Properties("MultipleAnswer").Value <> "" Then
                                   writer.Write("<li><label>" & CULabelling.getString("MinAnswersLabel") & ":</label>")
                                   writer.Write("<input type=""text"" name=""" & Question_Id & "MinAnswers""  value=""" & Question.Properties("MinAnswers").Value & """ class=""xs"" /></li>")

                                   writer.Write("<li><label>" & CULabelling.getString("MaxAnswersLabel") & ":</label>")
                                   writer.Write("<input type=""text"" name=""" & Question_Id & "MaxAnswers""  value=""" & Question.Properties("MaxAnswers").Value & """ class=""xs"" /></li>")
                               End If

                               'Platzierung
                               If Question_Type = 5 Then
                                   writer.Write("<li><label>" & CULabelling.getString("MatrixNameLabel") & ":</label>")
                                   ' A disabled input is never posted by the browser, and the
                                   ' attribute disables the field whatever its value. The matrix
                                   ' name is therefore display-only here.
                                   writer.Write("<input type=""text"" disabled=""false"" name=""" & Question_Id & "MatrixId""  value=""" & Question.Properties("MatrixId").Value & """ class=""xs"" ></li>")
                               Else
                                   writer.Write("<li><label>" & CULabelling.getString("QuestionDesignLabel") & ":</label>")
                                   writer.Write("<Select Name=""" & Question_Id & "QuestionDesign"" class=""m"" >")
                                   writer.Write(MakeOption(CULabelling.getString("VerticalLabel"), "1", Question.Properties("QuestionDesign").Value))
                                   writer.Write(MakeOption(CULabelling.getString("HorizontalLabel"), "2", Question.Properties("QuestionDesign").Value))
                                   writer.Write("</Select>")
                                   writer.Write("</li>")
                               End If

                           Case Else

                       End Select
                       writer.Write("</ul></li>" & vbCrLf)
                   End If

                   '*****************************************
                   'Write question number & question                 
                   '*****************************************
                   writer.Write("<li><label class=""s"">" & CULabelling.getString("NumberOptionalLabel") & "</label>")
                   writer.Write("<input type=""text"" name=""" & Question_Id & "QuestionNumber""  value=""" & Question.Properties("QuestionNumber").Value & """ class=""xs"" /></li>")
                   writer.Write("<li><label class=""s"">" & CULabelling.getString("QuestionLabel") & "</label>")
                   ' Questions edited with Wysiwyg get their markup wrapped in a WYSIWYGQuestion
                   ' div; otherwise the renamed markup is written as it is.
                   If Question.Properties("wysiwyg").Value = "1" Then
                       writer.Write("<div class=""WYSIWYGQuestion"">" & Question.MaskBox.Replace("Id" & Question.Id, Question_Id) & "</div>")
                   Else
                       writer.Write(Question.MaskBox.Replace("Id" & Question.Id, Question_Id))
                   End If

                   writer.Write("</li>")

                   '*****************************************
                   'Write answer list                   
                   '*****************************************
                   writer.Write("<li class=""answer"">")
                   SurveyAnswerList(Question, writer)
                   writer.Write("</li>")

                   ' Updated only when a header was written. The members of a matrix that follow
                   ' therefore keep comparing against the same id and skip the header.
                   LastMatrixID = Question.Properties("MatrixId").Value
               End If

               ' Relies on Question_Type from the last header. In a matrix of three, position 1
               ' opens the nested list, each member adds a "Detail question N" row, and position 3
               ' closes the list and adds the Copy button.
               If Question_Type = 5 Then
                   If getActualMatrixPosition(questions, Question.Properties("MatrixId").Value, Question.Id) = 1 Then
                       writer.Write("<li class=""answer""><ul>")
                   End If
                   writer.Write("<li><label class=""s"">" & CULabelling.getString("DetailQuestionLabel") & " " & getActualMatrixPosition(questions, Question.Properties("MatrixId").Value, Question.Id) & "</label>")
                   writer.Write("<input type=""text"" size=""50"" name=""" & Question_Id & "DetailQuestion""  value=""" & Question.Properties("DetailQuestion").Value & """ />")
                   writer.Write("<input type=""submit"" name=""button"" class=""button"" OnClick=""questionDetail(" & Question.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ />")
                   If HttpContext.Current.Request("ActiveQuestion") = CStr(Question.Id) Then
                       ' Deleting a matrix member goes through MatrixButton with the question id
                       ' instead of the generic sendButton.
                       writer.Write("<input type=""button"" name=""Delete"" class=""button"" OnClick=""MatrixButton('DeleteQuestion','" & Question.Id & "',this)"" value=""" & CULabelling.getString("DeleteButton") & """ />")
                   End If

                   writer.Write("</li>")
                   If getMatrixQuestionCount(questions, Question.Properties("MatrixId").Value) = getActualMatrixPosition(questions, Question.Properties("MatrixId").Value, Question.Id) Then
                       writer.Write("</ul></li>")

                       writer.Write("<div class=""action""><input type=""button"" name=""button"" OnClick=""MatrixButton('CopyQuestion','" & Question.Id & "',this)"" value=""" & CULabelling.getString("CopyQuestionButton") & """ /></div>")
                       writer.Write("<li><hr></li>")
                   End If
               Else
                   ' Non-matrix questions get a separator after each one. A matrix gets a single
                   ' separator, after its last member.
                   writer.Write("<li><hr></li>")
               End If

           Next
           writer.Write("</ul>")

           ' QuickPoll containers get no button for adding questions.
           If questions.ParentObj.ObjName <> "QuickPoll" Then
               writer.Write("<div class=""action""><input type=""button"" name=""button"" class=""button"" OnClick=""sendButton('AddQuestion',this)"" value=""" & CULabelling.getString("NewQuestionButton") & """ /></div>")
           End If

           writer.Write("</fieldset>")

       End Sub

       ''' <summary>
       ''' Lists the answers in collection order with 1-based numbers in the labels. Input names use
       ''' "Id{answer}" with no container prefix. The detail block with position, points, free-text
       ''' flag and GOTO appears only for the answer named in ActiveAnswer, and only when the
       ''' question is not part of a matrix.
       ''' </summary>
       Private Sub SurveyAnswerList(ByVal question As Question, ByVal writer As System.Web.UI.HtmlTextWriter)

           Dim Answer_Id As String
           Dim Answer As Answer

           writer.Write("<ul>")

           For k As Integer = 1 To question.Answers.Count

               Answer = question.Answers(k)
               ' Each answer gets the "m" CSS class before its MaskBox is built.
               Answer.Css = "m"

               Answer_Id = "Id" & Answer.Id
               writer.Write("<li><label class=""s"">" & CULabelling.getString("AnswerLabel") & " " & k & "</label>" & Answer.MaskBox())
               writer.Write("<input type=""submit"" name=""button"" class=""button"" OnClick=""answerDetail(" & Answer.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ />")
               If HttpContext.Current.Request("ActiveAnswer") = CStr(Answer.Id) Then
                   writer.Write("<input type=""button"" name=""Delete"" class=""button"" OnClick=""sendButton('DeleteAnswer',this)""  value=""" & CULabelling.getString("DeleteButton") & """ />")
               End If
               writer.Write("</li>" & vbCrLf)

               'Detail anzeigen wenn AntwortID = aktuelle AntwortID

               If question.Properties("MatrixId").Value = "" Then
                   If HttpContext.Current.Request("ActiveAnswer") = CStr(Answer.Id) Then
                       writer.Write("<li class=""detail"">")
                       writer.Write("<p class=""close"" OnClick=""answerDetail(0,this)"" ></p>")
                       writer.Write("<ul>")
                       'Platzierung
                       writer.Write("<li><label>" & CULabelling.getString("PositionLabel") & "</label><input type=""text"" name=""" & Answer_Id & "Pos""  value=""" & Answer.GetRelationTo(question.Id).Position & """ class=""xs"" /></li>")

                       writer.Write("<li><label>" & CULabelling.getString("PointsLabel") & "</label><input type=""text"" name=""" & Answer_Id & "Points"" value=""" & Answer.Properties("points").Value & """ class=""xs"" /></li>")

                       'Freitext
                       writer.Write("<li><label>" & CULabelling.getString("TextBoxAnswerLabel") & "</label><input class=""checkbox"" type=Checkbox name=""" & Answer_Id & "TextAnswer""")
                       ' The free-text checkbox is pre-ticked only when TextAnswer is exactly "1".
                       If Answer.Properties("TextAnswer").Value = "1" Then
                           writer.Write(" checked ")
                       End If
                       writer.Write(" value=""1"" /></li>")

                       'GOTO
                       Dim Containers As Objects = question.GetParentObjects(CUClass.ObjectSet)
                       Dim ObjectSeite As String
                       Dim ObjectSet As ObjectSet
                       If Containers.Count > 0 Then

                           ObjectSet = New ObjectSet
                           ObjectSet.Load(Containers(1).Id)

                           ObjectSeite = Answer.Properties("GOTOQuestion").Value

                           writer.Write("<li><label>GOTO</label>")
                           writer.Write("<Select Name=""" & Answer_Id & "GOTOQuestion"" class=""m"" >")
                           writer.Write(MakeOption("", "", ObjectSeite))

                           ' Options start at j = 2 with the label "j. Frageblock" and the id of
                           ' Containers(j - 1). With three containers there are two options after
                           ' the empty first one, which stands for no jump.
                           For j As Integer = 2 To ObjectSet.Containers.Count
                               writer.Write(MakeOption(j & ". Frageblock", ObjectSet.Containers(j - 1).Id.ToString, ObjectSeite))
                           Next

                           writer.Write("</Select>")
                           writer.Write("</li>")
                           writer.Write("<li><label>GOTO Text</label><input type=""text"" class=""xs"" name=""" & Answer_Id & "GOTOText"" value=""" & Answer.Properties("GOTOText").Value & """ /></li>")
                       End If

                       writer.Write("</ul></li>")

                   End If
               End If

           Next

           writer.Write("</ul>")

           writer.Write("<div class=""action""><input type=""button"" name=""button"" OnClick=""AddSurveyAnswer('" & question.Id & "',this)"" value=""" & CULabelling.getString("NewAnswerButton") & """ /></div>")
       End Sub

       ''' <summary>
       ''' Builds one option element; it is selected only when currentValue equals value exactly.
       ''' For example, ("Yes","1","1") gives an option with value 1 marked selected and the text
       ''' Yes. Neither text nor value is encoded.
       ''' </summary>
       Private Function MakeOption(ByVal text As String, ByVal value As String, ByVal currentValue As String) As String
           Dim strOption As String = "<option value=""" & value & """ "
           If currentValue = value Then strOption = strOption & "selected=""selected"""
           strOption = strOption & ">" & text & "</option>"
           Return strOption
       End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Create tabs to display in container editor.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private Sub LoadContainerTabs()
		' Fills the single row of mTabBarTable. It starts with a spacer whose width grows with
		' depth, 10 + 5 × level pixels (20 at level 2), followed by one tab per visible sibling
		' and a closing spacer. The tab links call OpenPath with the path up to this level plus
		' the tab's id.
		Dim sLink As String
		Dim iActiveId As Integer = 0

		mTabBarTable.Width = Unit.Percentage(100)
		mTabBarTable.CellPadding = 0
		mTabBarTable.CellSpacing = 0
		mTabBarTable.CssClass = "TabBar"

		'Create empty spacer with position depending on the hierarchy level
		Dim rootBar As New TableCell()
		rootBar.CssClass = "emptytab"
		rootBar.Text = "&nbsp;"
		rootBar.Width = Unit.Pixel(10 + (mLevel * 5))
		mTabBarTable.Rows.Add(New TableRow())
		mTabBarTable.Rows(0).Cells.Add(rootBar)

		If Not mContainers Is Nothing Then

			Dim pathCon As Container
			iActiveId = mContainer.Id

			' When the active container's parent is an object set, the editor shows only one tab,
			' for that container. The container is reloaded by id, and if that yields id 0 its
			' deleted version at TimestampId is loaded.
			If mContainer.Parent.ClassId = CUClass.ObjectSet Then
				' Aktives parent objekt ist gelöscht.
				pathCon = New Container(mContainer.Id)
				If pathCon.Id = 0 Then
					pathCon.LoadDeleted(mContainer.Id, TimestampId)
				End If
				Dim tabActive As New TableCell()
				Dim oAnchor As New HyperLink
				' With path "0-12-30" at level 2, the link joins "0-12" and appends the tab id, so
				' the active tab calls OpenPath('0-12-30').
				sLink = "JavaScript:OpenPath('" & String.Join("-", mPathArray, 0, mLevel) & "-" & pathCon.Id & "')"
				oAnchor.NavigateUrl = sLink
				' Deleted containers use their Caption member; live ones use the "caption"
				' property.
				oAnchor.Text = IIf(Me.Container.Deleted, pathCon.Caption, pathCon.Properties("caption").Value)
				tabActive.Controls.Add(oAnchor)
				tabActive.CssClass = "activetab"
				mTabBarTable.Rows(0).Cells.Add(tabActive)

			Else
				For Each containerObj As Container In mContainers

					' Siblings that are read-only, fail the language check or are marked hidden
					' get no tab at all.
					If Not containerObj.IsReadOnly() And containerObj.LanguageCheck() And Not containerObj.Properties("visible").Value = "hidden" Then
						sLink = "JavaScript:OpenPath('" & String.Join("-", mPathArray, 0, mLevel) & "-" & containerObj.Id & "')"

						Dim tabElement As New TableCell()
						Dim oAnchor As New HyperLink
						' Containers under an object set get a tab only when they are the active
						' one; all other siblings always get a tab.
						If (containerObj.Parent.ClassId = CUClass.ObjectSet And containerObj.Id = iActiveId) Or (Not containerObj.Parent.ClassId = CUClass.ObjectSet) Then
							oAnchor.NavigateUrl = sLink

							oAnchor.Text = IIf(containerObj.Deleted, containerObj.Caption, containerObj.Properties("caption").Value)
							tabElement.Controls.Add(oAnchor)


							Dim ContLang As New Languages
							' Each tab loads its own language list so it can be marked
							' langdisabled when the language in the query string is unpublished
							' for that container.
							ContLang.Load(containerObj.Id)
							Dim LangDisabled As Boolean = IsExistLangDisabled(ContLang)

							If iActiveId = containerObj.Id Then
								If LangDisabled And IsShowPartLanguage(containerObj) Then
									tabElement.CssClass = "activetab langdisabled"
								Else
									tabElement.CssClass = "activetab"
								End If
							Else

								If LangDisabled And IsShowPartLanguage(containerObj) Then
									tabElement.CssClass = "passivetab langdisabled"
								Else
									tabElement.CssClass = "passivetab"
								End If

								' An inactive placeholder (type "1" with no sub-containers) ends
								' up with the emptyPlaceholdertab class, replacing whatever
								' passive class was set above.
								If (containerObj.Properties("ContainerType").Value = "1" AndAlso containerObj.Containers.Count = 0) Then
									'top langsymbol anders
									'xhtml compliance
									tabElement.CssClass = "emptyPlaceholdertab"
								End If

							End If

							mTabBarTable.Rows(0).Cells.Add(tabElement)
						End If
					End If
				Next
			End If

			'Create empty spacer
			Dim spacer As New TableCell()
			spacer.CssClass = "emptytab"
			spacer.Text = "&nbsp;"
			mTabBarTable.Rows(0).Cells.Add(spacer)

		End If
	End Sub

       ''' <summary>
       ''' Both the global EnablePartProperty setting and the container's own property must be "1"
       ''' or "true" (any case). One of them alone gives False.
       ''' </summary>
       Private Function IsShowPartLanguage(ByVal container As Container)
           Dim Enable As Boolean
           If Utility.GetSettingValue("EnablePartProperty").Equals("1", StringComparison.OrdinalIgnoreCase) Or Utility.GetSettingValue("EnablePartProperty").Equals("true", StringComparison.OrdinalIgnoreCase) Then
               Enable = True
           End If

           Dim PartLanguage As Boolean = False
           Dim ContPartLanguage As String = container.Properties("EnablePartProperty").Value
           PartLanguage = Enable And (ContPartLanguage.Equals("1") Or ContPartLanguage.Equals("true", StringComparison.OrdinalIgnoreCase))

           Return PartLanguage
       End Function

       ''' <summary>
       ''' The "lang" query parameter picks the language. A missing or non-numeric value gives 0.
       ''' The result is True only when some language in the list has that id and is not published.
       ''' </summary>
       Private Function IsExistLangDisabled(ByVal tLang As Renmenex.ContentUpdate.Languages) As Boolean
           Dim currentlanguage As Integer = 0
           If HttpContext.Current.Request.QueryString("lang") IsNot Nothing Then Integer.TryParse(HttpContext.Current.Request.QueryString("lang"), currentlanguage)

           For Each lang As Renmenex.ContentUpdate.Language In tLang
               If Not lang.Publish And lang.Id = currentlanguage Then
                   Return True
               End If
           Next
           Return False
       End Function

       ''' <summary>
       ''' Counts all questions in the list whose MatrixID equals the given id, wherever they are in
       ''' the list.
       ''' </summary>
       Private Function getMatrixQuestionCount(ByVal QuestionList As Questions, ByVal MatrixID As String) As Integer
           Dim Count As Integer = 0
           For Each Question As Question In QuestionList
               If Question.Properties("MatrixID").Value = MatrixID Then
                   Count = Count + 1
               End If
           Next
           Return Count
       End Function

       ''' <summary>
       ''' 1-based position of the question among the members of its matrix. If the id never
       ''' matches, the loop runs to the end and returns the total count of that matrix.
       ''' </summary>
       Private Function getActualMatrixPosition(ByVal QuestionList As Questions, ByVal MatrixID As String, ByVal QuestionID As Integer) As Integer
           Dim Count As Integer = 0
           For Each Question As Question In QuestionList
               If Question.Properties("MatrixID").Value = MatrixID Then
                   Count = Count + 1
                   If Question.Id = QuestionID Then
                       Exit For
                   End If
               End If
           Next
           Return Count

       End Function

       ''' <summary>
       ''' Finds the 1-based position of AnswerID in the matrix question's answers. Every other
       ''' question in the same matrix then gets the matrix question's value and MultipleAnswer, and
       ''' the answer at that same position gets Value. For example, if AnswerID is the second
       ''' answer, each member's second answer is updated. If the id is not found, the position
       ''' becomes the answer count.
       ''' </summary>
       Private Sub SaveMatrixAnswer(ByVal QuestionList As Questions, ByVal MatrixQuestion As Question, ByVal AnswerID As Integer, ByVal Value As String)
           Dim MaxAnswer As Integer = 0
           Dim MatrixQuestionCount As Integer = 0
           Dim Answer As Answer
           Dim Question As Question

           For Each Answer In MatrixQuestion.Answers
               MatrixQuestionCount += 1
               If Answer.Id = AnswerID Then
                   Exit For
               End If
           Next

           For Each Question In QuestionList
               MaxAnswer = 0

               If Question.Properties("MatrixID").Value = MatrixQuestion.Properties("MatrixID").Value Then
                   If Question.Id <> MatrixQuestion.Id Then
                       Question.Value = MatrixQuestion.Value
                       Question.Properties("MultipleAnswer").Value = MatrixQuestion.Properties("MultipleAnswer").Value
                       For Each CUAnswer As Answer In Question.Answers
                           MaxAnswer += 1
                           If MaxAnswer = MatrixQuestionCount Then
                               CUAnswer.Value = Value
                               Exit For
                           End If
                       Next
                   End If
               End If
           Next
       End Sub

       ''' <summary>
       ''' Adds at most one answer per call to every matrix member that has fewer answers than the
       ''' given question. The name comes from CheckObjName, so it is "Answer" plus the first unused
       ''' number. A member that is two answers short needs two calls.
       ''' </summary>
       Private Sub AddMatrixAnswer(ByVal QuestionList As Questions, ByVal MatrixQuestion As Obj)

           For Each CUQuestion As Question In QuestionList
               If CUQuestion.Properties("MatrixID").Value = MatrixQuestion.Properties("MatrixID").Value Then
                   If CUQuestion.Answers.Count < MatrixQuestion.Answers.Count Then
                       CUQuestion.CreateCUObject(CUClass.Answer, CheckObjName("Answer", CUQuestion))
                   End If
               End If
           Next

       End Sub

       ''' <summary>
       ''' First finds the matrix id of QuestionID and the position of AnswerID in its answers. Then
       ''' it deletes the answer at that position from every other member of the matrix. If
       ''' QuestionID is not in the list, the position stays 0 and the counter starts at 1, so
       ''' nothing is deleted.
       ''' </summary>
       Private Sub DeleteMatrixAnswer(ByVal QuestionList As Questions, ByVal QuestionID As Integer, ByVal AnswerID As Integer)
           Dim MaxAnswer As Integer
           Dim MaxPosition As Integer = 0
           Dim MatrixID As String = ""

           For Each Question As Question In QuestionList
               If Question.Id = QuestionID Then
                   For Each Answer As Answer In Question.Answers
                       MaxPosition = MaxPosition + 1
                       If Answer.Id = AnswerID Then
                           Exit For
                       End If
                   Next
                   MatrixID = Question.Properties("MatrixID").Value
               End If
           Next

           For Each CUQuestion As Question In QuestionList
               MaxAnswer = 0
               If CUQuestion.Properties("MatrixID").Value = MatrixID Then
                   If CUQuestion.Id <> QuestionID Then
                       For Each CUAnswer As Answer In CUQuestion.Answers
                           MaxAnswer = MaxAnswer + 1
                           If MaxAnswer = MaxPosition Then
                               CUAnswer.Delete()
                               Exit For
                           End If
                       Next
                   End If
               End If
           Next
       End Sub

	''' <summary>
	''' Sends the browser to the current URL with the open path cut back to the parent level, using
	''' the same truncation as mCancelUrl. Passing True ends the response, so nothing after the
	''' redirect runs. mPathArray must already be set by LoadData.
	''' </summary>
	Private Sub GoBackAfterEditEntryOfContainerSet()

		Dim cancelUrl As String = ""
		cancelUrl = HttpContext.Current.Request.Url.PathAndQuery

		cancelUrl = cancelUrl.Replace(mOpenPath, String.Join("-", mPathArray, 0, mLevel - 1))

		'A new Redirect after an Imageupload to the last Object
		'Why: the using of OpenPath, to reach the last open Imageobj isn't working
		HttpContext.Current.Response.Redirect(cancelUrl, True)

	End Sub

       ''' <summary>
       ''' Returns a jQuery snippet that shows or hides every .TxtAnswerInput element on the page,
       ''' depending on whether the given checkbox is checked.
       ''' </summary>
       Private Function Script_HideValueInput() As String

           Dim strScript As String
           strScript = "<script>" & _
               "function hide_TxtAnswerInput(targetInput) { " & _
               "if($(targetInput).attr('checked') == true) { " & _
                       "$('.TxtAnswerInput').css({display: 'none'}); } " & _
                       "else { $('.TxtAnswerInput').css({display: 'inline'}); } " & _
                       "}" & _
                       "</script>"
           Return strScript
       End Function

       ''' <summary>
       ''' Returns a script that fills an emptied caption or value input with its previous text, or
       ''' with "value_" plus a random number below 1000 when there was none. A non-empty value that
       ''' duplicates another input of the same class triggers an alert and becomes that value plus
       ''' "_" plus the other input's index.
       ''' </summary>
       Private Function Script_CheckCaptionValueInput() As String

           Dim strScript As New System.Text.StringBuilder
           strScript.AppendLine("<script>")
           strScript.AppendLine("function check_TxtInputValue(targetInput, defaultValue) { ")
           strScript.AppendLine("     if (targetInput.value ==''){")
           strScript.AppendLine("           if (defaultValue ==''){")
           strScript.AppendLine("           var num = Math.floor(Math.random()*1000);")
           strScript.AppendLine("           targetInput.value = 'value_' + num;")
           strScript.AppendLine("           }")
           strScript.AppendLine("           else {targetInput.value = defaultValue;}")
           strScript.AppendLine("           return false;")
           strScript.AppendLine("      }")
           strScript.AppendLine("      else {")
           ' The two strings join to $('.' + targetInput.className) in the output. An input of
           ' class TxtCaptionInput is therefore compared only with the other caption inputs.
           strScript.AppendLine("           $('." & "' + targetInput.className).each(function(idx, elm){")
           strScript.AppendLine("	            if(targetInput != elm && targetInput.value == elm.value){")
           ' The alert text comes from the labelling unescaped and sits inside a single-quoted
           ' JavaScript string.
           strScript.AppendLine("		            alert('" + CULabelling.getString("DuplicateInputAlert") + ": ' + targetInput.value);")
           strScript.AppendLine("		            targetInput.value = elm.value + '_' + idx;")
           strScript.AppendLine("		            $(targetInput).focus();")
           strScript.AppendLine("		            return false;")
           strScript.AppendLine("	            }")
           strScript.AppendLine("          });")
           strScript.AppendLine("     }")
           strScript.AppendLine("}")
           strScript.AppendLine("</script>")
           Return strScript.ToString()
       End Function

#Region "History items"

       ''' <summary>
       ''' Loads the field's version at TimestampId: deleted fields come from history, live ones by
       ''' id. A row is written only if the field passes the container's language check and is not
       ''' hidden. The caption cell also gets the helper's edit information.
       ''' </summary>
       Public Sub RenderFieldItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal obj As Obj)
           Dim field As New FieldHistory
           field.LanguageCode = mContainer.LanguageCode
           field.TimestampId = Me.TimestampId
           If obj.Deleted Then
               field.LoadDeleted(obj.Id, Me.TimestampId)
           Else
               field.Load(obj.Id)
           End If

           If field.LanguageCheck(mContainer.LanguageCode) AndAlso Not field.Properties("visible").Value = "hidden" Then
               writer.WriteFullBeginTag("tr")
               writer.Indent += 1
               writer.WriteBeginTag("td")
               writer.WriteAttribute("class", "FieldCaption")
               writer.Write(">"c)
               writer.Write(field.Caption)
               writer.Write(UtilHistory.GetEditedInformation(field))
               writer.WriteEndTag("td")
               writer.WriteLine()
               writer.WriteFullBeginTag("td")
               writer.Write(field.MaskBox(mContainer.Id))
               writer.WriteEndTag("td")
               writer.Indent -= 1
               writer.WriteEndTag("tr")
               writer.WriteLine()
           End If
       End Sub

       Public Sub RenderDateFieldItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal obj As Obj)
           ' Same pattern as RenderFieldItem, except that only the language check gates the row. A
           ' date field marked hidden is still shown.
           Dim df As New DateFieldHistory
           df.TimestampId = Me.TimestampId
           df.LanguageCode = mContainer.LanguageCode
           If obj.Deleted Then
               df.LoadDeleted(obj.Id, Me.TimestampId)
           Else
               df.Load(obj.Id)
           End If
           If df.LanguageCheck(mContainer.LanguageCode) Then
               writer.WriteFullBeginTag("tr")
               writer.Indent += 1
               writer.WriteBeginTag("td")
               writer.WriteAttribute("class", "FieldCaption")
               writer.Write(">"c)
               writer.Write(df.Caption)
               writer.Write(UtilHistory.GetEditedInformation(df))
               writer.WriteEndTag("td")
               writer.WriteLine()
               writer.WriteFullBeginTag("td")
               writer.Write(df.MaskBox(mContainer.Id))
               writer.WriteEndTag("td")
               writer.Indent -= 1
               writer.WriteEndTag("tr")
               writer.WriteLine()
           End If
       End Sub

       ''' <summary>
       ''' The link is shown as an anchor whose onclick returns false, so clicking does nothing. Its
       ''' text is the URL, or the choose label when the URL is empty.
       ''' </summary>
       Public Sub RenderLinkItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal obj As Obj)
           Dim link As New LinkHistory
           link.TimestampId = Me.TimestampId
           link.LanguageCode = mContainer.LanguageCode
           If obj.Deleted Then
               link.LoadDeleted(obj.Id, Me.TimestampId)
           Else
               link.Load(obj.Id)
           End If
           If link.LanguageCheck(mContainer.LanguageCode) Then
               writer.WriteFullBeginTag("tr")
               writer.Indent += 1
               writer.WriteBeginTag("td")
               writer.WriteAttribute("class", "FieldCaption")
               writer.Write(">"c)
               writer.Write(link.Caption & ":")
               writer.Write(UtilHistory.GetEditedInformation(link))
               writer.WriteEndTag("td")
               writer.WriteLine()
               writer.WriteFullBeginTag("td")
               writer.WriteBeginTag("a")
               writer.WriteAttribute("id", link.Id)
               writer.WriteAttribute("onclick", "return false;")
               writer.WriteAttribute("title", link.Caption)
               writer.Write(">"c)
               If Not link.Url = "" Then
                   writer.Write(link.Url)
               Else
                   writer.Write(CULabelling.getString("ChooseLabel"))
               End If
               writer.WriteEndTag("a")
               writer.WriteEndTag("td")
               writer.Indent -= 1
               writer.WriteEndTag("tr")
               writer.WriteLine()
           End If
       End Sub

       ''' <summary>
       ''' Image rows have no language or visibility check. The preview size is fixed at 90 by 70,
       ''' and an image without a file name gets the CUNoImage label text as its src.
       ''' </summary>
       Public Sub RenderImageItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal obj As Obj)
           Dim img As New ImageHistory
           Dim str As New StringBuilder
           img.TimestampId = Me.TimestampId
           img.LanguageCode = mContainer.LanguageCode
           If obj.Deleted Then
               img.LoadDeleted(obj.Id, Me.TimestampId)
           Else
               img.Load(obj.Id)
           End If

           img.Width = 90
           img.Height = 70
           img.Preview = True

           Dim src As String
           If img.FileName = "" Then
               src = CULabelling.getString("CUNoImage")
           Else
               src = img.ProcessedSrc
           End If

           Dim cubImg As CubImage = UtilCommon.LoadCubImage(img.Properties("templatePath").Value, img.FileName)
           str.Append("<tr><td class=""FieldCaption"">")
           str.Append(img.Caption & ":")
           str.Append(UtilHistory.GetEditedInformation(img))
           str.Append("</td><td>")
           str.Append("<img border=0 src=""" & src & """ width=""90"" height=""70"" id=""" & img.ObjName & """ alt=""" & img.FileName & """ />")
           str.Append("</td></tr>")
           writer.Write(str.ToString())
       End Sub

       ''' <summary>
       ''' File rows show the stored file name followed by the refer-file name that
       ''' UtilCommon.DisplayReferFilename builds from the template's file entry. There is no
       ''' language or visibility check.
       ''' </summary>
       Public Sub RenderFileItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal obj As Obj)
           Dim fh As New FileHistory
           fh.TimestampId = Me.TimestampId
           fh.LanguageCode = mContainer.LanguageCode
           If obj.Deleted Then
               fh.LoadDeleted(obj.Id, Me.TimestampId)
           Else
               fh.Load(obj.Id)
           End If

           Dim str As New StringBuilder
           Dim cubFile As CubFile = UtilCommon.LoadCubFile(fh.Properties("templatePath").Value, fh.FileName, fh.FileStore)
           str.Append("<tr><td class=""FieldCaption"">")
           str.Append(fh.Caption & ": " & UtilHistory.GetEditedInformation(fh) & "</td><td>")
           str.Append("<span id=""" & fh.ObjName & """ >" & fh.FileName & UtilCommon.DisplayReferFilename(fh.FileName, cubFile.ReferFileName) & "</span>")
           str.Append("</td></tr>")

           writer.Write(str.ToString())
       End Sub
#End Region

       ''' <summary>
       ''' Builds an unordered list of 90 by 70 thumbnails and returns an empty string when there
       ''' are no images. A Role is loaded for the current identity on each image, and only when it
       ''' allows ImageUpload is the thumbnail wrapped in an imageWindow link with image, language
       ''' and web ids.
       ''' </summary>
       Public Function ImageList(ByVal images As Images) As String
           Dim strList As String
           Dim sbList As New StringBuilder
           Dim objImage As Image
           Dim src As String
           Dim iCount As Integer = 0

           If images Is Nothing Then
               Throw New ArgumentNullException("images")
           End If

           strList = ""
           If images.Count > 0 Then
               For Each objImage In images
                   objImage.Width = 90
                   objImage.Height = 70
                   objImage.Preview = True
                   iCount += 1

                   If objImage.FileName = "" Then
                       src = CULabelling.getString("CUNoImage")
                   Else
                       src = objImage.ProcessedSrc
                   End If

                   Dim cubImg As CubImage = UtilCommon.LoadCubImage(objImage.Properties("templatePath").Value, objImage.FileName)
                   sbList.Append("<li><p>")
                   sbList.Append(objImage.Caption)
                   sbList.Append(":</p>")

                   Dim objRole As New Role(Identity.RoleId)
                   If objRole.ImageUpload Then
                       sbList.Append("<a href=javascript:imageWindow(")
                       sbList.Append(objImage.Id & "," & mContainer.LanguageCode & "," & mContainer.WebId)
                       sbList.Append(") title=""" & objImage.FileName & UtilCommon.DisplayReferFilename(objImage.FileName, cubImg.ReferFileName) & """>")
                   End If
                   sbList.Append("<img border=0 src=""" & src & """ width=""90"" height=""70"" id=""" & objImage.ObjName & """ alt=""" & objImage.FileName & """ />")
                   If objRole.ImageUpload Then sbList.Append("</a>")
                   sbList.Append("</li>")
               Next

               strList = "<ul class=""imglist"">" & sbList.ToString() & "</ul>"
           End If
           Return strList
       End Function

       ''' <summary>
       ''' Builds a list of file entries, each linking to fileWindow with the file id, the language
       ''' code and the container's parent id. Returns an empty string for an empty collection and
       ''' throws when the collection is Nothing.
       ''' </summary>
       Public Function FileList(ByVal files As Files) As String
           Dim strList As String
           Dim objFile As File
           Dim iCount As Integer = 0
           Dim sbList As New StringBuilder

           strList = ""
           If files Is Nothing Then
               Throw New ArgumentNullException("files")
           End If

           If files.Count > 0 Then
               For Each objFile In files
                   Dim objCubFile As CubFile = UtilCommon.LoadCubFile(objFile.Properties("templatePath").Value, objFile.FileName, objFile.FileStore)
                   iCount += 1
                   sbList.Append("<li><p>")
                   sbList.Append(objFile.Caption)
                   sbList.Append(":</p><a href=javascript:fileWindow(")
                   sbList.Append(objFile.Id & "," & mContainer.LanguageCode & "," & mContainer.ParentId)
                   sbList.Append(") title=""" & objFile.FileName & """><img border=""0"" src=""img/class/class9.gif"" alt="""" />")
                   sbList.Append("<span id=""" & objFile.ObjName & """ >" & objFile.FileName & UtilCommon.DisplayReferFilename(objFile.FileName, objCubFile.ReferFileName) & "</span></a></li>")
               Next

               strList = "<ul class=""filelist"">" & sbList.ToString() & "</ul>"
           End If
           Return strList
       End Function
End Class
