Imports Renmenex.ContentUpdate.XMLExchange
Imports Renmenex.ContentUpdate.RequestExchange

Public Class index
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled once per request in Page_Load from the builder below and written out as the
    ''' navigation list HTML.
    ''' </summary>
    Dim strRubrikList As String
    Dim strWebList As String
    ''' <summary>
    ''' Collects the HTML for every top-level entry and its expanded branches, in the order the
    ''' top-level loop visits them.
    ''' </summary>
    Dim strBdWebList As Text.StringBuilder
    Dim Obj As Obj
    ''' <summary>
    ''' Object selected through the obj_id query string. Zero means nothing is selected, and then
    ''' only the first top-level entry is expanded.
    ''' </summary>
    Dim intobj_id As Integer
    Dim userid As Integer
    Dim Relation As Relation
    Dim webs As Objects
    Dim web As Obj
    Dim strTrash As String
    ''' <summary>
    ''' Id of the top-level entry being rendered. ObjList and ObjListForEditor read it as the WebID
    ''' query value in every child link, so it must be set before they are called.
    ''' </summary>
    Dim intWebID As Integer
    Dim strNodeImg As String
    ''' <summary>
    ''' Index 0 holds the selected object id and the following slots hold its parent ids. The list
    ''' builders expand a branch only when its id appears here, checking at most indexes 0 to 30.
    ''' </summary>
    Dim arrFolder() As Integer
    ''' <summary>
    ''' Class-level counter used to fill arrFolder in Page_Load. Page_Load also reuses it as the
    ''' scan index in its top-level loops.
    ''' </summary>
    Dim i As Integer
    Dim Parents As Objects
    Dim folder As Obj
    Dim intLanguageID As Integer
    ''' <summary>
    ''' Zero selects the IndexTree/lstTree rendering path. Any other value selects the Obj
    ''' collection path. The value is also written into the generated script and into page links.
    ''' </summary>
    Dim Mode As Integer = 0
    Public mUtilObjClass As UtilObjClass
    ''' <summary>
    ''' Starts from the user's DragNDropNavigation setting. Each web may narrow it while its branch
    ''' renders, and it decides whether links get draggable classes or folder onclick handlers.
    ''' </summary>
    Public isDragNDrop As Boolean = False
    Dim currentUser As User

