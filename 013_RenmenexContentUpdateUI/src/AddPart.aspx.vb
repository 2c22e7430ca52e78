Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq
Imports Renmenex.ADO
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Web.UI.WebControls


Partial Public Class AddPart
    Inherits System.Web.UI.Page

    Private mCUPage As Page
    Private SubLibraries As String
    ''' <summary>
    ''' Starts at the default language. Labelling overwrites it from the lang query value, and a
    ''' non-numeric value leaves it 0 because Integer.TryParse writes 0 on failure. BuildTabBar then
    ''' puts it into every tab URL.
    ''' </summary>
    Private languageId As Integer = UtilCommon.GetDefaultLanguage
    ''' <summary>
    ''' Target holder for a move. anotherBtn_Click sets it from the clicked button's ID, and
    ''' MoveToAnotherHolder reads it in the same request.
    ''' </summary>
    Private _anotherHolderId As Integer = 0
    ''' <summary>
    ''' Stays an empty Obj on postbacks. Only a first load replaces it with the loaded holder before
    ''' AddButtonControl receives it.
    ''' </summary>
    Private holderObj As Obj = New Obj

    ''' <summary>
    ''' Kept in a hidden field so the edited holder survives postbacks. An empty or non-numeric
    ''' field reads back as 0.
    ''' </summary>
    Private Property HolderId() As Integer
        Get
            Dim id As Integer = 0
            Integer.TryParse(hidHolderID.Value, id)
            Return id
        End Get
        Set(ByVal value As Integer)
            hidHolderID.Value = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' Works in two modes. A form post carrying objStorage saves the client state into session and
    ''' ends the response at once. Any other request renders the page, restoring saved state or
    ''' seeding it from the database.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        mCUPage = New Page
        Dim checkObj As New Obj()

        If Not Request.Form("objStorage") Is Nothing Then

            ' Posted text is round-tripped through JSON so only well-formed JSON is later written
            ' into script. Malformed text stores Nothing, so the next load seeds data from the
            ' database instead.
            Session("objStorage") = ToJavaScriptValue(Request.Form("objStorage"))

            Session("runner") = ToJavaScriptValue(Request.Form("runner"))

            ' Ends the response here, so none of the rendering below and no postback events run
            ' for this save request.
            Response.End()

        End If

        If Not Session("objStorage") Is Nothing Then

            ' Emits script that restores the client's addPart state. It works as a literal because
            ' ToJavaScriptValue stored re-serialized JSON.
            ltLoadData.Text = "addPart.mydata = " + Session("objStorage").ToString + ";"

            ltLoadData.Text += "addPart.runningID = " & Session("runner") & ";"

        Else

        End If

        If Not Page.IsPostBack Then
            ' On a first load, stored state survives only when switch=true. Any other value, or
            ' none, clears it so BuildTabBar can seed mydata from the database.
            If Request.QueryString("switch") Is Nothing Or Request.QueryString("switch") <> "true" Then
                Session("objStorage") = Nothing
            End If

            Dim holderIDString As String = Request.QueryString("container")
            ' Passing the property ByRef makes VB copy the parsed value back through the setter.
            ' The hidden field therefore ends up holding the id, or 0 on failure.
            Integer.TryParse(holderIDString, HolderId)

            ' Labelling must run before BuildTabBar, because it sets languageId, which the tab
            ' links carry.
            Labelling()
            SourcePartRender()

            ' checkObj was created at the top of this method, so this branch runs on every first
            ' load.
            If checkObj IsNot Nothing Then
                checkObj.Load(HolderId)
                holderObj = checkObj
                BuildTabBar(checkObj)


            End If
            If Request.QueryString("reload") IsNot Nothing Then
                ' The reload flag is added by btnSave_Click's redirect. It refreshes the opener
                ' window so the parent page shows the saved changes.
                Me.ltReloadParent.Text = "if (opener !=null && typeof(opener) != 'undefined') opener.location.href = opener.location.href"
            End If


        Else

        End If

        ' Runs on every request, postbacks included. On postbacks holderObj is still the empty Obj
        ' from its field initializer.
        AddButtonControl(holderObj)
    End Sub

    ''' <summary>
    ''' Validates by parsing and re-serializing. For example "[1, 2]" becomes "[1,2]". Null or empty
    ''' input is returned unchanged, and ArgumentException or InvalidOperationException gives
    ''' Nothing. MaxJsonLength is raised so a large client state is not rejected by the serializer's
    ''' default limit.
    ''' </summary>
    Private Shared Function ToJavaScriptValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        Dim serializer As New JavaScriptSerializer()
        serializer.MaxJsonLength = Integer.MaxValue
        Try
            Return serializer.Serialize(serializer.DeserializeObject(value))
        Catch ex As ArgumentException
            Return Nothing
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    Sub Labelling()
        ' Sets the page language before any label is read. All captions and button tooltips below
        ' come from this Labelling instance.
        Integer.TryParse(Request.QueryString("lang").ToString, languageId)
        Dim labelClass As New Renmenex.Labelling.Labelling(languageId)
        btnSave.Text = labelClass.getString("SaveButton")
        btnClose.Value = labelClass.getString("Close2Button")
        lblSourceItem.Text = labelClass.getString("SourceItem")
        lblSelectedItems.Text = labelClass.getString("SelectedItem")
        btnUp.Value = labelClass.getString("Up")
        btnDown.Value = labelClass.getString("Down")
        Dim strConfirmRemovePart As String = labelClass.getString("ConfirmRemovePart")
        ' A lookup that comes back empty, or that contains the key name itself, is treated as
        ' missing and replaced with the English text.
        If String.IsNullOrEmpty(strConfirmRemovePart) OrElse strConfirmRemovePart.IndexOf("ConfirmRemovePart", StringComparison.OrdinalIgnoreCase) >= 0 Then
            hidConfirmRemovePart.Value = "Are you sure you want to remove the {0} parts?"
        Else
            ' Double quotes are stripped from the localized confirmation text before it goes into
            ' the hidden field.
            hidConfirmRemovePart.Value = strConfirmRemovePart.Replace("""", "")
        End If
        btnAddAllItems.Attributes.Add("title", labelClass.getString("AddAllItemsLabel"))
        btnRemoveAllItems.Attributes.Add("title", labelClass.getString("RemoveAllItemsLabel"))
        btnAddSelectedItems.Attributes.Add("title", labelClass.getString("AddSelectedItemsLabel"))
        btnRemoveSelectedItems.Attributes.Add("title", labelClass.getString("RemoveSelectedItemsLabel"))
        btnUp.Attributes.Add("title", labelClass.getString("MoveUpLabel"))
        btnDown.Attributes.Add("title", labelClass.getString("MoveDownLabel"))

    End Sub

    ''' <summary>
    ''' Renders the default parts to the div divAddPart_SourceItems
    ''' </summary>
    Private Sub SourcePartRender()
        Dim spanDefault As String = ""
        Dim spanMedia As String = ""

        Dim DefaultWriter As New System.Text.StringBuilder
        Dim BlogFile As Boolean = False

        ' Only a WebID whose object is of class Blog changes the output. Without WebID, both
        ' libraries are listed.
        If Not Request.QueryString("WebID") Is Nothing Then

            Dim WebId As Integer
            Integer.TryParse(Request.QueryString("WebID"), WebId)

            Dim CurrentWeb As New Obj(WebId)

            BlogFile = (CurrentWeb.ClassId = CUClass.Blog)

        End If

        ' Blog webs get only the Container library. Others get the CUPart library first, then the
        ' Container library, in one shared builder.
        If Not BlogFile Then
            Me.PartLibraryRender("CUPart", DefaultWriter)
        End If

        Me.PartLibraryRender("Container", DefaultWriter)

        Me.divAddPart_SourceItems.InnerHtml = DefaultWriter.ToString()

    End Sub

    ''' <summary>
    ''' Builds one tab per placeholder of page_id and marks the edited holder active. It also
    ''' gathers every placeholder's child containers as JSON for the client's default data. A
    ''' missing or non-numeric page_id produces neither.
    ''' </summary>
    Private Sub BuildTabBar(ByVal currentHolder As Obj)
        Dim pageId As Integer = 0
        If Int32.TryParse(Request.QueryString("page_id"), pageId) Then
            Dim holders As List(Of Obj) = Me.GetPlaceHolderList(pageId)
            Dim strTab As String = ""
            Dim strJSDefault As String = ""
            For Each plhlder As Obj In holders
                'Build default data
                Dim strData As String = Me.RenderDataToJSON(plhlder.Id)
                ' Each RenderDataToJSON chunk ends in a comma, so chunks can simply be
                ' concatenated.
                If strData <> "" Then strJSDefault &= strData
                'Build tab bar 
                If plhlder.Id = currentHolder.Id Then
                    strTab = "<td class=""activetab""><a href=""#"" onclick=""addPart.switchTab('{0}');"">" & HttpUtility.HtmlEncode(plhlder.Caption) & "</a></td>"
                Else
                    strTab = "<td class=""passivetab""><a href=""#"" onclick=""addPart.switchTab('{0}');"">" & HttpUtility.HtmlEncode(plhlder.Caption) & "</a></td>"
                End If
                ' Fills the onclick target. For example, lang 1, page 5 and holder 12 give
                ' AddPart.aspx?lang=1&page_id=5&container=12.
                ltrTabBar.Text &= strTab.Replace("{0}", "AddPart.aspx?lang=" & languageId & "&page_id=" & pageId & "&container=" & plhlder.Id)
            Next

            ' Removes the trailing comma left by the last chunk, which makes the array literal
            ' below valid.
            strJSDefault = strJSDefault.Trim(",".ToCharArray)
            ' Session state from an earlier save takes precedence. The database default is written
            ' only when nothing is stored.
            If strJSDefault <> "" AndAlso Session("objStorage") Is Nothing Then
                ltLoadData.Text="addPart.mydata = [" & strJSDefault & "];"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the same placeholder list that the tab bar uses to the move-to repeater.
    ''' rptMoveTo_ItemDataBound then hides the current holder's row.
    ''' </summary>
    Private Sub AddButtonControl(ByVal currentHolder As Obj)
        Dim pageId As Integer = 0
        If Int32.TryParse(Request.QueryString("page_id"), pageId) Then
            Dim holders As List(Of Obj) = Me.GetPlaceHolderList(pageId)
            Dim strBtn As String = ""
            Me.rptMoveTo.DataSource = holders
            Me.rptMoveTo.DataBind()

        End If
    End Sub

    Protected Sub rptMoveTo_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        'trigger: Holder is not allowed
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' Header and footer rows are skipped by the check above. Only data rows carry an Obj
            ' to compare with the edited holder.
            If CType(e.Item.DataItem, Obj).Id = HolderId Then
                e.Item.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when a holder is being edited. The clicked button's ID is read as the target
    ''' holder id, and Convert.ToInt32 throws if that ID is not numeric.
    ''' </summary>
    Private Sub anotherBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btn As Button

        If HolderId > 0 Then
            btn = CType(sender, Button)

            If btn.ID IsNot Nothing AndAlso btn.ID.Length > 0 Then
                _anotherHolderId = Convert.ToInt32(btn.ID)

                Me.MoveToAnotherHolder()
            End If

            Me.SelectedPartRender()

            ' Clears the client's pending delete and container lists after the move has been
            ' applied.
            Me.hidDeleteItems.Value = ""
            Me.hidContainers.Value = ""

            'for update default grid
            Dim pageId As Integer = 0
            Int32.TryParse(Request.QueryString("page_id"), pageId)

            ' Finds the first relation on the page object whose child is the page itself and
            ' resets its status to None, stopping after that one.
            If pageId > 0 Then
                Dim tmpObj As Obj = New Obj(pageId)

                For Each rlt As Relation In tmpObj.Relations
                    If rlt.ChildId = pageId Then
                        rlt.Status = RelationStatus.None
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' hidRemoveContainer holds pipe-separated child ids. For example "31|32" re-parents children
    ''' 31 and 32 from HolderId to the target holder. A non-numeric piece makes CType throw.
    ''' </summary>
    Private Sub MoveToAnotherHolder()

        Dim objAnotherHolderPlace As Obj = New Obj()
        objAnotherHolderPlace.Load(_anotherHolderId)

        Dim removedObjIds As String = hidRemoveContainer.Value

        If Not String.IsNullOrEmpty(removedObjIds) Then
            Dim lstObjIds As String() = removedObjIds.Split(New Char() {"|"c})

            For Each removedObjId As String In lstObjIds
                Me.UpdateParentId(objAnotherHolderPlace.Id, HolderId, CType(removedObjId, Integer))
            Next
        End If
        
    End Sub

    Private Sub UpdateParentId(ByVal newParentId As Integer, ByVal parentId As Integer, ByVal item As Integer)
        ' The subquery is compared with =, so SQL Server raises an error if more than one relation
        ' matches parent and child. When none matches, no row changes.
        Dim SQL As String = "update OBJ_RELATIONS set parent_obj_id = @newParentId where obj_relations_id = (select obj_relations_id from OBJ_RELATIONS where parent_obj_id = @parentId and child_obj_id = @item)"

        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@newParentId", newParentId)
        params(1) = New SqlClient.SqlParameter("@parentId", parentId)
        params(2) = New SqlClient.SqlParameter("@item", item)

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, SQL, params)

        ' Clearing inside the loop does not affect the remaining iterations, because the caller
        ' already split the value.
        hidRemoveContainer.Value = ""
    End Sub

    ''' <summary>
    ''' Reloads the edited holder and walks its containers with 1-based indexing from 1 to Count,
    ''' then returns the holder.
    ''' </summary>
    Private Function SelectedPartRender() As Obj
        Dim selectedHolder As New Obj
        selectedHolder.Load(HolderId)

        Dim imgPath As String = "img/class/class4M.gif"

        Dim SelectedWriter As New System.Text.StringBuilder
        Dim Cont As Obj

        For index As Integer = 1 To selectedHolder.Containers.Count

            Cont = selectedHolder.Containers.Item(index)
            SelectedWriter.AppendLine(String.Format("<div id='Container{0}' container='{0}' sourceid='1'><img height='20' width='20' src='{1}' /><span>{2}</span></div>", Cont.Id, imgPath, Cont.Caption))

        Next

        Return selectedHolder

    End Function

    ''' <summary>
    ''' Lists one library's readable containers and rubrics as HTML rows. Each row's rel attribute
    ''' carries the row's data for the client script. The library id comes from the property
    ''' "&lt;libraryType&gt;LibraryId", for example ContainerLibraryId.
    ''' </summary>
    Private Sub PartLibraryRender(ByVal libraryType As String, ByVal writer As System.Text.StringBuilder)

        Dim LibraryObj As New Container
        Dim ImgObjPath As String
        Dim ImgIconPath As String
        Dim ImgFolderPath As String
        Dim sourceID As String

        'CU IMG PATH
        If libraryType = "Container" Then
            ImgObjPath = "img/class/class4M.gif"
            ' -2 for Container and 0 for CUPart are the same values batch_CreateNewItems treats as
            ' copy (negative) and relation (zero).
            sourceID = "-2"
        Else
            ImgObjPath = "img/class/class4.gif"
            sourceID = "0"
        End If

        'Folder Icon
        ImgFolderPath = "img/class/class2.gif"

        Dim CurrentPage As New Page
        Dim mailId As Integer
        ' Despite its name, mailId holds the page_id query value.
        Integer.TryParse(Request.QueryString("page_id"), mailId)

        'Get Page Object
        Dim pageParent As Objects
        Dim ParentMail As New Mail
        ParentMail.Load(mailId)
        Dim strData As String

        'Get parent of the Mail 
        If ParentMail.ClassId = CUClass.Mail Then 'Blog Entry
            ' For a Mail object, the library comes from the first Delivery parent (1-based index),
            ' and its caption is written as a header.
            pageParent = ParentMail.GetParentObjects(CUClass.Delivery) 'Blog entries
            LibraryObj.Load(CType(pageParent(1).Properties(libraryType & "LibraryId").Value, Integer))
            LibraryObj.LanguageCode = CurrentPage.LanguageCode
            writer.AppendLine("<div>" & HttpUtility.HtmlEncode(LibraryObj.Caption) & "</div>")
        Else
            'Get Library Object
            If CurrentPage.Properties(libraryType & "LibraryId").Value <> "" Then
                'Load from Page
                LibraryObj.Load(CType(CurrentPage.Properties(libraryType & "LibraryId").Value, Integer))
            ElseIf CurrentPage.Web.Properties(libraryType & "LibraryId").Value <> "" OrElse Utility.GetSettingValue(libraryType & "LibraryId") <> "" Then
                'Load from Web or Setting
                If CurrentPage.Web.Properties(libraryType & "LibraryId").Value <> "" Then
                    'Web
                    LibraryObj.Load(CType(CurrentPage.Web.Properties(libraryType & "LibraryId").Value, Integer))
                Else
                    'Setting
                    LibraryObj.Load(CType(Utility.GetSettingValue(libraryType & "LibraryId"), Integer))
                End If
                LibraryObj.LanguageCode = CurrentPage.LanguageCode
                writer.AppendLine("<div>" & HttpUtility.HtmlEncode(LibraryObj.Caption) & "</div>")
            End If
        End If

        'Get Container in Library
        For Each htmlContainer As Container In LibraryObj.Containers
            If htmlContainer.ReadPermission Then
                ImgIconPath = htmlContainer.Properties("TemplateIcon").Value
                ' Containers without a TemplateIcon fall back to the library type's class icon.
                If ImgIconPath = "" Then ImgIconPath = ImgObjPath

                ' Doubled braces are String.Format escapes. Container 55 "Intro" from the
                ' Container library gives {parent_id: '55', obj_id: '-2', icon:
                ' 'img/class/class4M.gif', caption: 'Intro'}. parent_id carries the container's
                ' own Id and obj_id carries sourceID.
                strData = "{{parent_id: '{0}', obj_id: '{1}', icon: '{2}', caption: '{3}'}}"
                ' The caption is JavaScript-encoded here. The whole string is then
                ' HTML-attribute-encoded when placed in rel.
                strData = String.Format(strData, htmlContainer.Id, sourceID, ImgIconPath, HttpUtility.JavaScriptStringEncode(htmlContainer.Caption))

                'Render
                writer.AppendLine(String.Format("<div rel=""{4}"" class='objType' sourceid='{0}' id='Container{1}' container='{1}'><img height='20' width='20' src='{2}' /><span>{3}</span></div>", sourceID, htmlContainer.Id, ImgIconPath, HttpUtility.HtmlEncode(htmlContainer.Caption), HttpUtility.HtmlAttributeEncode(strData)))
            End If
        Next

        'Get Rubric in Library
        For Each htmlRub As Rubric In LibraryObj.Rubrics
            ' Rubrics that are read-only or not readable are skipped entirely. Plain And evaluates
            ' both properties.
            If Not htmlRub.IsReadOnly And htmlRub.ReadPermission Then
                Dim interalContent As StringBuilder = New StringBuilder()
                Dim strContent As String = String.Empty

                For Each htmlContainer As Container In htmlRub.Containers
                    ImgIconPath = htmlContainer.Properties("TemplateIcon").Value
                    If ImgIconPath = "" Then ImgIconPath = ImgObjPath
                    strData = "{{parent_id: '{0}', obj_id: '{1}', icon: '{2}', caption: '{3}'}}"
                    strData = String.Format(strData, htmlContainer.Id, sourceID, ImgIconPath, HttpUtility.JavaScriptStringEncode(htmlContainer.Caption))

                    ' Rubric rows carry the AddPart_InVisibleRow class and otherwise match the
                    ' top-level rows.
                    interalContent.AppendLine(String.Format("<div rel=""{4}"" class='objType AddPart_InVisibleRow' sourceid='{0}' id='Container{1}' container='{1}'><img height=""20"" width=""20"" src='{2}' /><span>{3}</span></div>", sourceID, htmlContainer.Id, ImgIconPath, HttpUtility.HtmlEncode(htmlContainer.Caption), HttpUtility.HtmlAttributeEncode(strData)))

                    If String.IsNullOrEmpty(strContent) Then
                        ' Builds the folder's id list. Containers 55 and 56 give
                        ' "Container55|Container56", which addPart.toggleFolder receives.
                        strContent = String.Format("Container{0}", htmlContainer.Id)
                    Else
                        strContent += String.Format("|Container{0}", htmlContainer.Id)
                    End If

                Next

                'Render
                writer.AppendLine(String.Format("<div onclick=""addPart.toggleFolder('{0}')"" Style='cursor:pointer'><img  src='{1}' style='border:0px' />{2}</div>", strContent, ImgFolderPath, HttpUtility.HtmlEncode(htmlRub.Caption)))
                ' The folder header is written before its rows, so the rows follow it in the
                ' markup.
                writer.AppendLine(interalContent.ToString)
            End If
        Next

    End Sub
    ''' <summary>ReorderPlaceHolder.</summary>

    Private Sub ReorderPlaceHolder(ByVal placeholderId As Integer)
        Dim placeholderObj As New Obj(placeholderId)
        ' Called before a new relation is added to the holder, so existing child positions are
        ' renumbered first.
        placeholderObj.Admin.ReOrderChildRelation()
    End Sub

    Private Sub TrashDrop(ByVal containerId As Integer, ByVal sourcePlaceHolderId As Integer)

        Dim ContainerToTrash As New Obj(containerId)
        ' The resource-file queue is captured before any deletion step runs. It is used only in
        ' the full-trash branch.
        Dim _resourceFilesDeleteQueue As DeleteResourceDto = UtilCommon.GetDeleteResourceFiles(ContainerToTrash)

        'Container is dropped onto trash
        'If it has more than 1 parent, it is simply removed from the Source PlaceHolder!

        If ContainerToTrash.ParentRelations.Count > 1 Then
            ' A container with more than one parent only loses its link to the source holder,
            ' whose remaining children are then reordered.
            ContainerToTrash.DeleteRelationTo(sourcePlaceHolderId)
            ReorderPlaceHolder(sourcePlaceHolderId)
        Else
            ' Sole-parent containers are removed fully, in order: children's shadow objects, child
            ' file objects, the container itself, then the queued resource files.
            ObjAdmin.DeleteShadowObjectsForChildren(containerId)
            UtilDirectory.DeleteChildrenFileObjects(ContainerToTrash)
            ContainerToTrash.Trash()
            UtilCommon.DeleteResourceFiles(_resourceFilesDeleteQueue, True)
        End If

    End Sub

    ''' <summary>CopyToPlaceHolder.</summary>

    Private Sub CopyToPlaceHolder(ByVal containerId As Integer, ByVal placeHolderId As Integer, ByVal position As Integer)
        Dim containerFrom As New Obj(containerId)

        ' Reorders before the copy, so the new relation's position is set after renumbering.
        Me.ReorderPlaceHolder(placeHolderId)
        Dim containerTo As Obj
        ' The copy is a new object. Its relation to the holder gets the requested position.
        containerTo = containerFrom.Admin.Copy(placeHolderId, True)
        containerTo.GetRelationTo(placeHolderId).Position = position
        Try
            Dim web_page_id As Integer = 0
            If Request.QueryString("page_id") IsNot Nothing Then
                Int32.TryParse(Request.QueryString("page_id").ToString(), web_page_id)
            End If

            ' Without a numeric page_id, categories come from the holder itself.
            If Not (web_page_id > 0) Then
                web_page_id = placeHolderId
            End If

            ObjAdmin.CopyCategories(web_page_id, containerTo.Id)

            'Auto grant View and Read permission
            ObjAdmin.BequeathCategories(containerTo.Id, web_page_id, "1,2")
        Catch ex As Exception

        End Try

        ' Starts the create workflow only when one is assigned, meaning a positive Id.
        If containerTo.Events("create").Workflow.Id > 0 Then
            containerTo.Events("create").Workflow.Start()
        End If
    End Sub

    ''' <summary>RelationToPlaceHolder.</summary>

    Private Sub RelationToPlaceHolder(ByVal containerId As Integer, ByVal placeHolderId As Integer, ByVal position As Integer)
        Dim containerFrom As New Obj(containerId)

        Me.ReorderPlaceHolder(placeHolderId)

        ' Links the existing container without copying it, as a normal hierarchical relation.
        ObjAdmin.InsertRelation(placeHolderId, containerFrom.Id, RelationMode.Normal, RelationType.Hierarchical)
        containerFrom.GetRelationTo(placeHolderId).Position = position
    End Sub

    Private Sub ChangeRelation(ByVal objectID As Integer, ByVal oldParentObjID As Integer, ByVal newParentObjID As Integer, ByVal position As Integer)
        Dim currentObj As New Obj(objectID)
        ' The same UpdateRelation call is issued once for each relation in currentObj.Relations.
        ' An object with no relations is not updated.
        For Each rlt As Relation In currentObj.Relations
            ObjAdmin.UpdateRelation(oldParentObjID, newParentObjID, objectID, position)
        Next
    End Sub

    Private Sub UpdatePosition(ByVal containerId As Integer, ByVal position As Integer)
        Dim holder As New Obj(containerId)
        ' The position is set on the relation to the edited holder from the hidden field, not to
        ' the holder named in the submitted line.
        holder.GetRelationTo(HolderId).Position = position
    End Sub

    ''' <summary>btnSave_Click.</summary>

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        'batch_var objNew - new relation to create, comma delimited strings: each new line represents a new relation
        'ex:  
        'parentID, oldParentID, objectID, createdObjID (negative), position
        'parentID, oldParentID, objectID, relationType (positive), position

        Dim batchValue As String = Request.Form("objNew")
        batch_CreateNewItems(batchValue)

        'batch_var objDelete - container to delete
        'ex:
        'parentID, objectID

        batchValue = Request.Form("objDelete")
        batch_DeleteItems(batchValue)

        'batch_var objMove - Move object from old parent to new parent
        'ex:
        'parentID, oldParentID, objectID, position

        batchValue = Request.Form("objMove")
        batch_MoveItems(batchValue)

        'batch_var objPosition - changes position of the container
        'ex:
        'parentID, objectID, newPosition

        batchValue = Request.Form("objPosition")
        batch_ReorderItems(batchValue)

        If Not Session("objStorage") Is Nothing Then Session.Remove("objStorage")

        ' Removes any existing flag first, so repeated saves don't pile up &reload=true.
        Dim urlpath As String = Request.Url.ToString.Replace("&reload=true", "")

        Response.Redirect(urlpath & "&reload=true")

    End Sub

    ''' <summary>
    ''' Only Page, Mail and BlogPage objects are searched. Their Template property is mapped to a
    ''' physical file so placeholder controls can be detected in it.
    ''' </summary>
    Private Function GetPlaceHolderList(ByVal page_id As Integer) As List(Of Obj)
        Dim holders As List(Of Obj) = New List(Of Obj)
        Dim objPage As New Obj
        objPage.Load(page_id)

        If (objPage.ClassId = CUClass.Page Or objPage.ClassId = CUClass.Mail Or objPage.ClassId = CUClass.BlogPage) Then
            Dim pageTemplatePath As String = objPage.Properties("Template").Value
            pageTemplatePath = Server.MapPath(pageTemplatePath)
            LoadContainersFromChild(holders, objPage, Nothing, pageTemplatePath)
        End If
        Return holders
    End Function

    ''' <summary>
    ''' Depth-first search of the container tree. A placeholder or a ContainerType "2" child is
    ''' collected and not searched further. Any other child is recursed into, while pa stays the
    ''' page.
    ''' </summary>
    Private Sub LoadContainersFromChild(ByVal list As List(Of Obj), ByVal pa As Obj, ByVal cont As Obj, ByVal filePath As String)
        If cont Is Nothing Then cont = pa
        Dim isPlaceHolder As Boolean

        For Each child As Obj In cont.Containers
            isPlaceHolder = Utility.IsContainPlaceHolderControl(cont, child.Id, filePath)
            If isPlaceHolder Or child.Properties("ContainerType").Value = "2" Then
                'The container is the placeholder or Fullscreen container
                list.Add(child)
            Else
                LoadContainersFromChild(list, pa, child, filePath)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Emits one comma-terminated JSON object per child. Container 55 "Intro" at position 3 in
    ''' holder 12 gives {"obj_id": 55, "status": "update", "typeObjID": null, "oldParentID": 12,
    ''' "caption": "Intro", "position": "3"},. {4} is the double-quote character.
    ''' </summary>
    Private Function RenderDataToJSON(ByVal ContID As Integer) As String
        Dim holder As New Obj
        holder.Load(ContID)

        Dim Cont As Container
        Dim JsonWriter As String = ""
        Dim serializer As New JavaScriptSerializer()

        For index As Integer = 1 To holder.Containers.Count
            Cont = holder.Containers(index)

            JsonWriter &= String.Format("{{{4}obj_id{4}: {0}, {4}status{4}: {4}update{4}, {4}typeObjID{4}: null, {4}oldParentID{4}: {1}, {4}caption{4}: {2}, {4}position{4}: {4}{3}{4}}},",
                                        Cont.Id, holder.Id, serializer.Serialize(Cont.Caption), Cont.Position, """")
        Next
        Return JsonWriter
    End Function

    Private Sub batch_CreateNewItems(ByVal str As String)
        'structure ex1:   '12,14,10,-2,2                  ONLY FOR DOCUMENT TO ANOTHER DOCUMENT
        'char[0] = (int)holderID,
        'char[1] = (int)oldParentID,
        'char[2] = (int)objectID,
        'char[3] = (int)documentID,
        'char[4] = (int)position

        'structure ex2: '12,14,32,1,4                     ONLY FOR DOCUMENTTYPEID TO CONTAINER
        'char[0] = (int)holderID,
        'char[1] = (int)oldParentID,
        'char[2] = (int)objectID,
        'char[3] = (int)typeDocumentID,
        'char[4] = (int)position

        'seperate new page and old page
        Dim newItems() As String = str.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        For Each item As String In newItems
            'seperate fields
            Dim chars() As String = item.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            Dim placeHolderID As Integer = 0
            Dim oldParentID As Integer = 0
            Dim objectID As Integer = 0
            Dim newObjType As Integer = -2 '-2 Copy
            Integer.TryParse(chars(0), placeHolderID)
            Integer.TryParse(chars(1), oldParentID)
            Integer.TryParse(chars(2), objectID)
            ' A non-numeric fourth field yields 0 (relation), not -2, because TryParse writes 0 on
            ' failure.
            Integer.TryParse(chars(3), newObjType)

            If newObjType < 0 Then           'COPY
                ' The line's oldParentID field is passed as the container and objectID as the
                ' position. For example "12,14,10,-2,2" copies container 14 into holder 12 at
                ' position 10, and the fifth field is not read.
                Me.CopyToPlaceHolder(oldParentID, placeHolderID, objectID)
                Dim holderContainer As Obj = New Obj(placeHolderID)
                If holderContainer.ParentPages.Count > 0 Then
                    ' After a copy, the template path is copied to file objects of the holder's
                    ' first parent page, if it has one.
                    UtilDirectory.CopyPathTemplatePathToFileObj(holderContainer.ParentPages(1))
                End If
            ElseIf newObjType = 0 Then       'RELATION
                Me.RelationToPlaceHolder(oldParentID, placeHolderID, objectID)
            ElseIf newObjType = 1 Then       'Change Position Only
                ' Values above 1 match no branch and are ignored.
                Me.UpdatePosition(oldParentID, objectID)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Each line re-parents one object. For example "12,14,32,4" moves object 32 from parent 14 to
    ''' holder 12 at position 4.
    ''' </summary>
    Private Sub batch_MoveItems(ByVal str As String)

        'structure ex:    '12,14,32,4                     
        'char[0] = (int)holderID,
        'char[1] = (int)oldParentID,
        'char[2] = (int)objectID,
        'char[3] = (int)position

        'seperate new page and old page
        Dim newItems() As String = str.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        For Each item As String In newItems
            'seperate fields
            Dim chars() As String = item.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            Dim placeHolderID As Integer = 0
            Dim oldParentID As Integer = 0
            Dim objectID As Integer = 0
            Dim position As Integer = 0
            Integer.TryParse(chars(0), placeHolderID)
            Integer.TryParse(chars(1), oldParentID)
            Integer.TryParse(chars(2), objectID)
            Integer.TryParse(chars(3), position)

            Me.ChangeRelation(objectID, oldParentID, placeHolderID, position)

        Next

    End Sub

    Private Sub batch_ReorderItems(ByVal str As String)

        'structure ex:   '12,,14,1                       
        'char[0] = (int)holderID,
        'char[1] = (int)updateParentID,
        'char[2] = (int)objectID,
        'char[3] = (int)position

        'seperate new page and old page
        Dim newItems() As String = str.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        For Each item As String In newItems
            'seperate fields
            Dim chars() As String = item.Split(",".ToCharArray, StringSplitOptions.None)

            Dim placeHolderID As Integer = 0
            Dim updateParentID As Integer = 0
            Dim objectID As Integer = 0
            Dim position As Integer = 0
            Integer.TryParse(chars(0), placeHolderID)
            Integer.TryParse(chars(1), updateParentID)
            If updateParentID = 0 Then updateParentID = placeHolderID
            Integer.TryParse(chars(2), objectID)
            Integer.TryParse(chars(3), position)

            ' With the fallback, ChangeRelation(14, 12, 12, 1) only repositions object 14 within
            ' holder 12.
            Me.ChangeRelation(objectID, placeHolderID, updateParentID, position)

        Next

    End Sub

    ''' <summary>
    ''' Each line removes one container from a holder. For example "12,10" calls TrashDrop(10, 12).
    ''' </summary>
    Private Sub batch_DeleteItems(ByVal str As String)

        'structure ex:   '12,10                          
        'char[0] = (int)holderID,
        'char[1] = (int)objectID,

        'seperate new page and old page
        Dim newItems() As String = str.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        For Each item As String In newItems
            'seperate fields
            Dim chars() As String = item.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            Dim placeHolderID As Integer = 0
            Dim objectID As Integer = 0
            Integer.TryParse(chars(0), placeHolderID)
            Integer.TryParse(chars(1), objectID)

            'This postback handler processes records submitted from client code. 
            'Here we have actel 1, 2, 3 records and postbacked information about these objects
            'The objects already deleted via ajax calls from client code and asynchronously. (deletes records from database.)
            'In postback user submits his designs. And if data submission needed then updating or inserting data have place here.
            'Records with action type 'delete' are typically already processed via ajax calls. (Except deleting containers from placeholders)
            'Until this time all other actions take place in the database, 
            'so we have such call which is needed only for an action like delete container relation.

            Me.TrashDrop(objectID, placeHolderID)

        Next

    End Sub

End Class