#Region "Windows Form Designer generated code "

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'HINWEIS: Die folgende Prozedur ist für den Web Form-Designer erforderlich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Der Web Form-Designer erfordert diesen Methodenaufruf.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the whole navigation tree as HTML. It resolves user, language, mode and selected path
    ''' first, then renders one top-level entry per web, expanding those on the selected path.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '*******************************************************************
        '***  Langauge Support
        '***
        '***
        '***
        '*******************************************************************

        strBdWebList = New Text.StringBuilder()
        Obj = New Obj
        Relation = New Relation
        mUtilObjClass = New UtilObjClass
        userid = 0
        ' The logged-in contact id serves both as the user to load and as the user argument for
        ' tree and child queries.
        userid = Identity.ContactId
        currentUser = New User()
        currentUser.Load(userid)

        'Check User Setting
        isDragNDrop = currentUser.DragNDropNavigation

        'Check Language
        If Request.QueryString("Lang") <> "" Then
            ' The query string wins over the Lang cookie, and the cookie wins over the default
            ' language. The string is converted implicitly to Integer.
            intLanguageID = Request.QueryString("Lang")
        Else
            If Not Request.Cookies("Lang") Is Nothing AndAlso Request.Cookies("Lang").Value <> "" Then
                intLanguageID = Request.Cookies("Lang").Value
            Else
                intLanguageID = UtilCommon.GetDefaultLanguage()
            End If
        End If

        If Request.QueryString("Mode") <> "" Then
            ' Mode stays 0 unless the query string supplies a value.
            Mode = Request.QueryString("Mode")
        End If

        ' Created only after the language is resolved. It must exist before any TopLevel call,
        ' because HOPN entries look up program labels through it.
        CULabelling = New Labelling.Labelling(intLanguageID)

        'Check obj_id
        If Request.QueryString("obj_id") = "" Then
            intobj_id = 0
        Else
            ' With a selection, the object and its parents are loaded so that arrFolder describes
            ' the path to open.
            intobj_id = Request.QueryString("obj_id")
            Me.Obj.Load(intobj_id)
            Parents = Obj.GetParentObjects(99)
            ' ReDim to Parents.Count gives Count+1 slots. For a selected object 50 with parents 40
            ' and 10, arrFolder becomes {50, 40, 10}.
            ReDim arrFolder(Parents.Count)
            arrFolder(0) = Obj.Id
            For Each folder In Parents
                i += 1
                arrFolder(i) = folder.Id
            Next
        End If

        '*******************************************************************
        '***  Building of the website tree
        '****
        '****
        '****
        '*******************************************************************

        'Loop through all webs
        If Mode = 0 Then
            'Create object trees
            Dim newTree As IndexTree = New IndexTree()
            ' The DataSet from LoadAllTree is flattened into lstTree by DsToList. The top-level
            ' entries are then taken from that list, so the order of these three calls matters.
            dsTree = newTree.LoadAllTree(intLanguageID, userid)
            DsToList()
            Dim tempTopLevelList As List(Of IndexTree.IndexTreeEntity) = GetAllTopLevelObjects()

            ' GetAllTopLevelObjects returns Nothing when lstTree is empty. In that case no
            ' top-level entries are rendered.
            If Not tempTopLevelList Is Nothing Then

                For Each mWebObj As IndexTree.IndexTreeEntity In tempTopLevelList
                    'initial variables
                    isDragNDrop = currentUser.DragNDropNavigation
                    ' myvar has an initializer and is reset on each pass. myindex and arrMyindex
                    ' have none, so in VB they keep their values across iterations.
                    Dim myvar As Boolean = False
                    Dim myindex As Integer
                    Dim arrMyindex As Integer
                    ' Because myindex keeps its value, it counts 1, 2, 3 across the loop. Only the
                    ' first top-level entry sees myindex = 1.
                    myindex += 1

                    'ID for Toolbar
                    intWebID = mWebObj.objId
                    'Loop for open folder
                    myvar = False

                    ' With a selection, a top-level entry opens only if its id is one of the first
                    ' 31 entries of arrFolder (the selected object or one of its parents).
                    If Not intobj_id = 0 Then
                        arrMyindex = UBound(arrFolder)
                        If arrMyindex > 30 Then arrMyindex = 30
                        For i = 0 To arrMyindex
                            If (arrFolder(i) = mWebObj.objId) Then
                                myvar = True
                            End If
                        Next
                    Else
                        ' Without a selection, only the first top-level entry is opened.
                        If myindex = 1 Then
                            myvar = True
                        End If
                    End If

                    ' For web entries, drag and drop stays on only when the user setting is on and
                    ' the web's allowDragNDrop value is "1" or, in any case, "true".
                    If mWebObj.objClassId = CUClass.Web Then
                        isDragNDrop = (isDragNDrop And ((mWebObj.allowDragNDrop IsNot Nothing AndAlso mWebObj.allowDragNDrop.Equals("1")) Or mWebObj.allowDragNDrop.ToLower.Equals("true")))
                    End If

                    ' TopLevel renders the entry's own list item. ObjListForEditor then appends
                    ' its children beneath it when the entry is open.
                    strBdWebList.Append(TopLevel(mWebObj.objId, mWebObj.parentId, mWebObj.objClassId, mWebObj.caption))

                    If myvar Then
                        strBdWebList.Append(ObjListForEditor(mWebObj, "", False))
                    Else
                        ' A closed entry gets only a line break, and only in non-drag mode.
                        If Not isDragNDrop Then strBdWebList.Append(vbNewLine)
                    End If
                Next
            End If
        Else
            ' Loading id 0 and then setting user and language gives the collection of webs visible
            ' to this user in this language.
            Me.Obj.Load(0)
            Me.Obj.UserId = userid
            Me.Obj.LanguageCode = intLanguageID

            For Each web In Me.Obj.Objects
                ' Reset for each web, because the previous web may have turned drag and drop off.
                isDragNDrop = currentUser.DragNDropNavigation

                ' Read-only webs and webs that fail LanguageCheck produce no output and do not
                ' advance myindex.
                If Not web.IsReadOnly And web.LanguageCheck Then
                    'initial variables
                    Dim myvar As Boolean = False
                    Dim myindex As Integer
                    Dim arrMyindex As Integer
                    ' As in the mode 0 loop, myindex keeps its value between iterations, so it
                    ' counts only the webs that passed the filter above.
                    myindex += 1

                    'ID for Toolbar
                    intWebID = web.Id
                    'Loop for open folder
                    myvar = False

                    If Not intobj_id = 0 Then
                        arrMyindex = UBound(arrFolder)
                        If arrMyindex > 30 Then arrMyindex = 30
                        For i = 0 To arrMyindex
                            If (arrFolder(i) = web.Id) Then
                                myvar = True
                            End If
                        Next
                    Else
                        If myindex = 1 Then
                            myvar = True
                        End If
                    End If
                    If web.ClassId = CUClass.Web Then
                        ' Reads the AllowDragNDrop property directly from the web object, applying
                        ' the same "1" or "true" rule as the lstTree path.
                        isDragNDrop = (isDragNDrop And (web.Properties("AllowDragNDrop").Value = "1" Or web.Properties("AllowDragNDrop").Value.ToLower = "true"))
                    End If
                    strBdWebList.Append(TopLevel(web.Id, web.ParentId, web.ClassId, web.Properties("caption").Value))
                    If myvar Then
                        strBdWebList.Append(ObjList(web, "", False))
                    Else
                        If Not isDragNDrop Then strBdWebList.Append(vbNewLine)
                    End If
                End If
            Next
        End If
        ' Restores the user's setting, since the last web rendered may have cleared it.
        isDragNDrop = currentUser.DragNDropNavigation
        strRubrikList = strBdWebList.ToString()

        'Output as lables in the static webpage
        Script1Literal.Text = "document.location.href = ""Index.aspx?obj_id="" + id + ""&Lang=" & intLanguageID & "&Mode=" & Mode & """;"
        ' Makes the header frame's mode selector show the mode this tree was rendered in.
        Script2Literal.Text = "parent.header.document.form1.modus.selectedIndex = " & Mode & ";"
        RubrikListLiteral.Text = strRubrikList

    End Sub

    ''' <summary>
    ''' Renders the children of mobj from lstTree as list items, recursing into children on the
    ''' selected path or flagged to open. The einzug string is the image prefix placed before each
    ''' row, and it grows by one image per level.
    ''' </summary>
    Function ObjListForEditor(ByVal mobj As IndexTree.IndexTreeEntity, ByVal einzug As String, ByVal open As Boolean) As String
        Dim sb As New Text.StringBuilder
        Dim obj As IndexTree.IndexTreeEntity
        Dim myindex As Integer
        Dim objId As Integer
        Dim type As Integer
        Dim subType As String
        Dim intCounter2 As Integer

        Dim link As String = String.Empty
        Dim tmpcount As Integer
        Dim einzugstmp As String
        Dim myvar As Boolean
        Dim strTmpStatus As String = String.Empty

        ' Calls ObjList if necessary to show the child elements 
        objId = mobj.objId

        ' FindFirstChild serves as a cache test. When lstTree holds no child of mobj, that
        ' object's children are loaded and appended to lstTree before the list is read.
        Dim firstChild As IndexTree.IndexTreeEntity = FindFirstChild(mobj.objId)
        If (firstChild Is Nothing) Then
            Dim newTree As IndexTree = New IndexTree()
            Dim dtNewData As DataTable = newTree.LoadChildsOfObj(mobj.objId, intLanguageID, userid, mobj.objId)
            DtToList(dtNewData)
        End If

        ' Children come back in lstTree order, which is the order rows were added by DtToList.
        Dim childs As List(Of IndexTree.IndexTreeEntity) = GetAllChildsOfObj(mobj.objId)
        tmpcount = childs.Count


        For intCounter2 = 0 To tmpcount - 1
            obj = childs(intCounter2)

            'ID
            objId = obj.objId
            'Icon
            subType = ""
            type = 0
            Dim objObj As IndexTree.IndexTreeEntity
            objObj = obj
            strTmpStatus = String.Empty
            ' A statusObj other than 1 adds "-N" to the icon file name. For example, statusObj 2
            ' gives "-2".
            If Not objObj.statusObj.Equals(1) Then
                strTmpStatus = "-" & objObj.statusObj.ToString()
            End If


            ' Objects with statusObj 0 are left out entirely unless the user's ObjectStatus
            ' setting is on.
            If objObj.statusObj.Equals(0) AndAlso Not currentUser.ObjectStatus Then
                Continue For
            End If
            'Check visibility
            If obj.visible.ToLower = "hidden" Then
                type = 2
            End If

            'Create Link
            Select Case obj.objClassId
                ' Rubric links default to a folder() call. In mode 0 with drag and drop they
                ' become "#" anchors whose rel holds "child|parent" and whose classes make them
                ' draggable and droppable. A mask replaces either form with a link into cu_main.
                Case CUClass.Rubric
                    If type = 0 Then
                        'Spalte 3 Link
                        link = String.Format("""javascript:folder({0})"" ", objId)
                        If Mode = 0 AndAlso isDragNDrop Then
                            link = String.Format("""#"" rel=""{0}|{1}"" class=""ui_droppable droppable_sublevel ui_draggable droppable_c{2} drag_c{3}""", objId, mobj.objId, obj.objClassId, obj.objClassId)
                        End If
                        If Not obj.mask = "" Then
                            Dim draganddrop As String = IIf(Mode = 0 AndAlso isDragNDrop, String.Format("ui_droppable droppable_sublevel ui_draggable drag_c{0} droppable_c{1}", obj.objClassId, obj.objClassId), "")
                            ' The generated query is appended with "&" when the mask already has a
                            ' "?", and with "?" otherwise. The same rule holds in every mask
                            ' branch below.
                            If InStr(obj.mask, "?") > 0 Then
                                link = String.Format("""{0}&parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main"" onclick=folder(""{2}"") rel=""{2}|{1}"" class=""{5}""", obj.mask, mobj.objId, objId, intWebID, intLanguageID, draganddrop)
                            Else
                                link = String.Format("""{0}?parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main"" onclick=folder(""{2}"") rel=""{2}|{1}"" class=""{5}""", obj.mask, mobj.objId, objId, intWebID, intLanguageID, draganddrop)
                            End If
                        End If
                    End If
                ' For these classes, an empty mask links to page.aspx. A mask that already
                ' contains page_id= is used unchanged, and other masks get the standard parent,
                ' page, web and language parameters.
                Case CUClass.Page, CUClass.Entry, CUClass.Mail, CUClass.BlogPage
                    If type = 0 Then
                        If obj.mask = "" Then
                            link = String.Format("""page.aspx?parent_id={0}&page_id={1}&WebID={2}&Lang={3}&Mode={4}"" target=""cu_main""", mobj.objId, objId, intWebID, intLanguageID, Mode)
                        Else
                            If InStr(obj.mask, "?") > 0 Then
                                If InStr(obj.mask, "page_id=") > 0 Then
                                    link = String.Format("""{0} target=""cu_main"" ", obj.mask)
                                Else
                                    link = String.Format("""{0}&parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                                End If
                            Else
                                link = String.Format("""{0}?parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            End If
                        End If


                        ' Every link here gets a class attribute (draggable classes only in mode 0
                        ' with drag and drop) and a rel of "child|parent". It gets an onclick
                        ' folder() handler only when drag and drop is off.
                        link = link & " class=""" & IIf(Mode = 0 AndAlso isDragNDrop, "ui_draggable droppable_sublevel drag_c" & obj.objClassId & " droppable_c" & obj.objClassId, "") & """ rel=""" & objId & "|" & mobj.objId & """"
                        If Not isDragNDrop Then
                            link = String.Format("{0} onclick=""folder({1})""", link, objId)
                        End If
                        'check status
                        subType = "-" & obj.status
                        'check navi
                        type = obj.type

                    End If
                ' Survey links follow the page rules but always get an onclick handler and never
                ' the drag classes.
                Case CUClass.Survey
                    If type = 0 Then
                        If obj.mask = "" Then
                            link = String.Format("""page.aspx?parent_id={0}&page_id={1}&WebID={2}&Lang={3}"" target=""cu_main""", mobj.objId, objId, intWebID, intLanguageID)
                        Else
                            If InStr(obj.mask, "?") > 0 Then
                                link = String.Format("""{0}&parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            Else
                                link = String.Format("""{0}?parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            End If

                        End If
                        link = String.Format("{0} onclick=""folder({1})""", link, objId)
                        'check status
                        subType = "-" & obj.status
                        'check navi
                        type = obj.type
                    End If
                'Disable sub-folders in newsletter
                Case 8
                ' Outbox entries without a mask link to selectnewsletter.aspx in cu_main.
                Case CUClass.Outbox
                    If type = 0 Then
                        If Not obj.mask = "" Then
                            If InStr(obj.mask, "?") > 0 Then
                                link = String.Format("""{0}&parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main"" onclick=""folder({2})""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            Else
                                link = String.Format("""{0}?parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main"" onclick=""folder({2})""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            End If

                        Else
                            link = String.Format("""selectnewsletter.aspx?parent_id={0}&page_id={1}&WebID={2}&Lang={3}"" target=""cu_main"" onclick=""folder({1})""", mobj.objId, objId, intWebID, intLanguageID)
                        End If
                    End If
                ' Containers and forms are never shown in the navigation.
                Case CUClass.Container, CUClass.Form
                    type = 2
                ' Any other class is a plain folder() link unless a mask gives it a cu_main
                ' target.
                Case Else
                    If type = 0 Then
                        'Spalte 3 Link
                        link = """javascript:folder(" & objId & ")"" "
                        If Not obj.mask = "" Then
                            If InStr(obj.mask, "?") > 0 Then
                                link = String.Format("""{0}&parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main"" OnClick=""folder({2})""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            Else
                                link = String.Format("""{0}?parent_id={1}&page_id={2}&WebID={3}&Lang={4}"" target=""cu_main"" OnClick=""folder({2})""", obj.mask, mobj.objId, objId, intWebID, intLanguageID)
                            End If

                        End If
                    End If
            End Select


            'Output Row with TR Follow function neds to sheck again for appending the "open" parameter
            If type < 2 Then
                sb.Append("<li>")
                ' IndexOf > 0 is true whenever "droppable" occurs anywhere in the link after its
                ' first character. Such rows are wrapped in the above and below helper anchors
                ' that serve as drop zones.
                Dim addHelper As Boolean = link.IndexOf("droppable") > 0
                If addHelper Then
                    sb.Append(aboveHelperLink)
                End If

                sb.Append(einzug)
                ' The last child gets the lastnode image, and its descendants are indented with a
                ' blank image. Other children get node, and a vertical line continues down for
                ' their descendants.
                If ((childs.Count - 1) = intCounter2) Then
                    strNodeImg = "<img src=""img/lastnode.gif"" alt="""" />"
                    einzugstmp = einzug & "<img src=""img/blank.gif"" alt="""" />"
                Else
                    strNodeImg = "<img src=""img/node.gif"" alt="""" />"
                    einzugstmp = einzug & "<img src=""img/vertline.gif"" alt="""" />"
                End If

                ' The caption is written as the anchor title and as its text; the visible value
                ' follows the caption in the text.
                sb.AppendFormat("{0}<a href={1} title=""{2}"">", strNodeImg, link, obj.caption)
                ' Non-navigable pages use the icon file class{class}-9{status}.gif. All other rows
                ' use class{class}{subType}{status}.gif, so class 3 with status 1 and statusObj 2
                ' gives class3-1-2.gif.
                If obj.objClassId = CUClass.Page AndAlso obj.navigable = "false" Then
                    sb.AppendFormat("<img src=""img/class/class{0}-9{1}.gif"" alt="""" />{2}{3}</a>", obj.objClassId, strTmpStatus, obj.caption, obj.visible)
                Else
                    sb.AppendFormat("<img src=""img/class/class{0}{1}{2}.gif"" alt=""{3}"" />{4}{5}</a>", obj.objClassId, subType, strTmpStatus, objObj.statusObj.ToString, obj.caption, obj.visible)
                End If
                If addHelper Then
                    sb.Append(belowHelperLink)
                End If
                sb.Append("</li>" & vbCr)
                myvar = False
                ' If the object is in the current tree-path a list of its sub objects is created
                If Not intobj_id = 0 Then
                    ' A child is recursed into when it lies on the selected path (arrFolder
                    ' indexes 0 to 30) and allows child objects. It is also recursed into when
                    ' openInCUNavi is non-empty. The recursive call passes einzugstmp, so
                    ' indentation deepens by one image.
                    Dim arrMyindex = UBound(arrFolder)
                    If arrMyindex > 30 Then arrMyindex = 30
                    For myindex = 0 To arrMyindex
                        If arrFolder(myindex) = obj.objId And obj.ShowChildObjects = True Then
                            myvar = True
                            Exit For
                        End If
                    Next
                End If

                ' whether a new line starts the branch was already opened by the user OR 
                ' the object is in the current tree path (e.g. to show a start page as child object of website... could be done in a easier way in the future)
                ' and the object has no flag to not show child objects, a list is provided that includes the sub objects
                If myvar Or obj.openInCUNavi <> "" Then sb.Append(ObjListForEditor(obj, einzugstmp, open))

            End If

        Next
        sb.Append(strTrash)

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Filled by LoadAllTree in mode 0. DsToList reads only its first two tables.
    ''' </summary>
    Dim dsTree As New DataSet
    ''' <summary>
    ''' Flat list of every tree entity loaded during this request. ObjListForEditor adds to it
    ''' lazily, and all child lookups scan it by parentId.
    ''' </summary>
    Dim lstTree As New List(Of IndexTree.IndexTreeEntity)
    ''' <summary>
    ''' Full-width anchor placed above a droppable row as a drop target. TopLevel uses a copy hidden
    ''' with display none for HOPN entries.
    ''' </summary>
    Private Const aboveHelperLink As String = "<a style='padding:0 0 0 250px; display: block;' class='drop_helper above' href='#'>&nbsp;&nbsp;</a>"
    Private Const belowHelperLink As String = "<a style='padding:0 0 0 250px; display: block;' class='drop_helper below' href='#'>&nbsp;&nbsp;</a>"
    ''' <summary>
    ''' Appends one IndexTreeEntity per row to lstTree. Optional columns are checked with
    ''' Columns.Contains, and DBNull values become 0 or an empty string.
    ''' </summary>
    Public Sub DtToList(ByVal dt As DataTable)
        ' A Nothing or empty table leaves lstTree unchanged.
        If (dt Is Nothing OrElse dt.Rows.Count <= 0) Then Exit Sub
        Try
            For Each row As DataRow In dt.Rows
                Dim treeEntity As IndexTree.IndexTreeEntity = New IndexTree.IndexTreeEntity()
                ' obj_id, parent_id, Caption, position, obj_class_id and AllowDragNDrop are read
                ' without a column check. A missing one throws, which goes to the Catch; rows
                ' already added stay in lstTree and the rest of the table is skipped.
                treeEntity.objId = row("obj_id")
                treeEntity.objName = If(Not dt.Columns.Contains("objName"), "", If(IsDBNull(row("ObjName")), "", row("ObjName")))
                treeEntity.parentId = If(IsDBNull(row("parent_id")), 0, row("parent_id"))
                treeEntity.level = If(dt.Columns.Contains("level"), If(IsDBNull(row("level")), 0, row("level")), 0)
                treeEntity.caption = If(IsDBNull(row("Caption")), "", row("Caption"))
                treeEntity.position = If(IsDBNull(row("position")), 0, row("position"))
                treeEntity.objClassId = If(IsDBNull(row("obj_class_id")), 0, row("obj_class_id"))
                treeEntity.type = If(dt.Columns.Contains("Type"), If(IsDBNull(row("Type")), 0, row("Type")), 0)
                treeEntity.status = If(dt.Columns.Contains("Status"), If(IsDBNull(row("Status")), 0, row("Status")), 0)
                treeEntity.navigable = If(Not dt.Columns.Contains("Navigable"), "", If(IsDBNull(row("Navigable")), "", row("Navigable")))
                treeEntity.mask = If(Not dt.Columns.Contains("Mask"), "", If(IsDBNull(row("Mask")), "", row("Mask")))
                treeEntity.statusObj = If(dt.Columns.Contains("Status_Obj"), If(IsDBNull(row("Status_Obj")), "", row("Status_Obj")), 0)
                treeEntity.visible = If(Not dt.Columns.Contains("Visible"), "", If(IsDBNull(row("Visible")), "", row("Visible")))
                treeEntity.openInCUNavi = If(Not dt.Columns.Contains("openInCUNavi"), "", If(IsDBNull(row("openInCUNavi")), "", row("openInCUNavi")))
                treeEntity.allowDragNDrop = If(IsDBNull(row("AllowDragNDrop")), "", row("AllowDragNDrop"))
                lstTree.Add(treeEntity)
            Next
        Catch ex As Exception
            ' The exception is logged through Utility.LogDev and not rethrown, so page rendering
            ' continues with a partial list.
            Utility.LogDev("DtToList", "Classes", "index.aspx.vb", "DataTable", "Null")
        End Try
    End Sub
    ''' <summary>
    ''' Appends table 0 and then table 1 to lstTree. Table 0 rows therefore come first, and
    ''' GetAllTopLevelObjects takes its level from the first row.
    ''' </summary>
    Public Sub DsToList()
        If dsTree Is Nothing Then Exit Sub
        If Not dsTree.Tables.Count > 0 Then Exit Sub
        DtToList(dsTree.Tables(0))
        DtToList(dsTree.Tables(1))
    End Sub

    ''' <summary>
    ''' Uses the level of the first entry in lstTree as the top level and returns every entry with
    ''' that same level, in list order. If the first row has level 1, all level-1 entries are
    ''' returned.
    ''' </summary>
    Public Function GetAllTopLevelObjects() As List(Of IndexTree.IndexTreeEntity)
        Dim topLevelEntity As New List(Of IndexTree.IndexTreeEntity)
        ' Returns Nothing rather than an empty list when lstTree is empty; Page_Load checks for
        ' this.
        If lstTree Is Nothing Or lstTree.Count <= 0 Then Return Nothing
        Dim level = lstTree(0).level

        For Each itree As IndexTree.IndexTreeEntity In lstTree
            If itree.level = level Then
                topLevelEntity.Add(itree)
            End If
        Next

        Return topLevelEntity
    End Function

    ''' <summary>
    ''' Linear scan of lstTree that matches by comparing parentId as a string with objId. An integer
    ''' passed in is converted to its decimal string first.
    ''' </summary>
    Public Function GetAllChildsOfObj(ByVal objId As String) As List(Of IndexTree.IndexTreeEntity)

        Dim lstData As New List(Of IndexTree.IndexTreeEntity)

        For Each tree As IndexTree.IndexTreeEntity In lstTree
            If objId.Equals(tree.parentId.ToString) Then
                lstData.Add(tree)
            End If
        Next
        Return lstData
    End Function

    ''' <summary>
    ''' Returns the first entry whose parentId matches, or Nothing. ObjListForEditor relies on
    ''' Nothing to mean "children not loaded yet".
    ''' </summary>
    Public Function FindFirstChild(ByVal objId As String) As IndexTree.IndexTreeEntity

        For Each tree As IndexTree.IndexTreeEntity In lstTree
            If objId.Equals(tree.parentId.ToString) Then
                Return tree
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Renders the children of mobj from its Objects collection, following the same layout and link
    ''' rules as ObjListForEditor. Status and navigation type come from loaded objects and relations
    ''' instead of lstTree fields.
    ''' </summary>
    Function ObjList(ByVal mobj As Obj, ByVal einzug As String, ByVal open As Boolean) As String
        Dim sb As New Text.StringBuilder
        Dim obj As Obj
        Dim myindex As Integer
        Dim objId As Integer
        Dim type As Integer
        Dim subType As String
        Dim intCounter2 As Integer
        Dim link As String = String.Empty
        Dim tmpcount As Integer
        Dim einzugstmp As String
        Dim myvar As Boolean

        Dim strTmpStatus As String = String.Empty

        ' Calls ObjList if necessary to show the child elements 
        objId = mobj.Id
        tmpcount = mobj.Objects.Count
        ' The Objects collection is indexed from 1 to Count here.
        For intCounter2 = 1 To tmpcount
            obj = mobj.Objects(intCounter2)
            ' Read-only children and children that fail LanguageCheck are skipped before any
            ' output.
            If Not obj.IsReadOnly And obj.LanguageCheck Then
                'ID
                objId = obj.Id
                'Icon
                subType = ""
                type = 0

                ' A separate Obj is constructed for each child only to read Status_Obj for the
                ' icon suffix and the status 0 filter.
                Dim objObj As New Obj(objId)
                strTmpStatus = String.Empty
                If Not objObj.Status_Obj.Equals(1) Then
                    strTmpStatus = "-" & objObj.Status_Obj.ToString()
                End If


                If objObj.Status_Obj.Equals(0) AndAlso Not currentUser.ObjectStatus Then
                    Continue For
                End If
                'Check visibility
                If obj.Properties("Visible").Value.ToLower = "hidden" Then
                    type = 2
                End If

                'Create Link
                Select Case obj.ClassId

                    Case CUClass.Rubric
                        If type = 0 Then
                            'Spalte 3 Link
                            link = """javascript:folder(" & objId & ")"" "
                            If Mode = 0 AndAlso isDragNDrop Then
                                link = """#"" rel=""" & objId & "|" & mobj.Id & """ class=""ui_droppable droppable_sublevel ui_draggable droppable_c" & obj.ClassId & " drag_c" & obj.ClassId & """"
                            End If
                            If Not obj.Properties("mask").Value = "" Then
                                Dim draganddrop As String = IIf(Mode = 0 AndAlso isDragNDrop, "ui_droppable droppable_sublevel ui_draggable drag_c" & obj.ClassId & " droppable_c" & obj.ClassId, "")
                                If InStr(obj.Properties("mask").Value, "?") > 0 Then
                                    link = """" & obj.Properties("mask").Value & "&parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" onclick=folder(""" & objId & """) rel=""" & objId & "|" & mobj.Id & """ class=""" & draganddrop & """"
                                Else
                                    link = """" & obj.Properties("mask").Value & "?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" onclick=folder(""" & objId & """) rel=""" & objId & "|" & mobj.Id & """ class=""" & draganddrop & """"
                                End If
                            End If
                        End If
                    Case CUClass.Page, CUClass.Entry, CUClass.Mail, CUClass.BlogPage
                        If type = 0 Then
                            If obj.Properties("mask").Value = "" Then
                                link = """page.aspx?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & "&Mode=" & Mode & """ target=""cu_main"""
                            Else
                                If InStr(obj.Properties("mask").Value, "?") > 0 Then
                                    If InStr(obj.Properties("mask").Value, "page_id=") > 0 Then
                                        link = """" & obj.Properties("mask").Value & " target=""cu_main"" "
                                    Else
                                        link = """" & obj.Properties("mask").Value & "&parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"""
                                    End If
                                Else
                                    link = """" & obj.Properties("mask").Value & "?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"""
                                End If
                            End If
                            link = link & " class=""" & IIf(Mode = 0 AndAlso isDragNDrop, "ui_draggable droppable_sublevel drag_c" & obj.ClassId & " droppable_c" & obj.ClassId, "") & """ rel=""" & objId & "|" & mobj.Id & """"
                            If Not isDragNDrop Then
                                link &= " onclick=""folder(" & objId & ")"""
                            End If
                            'check status
                            Me.Relation.ParentId = mobj.Id
                            Me.Relation.ChildId = objId
                            Me.Relation.Load()
                            subType = "-" & Me.Relation.Status
                            'check navi
                            type = Me.Relation.RelationType
                        End If
                    Case CUClass.Survey
                        If type = 0 Then
                            If obj.Properties("mask").Value = "" Then
                                link = """page.aspx?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"""
                            Else
                                If InStr(obj.Properties("mask").Value, "?") > 0 Then
                                    link = """" & obj.Properties("mask").Value & "&parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"""
                                Else
                                    link = """" & obj.Properties("mask").Value & "?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"""
                                End If
                            End If
                            link = link & " onclick=""folder(" & objId & ")"""
                            ' Same relation lookup as for pages. Survey links still always carry
                            ' an onclick handler.
                            Me.Relation.ParentId = mobj.Id
                            Me.Relation.ChildId = objId
                            Me.Relation.Load()
                            subType = "-" & Me.Relation.Status
                            'check navi
                            type = Me.Relation.RelationType
                        End If
                    Case 8
                    Case CUClass.Outbox
                        If type = 0 Then
                            'Spalte 3 Link
                            link = """javascript:folder(" & objId & ")"" "
                            If Not obj.Properties("mask").Value = "" Then
                                If InStr(obj.Properties("mask").Value, "?") > 0 Then
                                    link = """" & obj.Properties("mask").Value & "&parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" onclick=""folder(" & objId & ")"""
                                Else
                                    link = """" & obj.Properties("mask").Value & "?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" onclick=""folder(" & objId & ")"""
                                End If
                            Else
                                link = """selectnewsletter.aspx?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" onclick=""folder(" & objId & ")"""
                            End If
                        End If
                    Case CUClass.Container, CUClass.Form
                        type = 2
                    Case Else
                        If type = 0 Then
                            'Spalte 3 Link
                            link = """javascript:folder(" & objId & ")"" "
                            If Not obj.Properties("mask").Value = "" Then
                                If InStr(obj.Properties("mask").Value, "?") > 0 Then
                                    link = """" & obj.Properties("mask").Value & "&parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" OnClick=""folder(" & objId & ")"""
                                Else
                                    link = """" & obj.Properties("mask").Value & "?parent_id=" & mobj.Id & "&page_id=" & objId & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" OnClick=""folder(" & objId & ")"""
                                End If
                            End If
                        End If
                End Select


                'Output Row with TR Follow function neds to sheck again for appending the "open" parameter
                If type < 2 Then
                    sb.Append("<li>")
                    Dim addHelper As Boolean = link.IndexOf("droppable") > 0
                    If addHelper Then
                        sb.Append(aboveHelperLink)
                    End If

                    sb.Append(einzug)
                    ' The last-node test compares the 1-based counter with the full collection
                    ' count, which includes children skipped above.
                    If mobj.Objects.Count = intCounter2 Then
                        strNodeImg = "<img src=""img/lastnode.gif"" alt="""" />"
                        einzugstmp = einzug & "<img src=""img/blank.gif"" alt="""" />"
                    Else
                        strNodeImg = "<img src=""img/node.gif"" alt="""" />"
                        einzugstmp = einzug & "<img src=""img/vertline.gif"" alt="""" />"
                    End If

                    ' The caption is read from the Caption property for both the title and the
                    ' text. The Visible property value follows it in the link text.
                    sb.Append(strNodeImg & "<a href=" & link & " title=""" & obj.Properties("Caption").Value & """>")
                    If obj.ClassId = CUClass.Page AndAlso obj.Properties("Navigable").Value = "false" Then
                        sb.Append("<img src=""img/class/class" & obj.ClassId & "-9" & strTmpStatus & ".gif"" alt="""" />" & obj.Properties("Caption").Value & obj.Properties("Visible").Value & "</a>")
                    Else
                        sb.Append("<img src=""img/class/class" & obj.ClassId & subType & strTmpStatus & ".gif"" alt=""" & objObj.Status_Obj.ToString & """ />" & obj.Properties("Caption").Value & obj.Properties("Visible").Value & "</a>")
                    End If
                    If addHelper Then
                        sb.Append(belowHelperLink)
                    End If
                    sb.Append("</li>" & vbCr)
                    myvar = False
                    ' If the object is in the current tree-path a list of its sub objects is created
                    If Not intobj_id = 0 Then
                        ' Same expansion test as in ObjListForEditor. The recursion below passes
                        ' the child Obj itself, so its Objects collection supplies the next level.
                        Dim arrMyindex = UBound(arrFolder)
                        If arrMyindex > 30 Then arrMyindex = 30
                        For myindex = 0 To arrMyindex
                            If arrFolder(myindex) = obj.Id And obj.ShowChildObjects = True Then
                                myvar = True
                                Exit For
                            End If
                        Next
                    End If

                    ' whether a new line starts the branch was already opened by the user OR 
                    ' the object is in the current tree path (e.g. to show a start page as child object of website... could be done in a easier way in the future)
                    ' and the object has no flag to not show child objects, a list is provided that includes the sub objects
                    If myvar Or obj.Properties("OpenInCUNavi").Value <> "" Then sb.Append(ObjList(obj, einzugstmp, open))

                End If
            End If
        Next
        sb.Append(strTrash)

        Return sb.ToString
    End Function

    Private CULabelling As Labelling.Labelling

    ''' <summary>
    ''' Renders one top-level list item from a template whose placeholders are {0} object id, {1}
    ''' parent id, {2} class id and {3} caption. Placeholders are filled by String.Format at the
    ''' end.
    ''' </summary>
    Public Function TopLevel(ByVal obj_id As String, ByVal parent_id As String, ByVal class_id As String, ByVal caption As String) As String
        Dim template As String
        Dim link As String = "#"
        Dim target As String = ""
        ' Blog entries link to BlogOverview.aspx in cu_main. All other classes keep the "#" link.
        If class_id = CUClass.Blog Then
            link = String.Format("BlogOverview.aspx?obj_id={0}&Lang={1}&Mode=0", obj_id, intLanguageID)
            target = "target=""cu_main"""
        End If

        ' Users without drag-and-drop navigation get a plain folder() entry, except for Blog and
        ' HOPN entries, which always use the draggable template.
        If Not currentUser.DragNDropNavigation AndAlso class_id <> CUClass.Blog AndAlso class_id <> CUClass.HOPN Then
            template = "<li style='margin: 15px 0 0 0'><a href=""javascript: folder({0});"" title=""{3}""><img src=""img/class/class{2}.gif"" alt="""" />{3}</a></li>" & vbCrLf
        Else
            Dim hiddenAboveHelperLink As String = aboveHelperLink.Replace("display: block", "display: none")
            Dim hiddenBelowHelperLink As String = belowHelperLink.Replace("display: block", "display: none")
            ' HOPN entries get the extra hopn classes and hidden helper anchors. Other entries get
            ' visible helpers above and below the anchor.
            template = "<li class='class_toplevel " & IIf(class_id = CUClass.HOPN, "hopn_toplevel", "") & " '>" & IIf(class_id = CUClass.HOPN, hiddenAboveHelperLink, aboveHelperLink) & "<a href=""" & link & """ class=""ui_draggable droppable_toplevel toplevel_c{2} " & IIf(class_id = CUClass.HOPN, "hopn", "") & " "" rel=""{0}|{1}"" title=""{3}""" & target & ">" & "<img src=""img/class/class{2}.gif"" alt="""" />{3}" & "</a>" & IIf(class_id = CUClass.HOPN, hiddenBelowHelperLink, belowHelperLink) & "</li>" & vbCrLf
        End If

        ' The HOPN program list is added only under the HOPN entry that is the selected object. It
        ' is appended before String.Format runs, so any braces in that HTML are read as format
        ' items.
        If class_id = CUClass.HOPN AndAlso obj_id = intobj_id.ToString Then
            template = template & InitLinkForHopn(Integer.Parse(obj_id))
        End If
        Return String.Format(template, obj_id, parent_id, class_id, caption)
    End Function


    ''' <summary>
    ''' Lists the programs returned by GetProgramList for the current contact and the object's
    ''' ClientId as list items. Each item links to the program URL with [ClientId] replaced.
    ''' </summary>
    Public Function InitLinkForHopn(ByVal obj_id As Integer) As String
        Dim obj As New Obj()
        obj.LanguageCode = intLanguageID
        obj.Load(obj_id)
        Dim clientId As Integer = 0
        ' A ClientId property that does not parse leaves clientId at 0.
        Integer.TryParse(obj.Properties("ClientId").Value, clientId)
        Dim sb As New System.Text.StringBuilder()
        'check objectright 
        Dim dt As DataTable = Renmenex.ContentUpdate.HOPN.Right.GetProgramList(Identity.ContactId, clientId)

        For Each row As DataRow In dt.Rows
            Dim src As String = ""
            ' Sibling position decides whether the lastnode or the node image is used.
            Dim isLastNode As Boolean = CheckLastNodeInProgramList(row, dt)
            If isLastNode Then
                src = "<img src=""img/lastnode.gif""  class=""hopn-program"" />"
            Else
                src = "<img src=""img/node.gif""  class=""hopn-program"" />"
            End If

            ' Rows whose parent program field is not "0" are sub-programs and are indented with
            ' one blank image.
            If row("fk_HOPN_Base_Program_Id_Parent") <> "0" Then
                sb.AppendFormat("<li><img src=""img/blank.gif"" class=""hopn-program""/>{0}<a class=""hopn-a"" href=""{1}"" target=""cu_main""  rel=""240802|220108"" title=""{2}"">{2}</a></li>", src, row("Url").ToString.Replace("[ClientId]", clientId), GetProgramNameLabel(row("ProgramName")))
            Else
                sb.AppendFormat("<li>{0}<a class=""hopn-a"" href=""{1}"" target=""cu_main"" title=""{2}"">{2}</a></li>", src, row("Url").ToString.Replace("[ClientId]", clientId), GetProgramNameLabel(row("ProgramName")))
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Finds the highest Position among rows that share this row's parent program value. The row
    ''' counts as last if its Position reaches that maximum. With sibling positions 1, 3 and 2, only
    ''' the row at 3 is last; rows tied at the maximum are all last.
    ''' </summary>
    Public Function CheckLastNodeInProgramList(ByVal row As DataRow, ByVal dt As DataTable) As Boolean
        Dim last As Integer = 0
        For Each rowInDt As DataRow In dt.Rows
            If rowInDt("fk_HOPN_Base_Program_Id_Parent") = row("fk_HOPN_Base_Program_Id_Parent") Then
                If rowInDt("Position") > last Then
                    last = rowInDt("Position")
                End If
            End If
        Next

        If row("Position") >= last Then
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up key plus "_RightLabel" in CULabelling. An empty key returns an empty string, and
    ''' when no label is found the key itself is shown.
    ''' </summary>
    Public Function GetProgramNameLabel(ByVal key As String) As String
        Dim LabelKeyPostfix As String = "_RightLabel"
        If String.IsNullOrEmpty(key) Then
            Return String.Empty
        End If
        Dim result As String = CULabelling.getString(String.Format("{0}{1}", key, LabelKeyPostfix))
        If String.IsNullOrEmpty(result) Then
            Return key
        End If
        Return result
    End Function
End Class
