Imports System.Web.UI
Imports System.Linq
Imports Renmenex.ContentUpdate
Imports System.Web
Imports System.ComponentModel
Imports System.Text
Imports System.Globalization
Imports System.Collections.Specialized

''' <summary>
''' Renders the list editor for the object sets of a parent ContainerEditor. For each set it writes
''' a caption, action buttons and a paged grid of entries. LoadData resolves which set and entry are
''' open from the dash-separated OpenPath, and ProcessPostBack handles the AddEntry event. Both hand
''' the open entry to a child ContainerEditor.
''' </summary>
<ToolboxData("<{0}:ObjectSetEditor runat=server></{0}:ObjectSetEditor>")> _
Public Class ObjectSetEditor
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' The set being worked on. Render overwrites it on every loop iteration, so after Render it
    ''' holds the last set in mObjectSets, and every helper called from Render reads it as the
    ''' current set.
    ''' </summary>
    Private mObjectSet As ObjectSet
    Private mObjectSets As ObjectSets
    Private mOpenPath As String
    ''' <summary>
    ''' Index in the split open path where this editor's object-set id sits. Elements before it
    ''' belong to ancestors, and the element after it is the open entry id.
    ''' </summary>
    Private mLevel As Integer
    Private mActiveContainer As Container
    Private mSubContainerUI As ContainerEditor
    ''' <summary>
    ''' OpenPath split into ids. LoadData fills it with a plain split; otherwise Render fills it
    ''' once through Utility.CleanupPath. MakeGrid reads it to build row links, so LoadData or
    ''' Render must have set it first.
    ''' </summary>
    Private mPathArray() As String
    Private mActiveObjectSet As String

    ''' <summary>
    ''' Search textboxes are named with this prefix plus the grid column name. BuildSearchFields
    ''' recognises posted fields by the prefix and strips it to get the column it filters on.
    ''' </summary>
    Private Const SearchFieldPrefix As String = "SEARCH-FIELD-"
    ''' <summary>
    ''' Used both as the submit button's name, which MakeGrid looks for in Request.Form, and as its
    ''' element id, which the SearchOnEnter script clicks.
    ''' </summary>
    Public Const SubmitSearchButton As String = "SEARCH-BUTTON"
    Public Const SubmitResetButton As String = "RESET-BUTTON"

    ''' <summary>
    ''' Session keys for the saved search form and the last applied filter. MakeGrid sets them per
    ''' object-set id before any search helper reads them, so each set keeps its own filter in the
    ''' session.
    ''' </summary>
    Private SearchSessionName As String = String.Empty
    Private SearchSessionPreviousValueName As String = String.Empty
    ''' <summary>
    ''' Attribute added to every search textbox so that pressing Enter calls the SearchOnEnter
    ''' function emitted by GenScriptCheckKeypress.
    ''' </summary>
    Private SubmitOnEnterScript As String = "onkeypress=""SearchOnEnter(event)"""

    ''' <summary>
    ''' Must be set before LoadData or Render runs: its Container.LanguageCode filters the sets, its
    ''' PagerParameters hold paging state, and child editors are registered on it.
    ''' </summary>
    Public ParentContainerUI As ContainerEditor
    ''' <summary>
    ''' UI language id as text. It falls back to "0" when Identity.UILanguageId throws, and it is
    ''' passed to the labelling lookup and to the wysiwyg-column query.
    ''' </summary>
    Private MaskLanguage As String
    Public CULabelling As Renmenex.Labelling.Labelling

    ''' <summary>
    ''' In blog mode the caption is omitted, the add button calls newEntryAsync, and row paths are
    ''' rebuilt to contain the parent id.
    ''' </summary>
    Public IsBlogMode As Boolean
    ''' <summary>
    ''' When set, rows carry data attributes for script-driven opening instead of an onclick
    ''' handler, and the pager gets the same flag.
    ''' </summary>
    Public IsAsync As Boolean

    Public Property ObjectSet() As ObjectSet
        Get
            Return Me.mObjectSet
        End Get
        Set(ByVal value As ObjectSet)
            Me.mObjectSet = value
        End Set
    End Property

    Public Property ObjectSets() As ObjectSets
        Get
            Return mObjectSets
        End Get
        Set(ByVal value As ObjectSets)
            mObjectSets = value
        End Set
    End Property

    ''' <summary>
    ''' Dash-separated chain of ids such as "5-12-99-300". It may carry an "#anchor-N" suffix, which
    ''' LoadData removes.
    ''' </summary>
    <Bindable(True), Category("Appearance")> _
    Public Property OpenPath() As String
        Get
            Return Me.mOpenPath
        End Get
        Set(ByVal Value As String)
            mOpenPath = Value
        End Set
    End Property

    <Bindable(True), Category("Appearance")> _
    Public Property Level() As Integer
        Get
            Return Me.mLevel
        End Get
        Set(ByVal Value As Integer)
            mLevel = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)

        ' The language is resolved before anything else because CULabelling, which every button
        ' label uses, is built from it.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId.ToString()
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        ' The null check comes after the labelling setup, so a null writer still costs the
        ' language lookup but fails before any output.
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If
        Dim objset As ObjectSet
        If mObjectSets IsNot Nothing Then
            For Each objset In mObjectSets
                mObjectSet = objset
                ' Sets whose LanguageCheck fails for the parent container's language are skipped
                ' entirely, with no caption, grid or buttons.
                If mObjectSet IsNot Nothing AndAlso mObjectSet.LanguageCheck(Me.ParentContainerUI.Container.LanguageCode) Then
                    ' Each set renders inside its own Try, so an exception in one set is traced
                    ' and the remaining sets still render. The output already written for the
                    ' failing set stays partial.
                    Try
                        If Not Me.IsBlogMode Then
                            writer.WriteFullBeginTag("p")
                            writer.Write(Me.mObjectSet.Caption)
                            writer.WriteEndTag("p")
                        End If
                        ' Active content property sets without a select procedure get an action
                        ' div holding the source page link and/or the selection definition,
                        ' depending on which of the two checks pass.
                        If UtilCommon.IsActiveContentProperty(mObjectSet) OrElse UtilCommon.IsActiveContentPropertyDefinition(mObjectSet) Then
                            If mObjectSet.Properties("SelectDataStoreProcedure").Value.Trim() = "" Then
                                Dim sb As New StringBuilder
                                If UtilCommon.IsActiveContentProperty(mObjectSet) Then
                                    sb.Append(UtilCommon.GetContentPropertySourcePage(mObjectSet))
                                End If
                                If UtilCommon.IsActiveContentPropertyDefinition(mObjectSet) Then
                                    sb.Append(UtilCommon.RenderContentPropertySelectionDefSrc(mObjectSet))
                                End If
                                writer.Write("<div class=""action"">" + sb.ToString + "</div>")
                            End If
                        End If
                        ' The path array is computed only once per editor, so later sets in the
                        ' loop reuse the array from the first set or from LoadData.
                        If mPathArray Is Nothing Then
                            mPathArray = Utility.CleanupPath(Me.mOpenPath)
                        End If

                        'Eintraege auflisten
                        If Not ParentContainerUI.PagerParameters Is Nothing Then
                            Me.MakeGrid(writer, mObjectSet.Id)
                        End If

                        ' Read-only sets get no action bar, so they have no add, load, column,
                        ' import, search or upload buttons.
                        If Not Me.mObjectSet.IsReadOnly Then
                            writer.Write("<div class=""action"">")
                            Dim libraryId As Integer
                            ' The template drop-down appears only when ContainerLibraryID parses
                            ' as an integer. ProcessPostBack reads the posted ContainerTemplateId
                            ' from it.
                            If Integer.TryParse(mObjectSet.Properties("ContainerLibraryID").Value, libraryId) Then
                                renderLibraryDropDown(writer, libraryId)
                            End If

                            ' Builds the path the new entry will open under. With mPathArray
                            ' {"5","12","40","7"}, mLevel 2, parent 40 and set 99: the join gives
                            ' "5-12", parent 40 is missing so "-40" is added, then "-99" gives
                            ' "5-12-40-99".
                            Dim pathstr As String = ""
                            ' If the path is shorter than the level, the whole path is used with
                            ' the parent id appended. The check below then finds the parent
                            ' already present and adds nothing.
                            If mPathArray.Length >= mLevel Then
                                pathstr = String.Join("-", mPathArray, 0, mLevel)
                            Else
                                pathstr = String.Join("-", mPathArray) & "-" & mObjectSet.Parent.Id
                            End If
                            If Array.IndexOf(pathstr.Split("-"c), mObjectSet.Parent.Id.ToString()) < 0 Then
                                pathstr = pathstr & "-" & mObjectSet.Parent.Id
                            End If
                            pathstr = pathstr + "-" & mObjectSet.Id
                            ' Duplicates are removed and, for sets under a blog content holder,
                            ' elements outside the set's parent path are dropped.
                            pathstr = Utility.RemoveDuplicate(Me.CleanupPath(pathstr))

                            If Me.IsBlogMode Then
                                writer.Write("<input type=""Button"" name=""Button"" Onclick=""newEntryAsync(this, {1}, '{0}')"" value=""{2}"" />", pathstr, Me.mObjectSet.Id, Me.CULabelling.getString("AddRowButton"))
                            Else
                                ' The anchor on the parent id lets the client return to this set's
                                ' position after the new entry loads.
                                writer.Write("<input type=""Button"" name=""Button"" Onclick=""newEntry('{0}#anchor-{3}',{1},this)"" value=""{2}"" />", pathstr, mObjectSet.Id, CULabelling.getString("AddRowButton"), mObjectSet.Parent.Id)
                            End If
                            Dim oMaster As Container = Me.mObjectSet.GetMaster
                            ' The category button needs both conditions: CUListMasterCategory is
                            ' "1" and Categories is "1" or "2".
                            If oMaster.Properties("CUListMasterCategory").Value = "1" And (oMaster.Properties("Categories").Value = "1" Or oMaster.Properties("Categories").Value = "2") Then writer.Write("<input type=""Button"" name=""Button"" Onclick=""CategoryWindow({0})"" value=""{1}"" />", oMaster.Id, CULabelling.getString("MasterCategories"))

                            ' searchAllowed is inserted as a bare JavaScript literal, so it must
                            ' stay exactly "true" or "false".
                            Dim searchAllowed As Object = "false"
                            If mObjectSet.Properties("ContainerSetSelectionSearch").Value = "1" Then searchAllowed = "true"
                            If mObjectSet.Properties("SelectDataStoreProcedure").Value.Length > 0 Then

                                ' The select-data button and the load button both call
                                ' loadContentList for content property definitions. They differ
                                ' only in the last argument, 0 here and 1 for the load button.
                                If UtilCommon.IsActiveContentPropertyDefinition(mObjectSet) Then
                                    writer.Write("<input type=""button"" name=""loadButton2"" onclick=""loadContentList('" & mObjectSet.Id.ToString() & "', " & mObjectSet.LanguageCode & ", " & searchAllowed & ", " & "0" & " )"" value=""" & CULabelling.getString("SelectDataButton") & """ />")
                                Else
                                    writer.Write("<input type=""button"" name=""loadButton2"" onclick=""loadContainerSet2('" & mObjectSet.Id.ToString() & "', " & mObjectSet.LanguageCode & ", " & searchAllowed & " )"" value=""" & CULabelling.getString("SelectDataButton") & """ />")
                                End If

                            End If
                            If mObjectSet.Properties("Load Button").Value = "true" Then
                                If UtilCommon.IsActiveContentPropertyDefinition(mObjectSet) Then
                                    writer.Write("<input type=""button"" name=""loadButton"" onclick=""loadContentList('" & mObjectSet.Id.ToString() & "', " & mObjectSet.LanguageCode & ", " & searchAllowed & ", " & "1" & " )"" value=""{1}"" />", mObjectSet.Id, CULabelling.getString("LoadButton"))
                                Else
                                    writer.Write("<input type=""button"" name=""loadButton"" onclick=""loadContainerSet('{0}')"" value=""{1}"" />", mObjectSet.Id, CULabelling.getString("LoadButton"))
                                    ' Hidden placeholder "Mess" plus the set id, written next to
                                    ' the non-definition load button.
                                    writer.Write("<br><div style=""display:none;"" id=""Mess{0}""></div> ", mObjectSet.Id)
                                End If
                            End If
                            ' The add-column button appears only when Locked is exactly "false".
                            ' Any other value, including an empty one, hides it.
                            If mObjectSet.Properties("Locked").Value = "false" Then
                                writer.Write("<input type=""button"" name=""addColumnButton"" onclick=""newColumn('{0}')"" value=""{1}"" />", Me.mObjectSet.Id, CULabelling.getString("AddColumnButton"))
                            End If
                            If mObjectSet.Properties("AllowImageImport").Value.ToLower = "true" Then
                                ' Values taken from the query string and web id are escaped by
                                ' ScriptAttributeEncode because they end up inside a quoted
                                ' JavaScript string inside an HTML attribute.
                                writer.Write("<input type=""button"" name=""GaleryImport"" onclick=""showGaleryImport('" & mObjectSet.Id & "', '" & ScriptAttributeEncode(Me.WebID()) & "', '" & mObjectSet.LanguageCode & "', '" & ScriptAttributeEncode(System.Web.HttpContext.Current.Request.QueryString("page_id")) & "', '" & mObjectSet.ParentId & "-" & ScriptAttributeEncode(System.Web.HttpContext.Current.Request.QueryString("page_id")) & "')"" value =""" & CULabelling.getString("ImageUploadButton") & """ />")
                            End If
                            If mObjectSet.Properties("ContainerSetListSearch").Value.Equals("1", StringComparison.OrdinalIgnoreCase) OrElse mObjectSet.Properties("ContainerSetListSearch").Value.Equals("true", StringComparison.OrdinalIgnoreCase) Then
                                ' Both are submit buttons, so MakeGrid sees their names in
                                ' Request.Form on postback and tells apply from reset.
                                writer.Write("<input type=""submit"" name=""" & SubmitSearchButton & """ id=""" & SubmitSearchButton & """ value=""" & CULabelling.getString("ApplyFilterButton") & """ />")
                                writer.Write("<input type=""submit"" name=""" & SubmitResetButton & """ value=""" & CULabelling.getString("ResetAllFiltersButton") & """ />")
                                writer.Write(GenScriptCheckKeypress())
                            End If
                            'Datei uploaden
                            Dim fileUploadSetting As String = mObjectSet.Properties("AllowFileUpload").Value.ToLower
                            If fileUploadSetting.Equals("1") OrElse fileUploadSetting.Equals("2") Then
                                Dim fileUpload As String = ""
                                Dim uploadlabel As Object
                                If fileUploadSetting.Equals("2") Then
                                    Dim pageObj As Obj = Utility.ParentClassObject(CUClass.Page, mObjectSet)
                                    Dim fileDirectoryDefaultPage As Object = mObjectSet.Properties("FileDirectoryDefaultPage").Value.Trim()
                                    Dim fileDefaultPart As Object = mObjectSet.Properties("FileDefaultPart").Value.Trim()
                                    ' In directory mode the button is built only when the page's
                                    ' PageAsFileDirectory is not "0". Otherwise fileUpload stays
                                    ' empty and an empty string is written.
                                    If Not pageObj.Properties("PageAsFileDirectory").Value.Equals("0") Then

                                        uploadlabel = CULabelling.getString("FileDirectoryUploadButton")
                                        ' Pipe-separated event text passed to sendButton: Upload,
                                        ' page id, default directory page, default part, language
                                        ' code and web id, in that order.
                                        Dim uploadEvent As Object = "Upload|" & pageObj.Id & "|" & fileDirectoryDefaultPage & "|" & fileDefaultPart & "|" & mObjectSet.LanguageCode & "|" & mObjectSet.WebId

                                        fileUpload = "<input type=""button"" name=""uploadbutton"" id=""uploadbutton"" value=""" & uploadlabel & """ onclick=""sendButton('" & uploadEvent & "',this)"">"
                                    End If
                                Else
                                    uploadlabel = CULabelling.getString("FileUploadButton")
                                    fileUpload = "<input type=""button"" name=""FileBulkUpload"" onclick=""showFileBulkUpload('" & mObjectSet.Id & "', '" & ScriptAttributeEncode(Me.WebID()) & "', '" & mObjectSet.LanguageCode & "', '" & ScriptAttributeEncode(System.Web.HttpContext.Current.Request.QueryString("page_id")) & "', '" & mObjectSet.ParentId & "-" & ScriptAttributeEncode(System.Web.HttpContext.Current.Request.QueryString("page_id")) & "')"" value =""" & uploadlabel & """ />"
                                End If
                                writer.Write(fileUpload)
                            End If
                            ' Closes the action div opened for non-read-only sets. The line break
                            ' below follows every set that passed the language check.
                            writer.Write("</div>" + vbCrLf)
                        End If

                        writer.Write("<br />")
                    Catch ex As Exception
                        Trace.Write("ObjectSetEditor.Render(): " & ex.Message)
                    End Try
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Walks up the ParentContainerUI chain to the top editor and reads WebID from that page's
    ''' query string. Any exception along the way, such as a missing parent, yields "0".
    ''' </summary>
    Private Function WebID() As String
        Try
            Dim pageUI As ContainerEditor = Me.ParentContainerUI
            Do While pageUI.ParentContainerUI IsNot Nothing
                pageUI = pageUI.ParentContainerUI
            Loop
            Return pageUI.Page.Request.QueryString("WebID")
        Catch
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Escapes for JavaScript first and HTML attributes second. The browser decodes the attribute
    ''' before the script parser sees the string, so the layers must be applied in this order.
    ''' </summary>
    Private Shared Function ScriptAttributeEncode(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value))
    End Function

    ''' <summary>
    ''' Resolves the open set and the open entry from OpenPath and mLevel. It must run before
    ''' ProcessPostBack, which exits when no set was resolved.
    ''' </summary>
    Public Sub LoadData()
        mActiveObjectSet = ""

        'remove anchor
        mOpenPath = System.Text.RegularExpressions.Regex.Replace(mOpenPath, "\#anchor\-?[0-9]*", "")

        If mObjectSet Is Nothing Then ' container set to save object
            Dim pathDelimiter() As Char = "-".ToCharArray()
            ' With path "5-12-99-300" and mLevel 2, element "99" selects set 99, and element "300"
            ' is loaded as the open entry. CInt throws if the element at that index is not
            ' numeric.
            mPathArray = mOpenPath.Split(pathDelimiter)

            If mLevel < mPathArray.Length Then
                ' mObjectSets is expected to be set whenever mObjectSet is not.
                For Each objset As ObjectSet In mObjectSets
                    If objset.Id = CInt(mPathArray(mLevel)) Then
                        mObjectSet = objset
                        'check if next level is yet open
                        If mLevel + 1 < mPathArray.Length Then
                            loadActiveContainer(CInt(mPathArray(mLevel + 1)))
                        End If
                        Exit For
                    End If
                Next
            End If
        End If
        ' If no set matched, or the path stopped before mLevel, the set falls back to
        ' mObjectSets.Item(1). In that case no entry is opened.
        If mObjectSet Is Nothing AndAlso mObjectSets IsNot Nothing Then
            mObjectSet = mObjectSets.Item(1)
        End If
        If mObjectSet IsNot Nothing Then
            ' Runs only once a set is known, because CleanupPath reads mObjectSet.Parent.
            mOpenPath = CleanupPath(mOpenPath)
        End If
    End Sub


    ''' <summary>
    ''' Handles an AddEntry post for this set, matched either by the posted ActiveObjectSet field or
    ''' by the objectSetId argument. The new entry is appended to the open path and a reload script
    ''' is registered.
    ''' </summary>
    Public Sub ProcessPostBack(Optional ByVal objectSetId As Integer = 0)
        If mObjectSet Is Nothing Then
            Exit Sub
        End If
        If System.Web.HttpContext.Current.Request.Form("Event") = "AddEntry" Then
            If System.Web.HttpContext.Current.Request.Form("ActiveObjectSet") = CStr(mObjectSet.Id) Or objectSetId = mObjectSet.Id Then

                Dim newContainer As Container = mObjectSet.AddEntry()
                Dim containerTemplateId As Integer
                ' Template id 0 is the "no template" option of the library drop-down, so only
                ' positive ids copy template content into the new container.
                If Integer.TryParse(System.Web.HttpContext.Current.Request.Form("ContainerTemplateId"), containerTemplateId) Then
                    If containerTemplateId > 0 Then
                        Dim template As New Container(containerTemplateId)
                        template.Admin.CopyContent(newContainer)
                    End If
                End If

                ' is there a worklow for create event?
                If newContainer.Events("create").Workflow.Id > 0 Then
                    newContainer.Events("create").Workflow.Start()

                End If

                ' Extends the open path only with the ids it lacks, then always appends the new
                ' entry. With mOpenPath "5-12", parent 40, set 99 and new entry 301, the result is
                ' "5-12-40-99-301".
                If Array.IndexOf(mOpenPath.Split("-"c), CStr(mObjectSet.ParentId)) < 0 Then
                    mOpenPath &= "-" & mObjectSet.ParentId
                End If
                If Array.IndexOf(mOpenPath.Split("-"c), CStr(mObjectSet.Id)) < 0 Then
                    mOpenPath &= "-" & mObjectSet.Id
                End If

                mOpenPath &= "-" & newContainer.Id

                Dim objPage As System.Web.UI.Page = TryCast(System.Web.HttpContext.Current.Handler, System.Web.UI.Page)
                If objPage IsNot Nothing Then
                    ' The client reopens the path with the new entry and scrolls to the parent's
                    ' anchor. The script is registered only when the current handler is a Page.
                    objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType(), "reloadingPage", String.Format("OpenPath('{0}#anchor-{1}')", mOpenPath, mObjectSet.ParentId), True)
                End If

                ' Builds the child editor for the new entry in this same request.
                loadActiveContainer(newContainer)

            End If
        End If

    End Sub


    ''' <summary>
    ''' Loads the entry by id and stamps it with the set's language, contact, user and web ids, and
    ''' with the set id as its parent id, before building its editor.
    ''' </summary>
    Private Sub loadActiveContainer(ByVal id As Integer)
        Dim subcont As New Container
        subcont.Load(id)
        subcont.LanguageCode = Me.mObjectSet.LanguageCode
        subcont.ParentId = mObjectSet.Id
        subcont.ContactId = mObjectSet.ContactId
        subcont.UserId = mObjectSet.UserId
        subcont.WebId = mObjectSet.WebId
        loadActiveContainer(subcont)
    End Sub


    ''' <summary>
    ''' Creates the child editor one level deeper, sharing the same OpenPath and parent UI.
    ''' Assigning it to ParentContainerUI.SubContainerUI hooks it into the parent editor.
    ''' LoadData(False) is called last, after all properties are set.
    ''' </summary>
    Private Sub loadActiveContainer(ByVal subcont As Container)
        Me.mSubContainerUI = New ContainerEditor
        Me.mSubContainerUI.Container = subcont
        Me.mSubContainerUI.Level = Me.mLevel + 1
        Me.mSubContainerUI.OpenPath = Me.mOpenPath
        Me.mSubContainerUI.ParentContainerUI = ParentContainerUI
        Me.mSubContainerUI.isObjectSetEntry = True
        Me.ParentContainerUI.SubContainerUI = Me.mSubContainerUI
        mSubContainerUI.Containers = mObjectSet.Containers
        mSubContainerUI.CULabelling = Me.CULabelling
        mSubContainerUI.LoadData(False)
    End Sub

    Private Function tableCell(ByVal strValue As String, ByVal isWysiwyg As Boolean) As String
        If strValue <> "" Then
            strValue = Utility.TableCellSafe(strValue, 30, isWysiwyg)
        End If
        Return "<td nowrap>" & strValue.Trim & "&nbsp;</td>"
    End Function

    ''' <summary>
    ''' Values of columns whose names contain "Image" or "File" lose their last extension for
    ''' display, and the full name goes into the title. For example, "photo.large.jpg" shows
    ''' "photo.large". A name like ".htaccess" (pos 0) is left whole.
    ''' </summary>
    Private Function MakeTableCell(ByVal strValue As String, ByVal columnName As String, ByVal isWysiwyg As Boolean) As String
        Dim strDisplay As String = strValue
        Dim strTitle As String = " "
        If strValue <> "" Then
            If InStr(columnName, "Image") > 0 Or InStr(columnName, "File") > 0 Then
                ' kein punkt , kein suffix
                Dim pos As Integer = strValue.LastIndexOf("."c)
                If pos > 0 Then
                    strDisplay = strValue.Substring(0, pos)
                End If
                strTitle = String.Format(" title=""{0}"" ", HttpUtility.HtmlAttributeEncode(strValue.Trim()))
            End If
            ' Every non-empty value passes through Utility.TableCellSafe with 30 and the wysiwyg
            ' flag. Empty values produce an empty cell.
            strDisplay = Utility.TableCellSafe(strDisplay, 30, isWysiwyg)
        End If
        Return String.Format("<td {0} nowrap>{1}</td>", strTitle, strDisplay)
    End Function

    ''' <summary>
    ''' A column id of -1 marks a non-data column with no double-click. Data columns send
    ''' "set§column§name" through sendClick, but only when list search is off for the set.
    ''' </summary>
    Private Function headerCell(ByVal name As String, objectsetID As Integer, objectColId As Integer, ByVal cssClass As String) As String
        Dim htmlClass As String = ""
        If Not (cssClass = "") Then
            htmlClass = " class=""" & cssClass & """"
        End If

        If objectColId > -1 Then
            Dim ondblclick As String = String.Empty
            If Not IsSetListSearch(mObjectSet) Then
                ondblclick = String.Format(" ondblclick=""sendClick('{0}§{1}§{2}');"" ", objectsetID.ToString(), objectColId.ToString(), ScriptAttributeEncode(name))
            End If
            Return "<th style=""cursor:pointer"" " & ondblclick & htmlClass & ">" & HttpUtility.HtmlEncode(name) & "&nbsp</th>"
        Else
            Return "<th " & htmlClass & ">" & name & "&nbsp;</th>"
        End If
    End Function

    ''' <summary>
    ''' Same header layout as headerCell, plus a sort link from the pager and, when list search is
    ''' on, a search textbox. Data columns use the sort-link overload that carries set and column
    ''' ids. The -1 column is the fixed 30px position column.
    ''' </summary>
    Private Function MakeHeaderCell(pager As PagerEditor, ByVal sortField As String,
                                    ByVal caption As String, ByVal searchFieldname As String, objectsetID As Integer,  objectColId As Integer, ByVal cssClass As String) As String
        Dim htmlClass As String = ""
        Dim sortLink As String
        If objectColId > -1 Then
            sortLink = pager.MakeSortLink(caption, sortField, objectsetID, objectColId)
        Else
            sortLink = pager.MakeSortLink(caption, sortField)
        End If

        If Not (cssClass = "") Then
            htmlClass = String.Format(" class=""{0}""", cssClass)
        End If

        Dim th As String
        If objectColId > -1 Then
            Dim ondblclick As String = String.Empty
            If Not IsSetListSearch(mObjectSet) Then
                ondblclick = String.Format(" ondblclick=""sendClick('{0}§{1}§{2}');"" ", objectsetID.ToString(), objectColId.ToString(), ScriptAttributeEncode(caption))
            End If
            th = String.Format("<th style=""cursor:pointer"" {0} {1}>{2}&nbsp{3}</th>", ondblclick, htmlClass, sortLink, GenerateInputSearchTextbox(searchFieldname))
        Else
            th = String.Format("<th {0} style=""width:30px;"">{1}&nbsp;{2}</th>", htmlClass, sortLink, GenerateInputSearchTextbox(searchFieldname))
        End If
        Return th
    End Function

    ''' <summary>
    ''' The select is named ContainerTemplateId so ProcessPostBack can read the choice. Option 0
    ''' means no template, and each container of the library set offers its own id.
    ''' </summary>
    Private Sub renderLibraryDropDown(ByVal writer As Global.System.Web.UI.HtmlTextWriter, ByVal objectsetID As Integer)
        Dim objectSet As New ObjectSet
        objectSet.Load(objectsetID)
        writer.WriteBeginTag("select")
        writer.WriteAttribute("id", "ContainerTemplateId")
        writer.WriteAttribute("name", "ContainerTemplateId")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "0")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(CULabelling.getString("NoTemplate"))
        writer.WriteEndTag("option")
        For Each container As Container In objectSet.Containers
            writer.WriteBeginTag("option")
            writer.WriteAttribute("value", container.Id.ToString)
            writer.Write(HtmlTextWriter.TagRightChar)
            writer.Write(container.Caption)
            writer.WriteEndTag("option")
        Next
        writer.WriteEndTag("select")
    End Sub

    ''' <summary>
    ''' Writes the entry table for one set. It sets up paging and the search filter, fetches one
    ''' page of data, writes import/export buttons and the pager, then renders a header row and the
    ''' entry rows.
    ''' </summary>
    Private Sub MakeGrid(ByVal writer As Global.System.Web.UI.HtmlTextWriter, ByVal objectsetID As Integer)
        Dim statusIcons As String = ""
        Dim containerID As Integer 'EntryID
        Dim i, cnt, rowCount As Integer
        Dim hiddenName, visibleName, sColValue, position As String
        Dim totalRows As Integer = 0

        ' Get the parameters for the cu list.
        Dim parameters As PagerParameter = Me.SetPageSize(objectsetID)
        If mObjectSet IsNot Nothing Then
            SearchSessionName = SearchFieldPrefix & mObjectSet.Id
            SearchSessionPreviousValueName = "Previous-" & SearchFieldPrefix & mObjectSet.Id
        End If

        Dim searchFields As String = String.Empty
        Dim forceSearchFields As Object = False
        If IsSetListSearch(mObjectSet) Then

            ' Filters are cleared on an explicit reset, or on a fresh request that has no path or
            ' pager query and no posted form. Only the explicit reset also returns to page 0.
            If System.Web.HttpContext.Current.Request.Form(SubmitResetButton) IsNot Nothing Or (System.Web.HttpContext.Current.Request.QueryString("path") Is Nothing AndAlso System.Web.HttpContext.Current.Request.QueryString("pager") Is Nothing AndAlso System.Web.HttpContext.Current.Request.Form.Keys.Count = 0) Then
                ResetSearchFields()
                ' If pressing reset, set page index to start because as teh filter wants to return to the base view
                If System.Web.HttpContext.Current.Request.Form(SubmitResetButton) IsNot Nothing Then
                    parameters.PageIndex = 0
                    forceSearchFields = True
                End If
            ElseIf System.Web.HttpContext.Current.Request.Form(SubmitSearchButton) IsNot Nothing Or (System.Web.HttpContext.Current.Request.QueryString("pager") IsNot Nothing AndAlso System.Web.HttpContext.Current.Request.QueryString("path") IsNot Nothing AndAlso System.Web.HttpContext.Current.Request.Form.Keys.Count = 0) Then
                searchFields = BuildSearchFields()
                ' If pressing search, set page index to start because as teh filter wants to return to the base view
                'When using the Pager to navigate through the search results, there is always a Submit but we must preserve the results dependinf
                'When the user use the serach to return to the base view, there is always a serach + reset that clears the seach in such case, we must force the herach to rebuild the searchFields from the Form contents 
                If System.Web.HttpContext.Current.Request.Form(SubmitSearchButton) IsNot Nothing AndAlso (System.Web.HttpContext.Current.Session.Item(SearchSessionPreviousValueName) Is Nothing OrElse System.Web.HttpContext.Current.Session.Item(SearchSessionPreviousValueName) <> searchFields) Then
                    System.Web.HttpContext.Current.Session(SearchSessionPreviousValueName) = searchFields

                    parameters.PageIndex = 0
                    forceSearchFields = True
                End If
            End If



        End If
        ' If no filter was built this request, the last applied one from the session is used, so
        ' paging keeps the filter. After a reset the session value is Nothing.
        If searchFields = String.Empty Then
            searchFields = CType(System.Web.HttpContext.Current.Session(SearchSessionPreviousValueName), String)
        End If
        ' Whatever value GetGridData leaves in totalRows is handed to RenderPager for the page
        ' count.
        Dim cuList As DataTable = Me.mObjectSet.GetGridData(parameters.PageIndex, parameters.PageSize, parameters.SortField, parameters.SortDirection, totalRows, searchFields)

        ' Get the wysiwyg columns.
        Dim wysiwygColumns As StringCollection = Me.GetWysiwygColumns(objectsetID)
        Dim dateFieldColumns As Dictionary(Of String, String) = Me.GetDateFieldColumns(objectsetID)
        Dim importExport As String = mObjectSet.Properties("AllowImportExport").Value.ToLower

        Dim labelImportExport As String = ""
        ' At most one of the three buttons is written, because the lower-cased AllowImportExport
        ' value can equal only one of "import", "export" and "both".
        If importExport = "import" Or importExport = "export" Or importExport = "both" Then
            writer.Write("<div class=""action"">")
            If importExport = "import" Then
                labelImportExport = CULabelling.getString("ImportButton")
                writer.Write("<input type=""button"" onclick=""openImportExportWindow('{0}', '{1}', 'import')"" value=""{2}"" />&nbsp;", objectsetID, mObjectSet.LanguageCode, labelImportExport)
            End If
            If importExport = "export" Then
                labelImportExport = CULabelling.getString("ExportButton")
                writer.Write("<input type=""button"" onclick=""openImportExportWindow('{0}', '{1}', 'export')"" value=""{2}"" />", objectsetID, mObjectSet.LanguageCode, labelImportExport)
            End If
            If importExport = "both" Then
                labelImportExport = CULabelling.getString("ImportExportButton")
                writer.Write("<input type=""button"" onclick=""openImportExportWindow('{0}', '{1}', 'both')"" value=""{2}"" />", objectsetID, mObjectSet.LanguageCode, labelImportExport)
            End If
            writer.Write("</div>")
        End If

        ' Errors while building the table body are traced. The closing table and div tags after
        ' the Try are still written.
        Try
            Dim pager As PagerEditor = RenderPager(writer, objectsetID, totalRows)

            writer.WriteBeginTag("div")
            writer.WriteAttribute("class", "tablewrap")
            writer.WriteLine(HtmlTextWriter.TagRightChar)
            writer.WriteBeginTag("table")
            writer.WriteAttribute("class", "table")
            If Me.IsBlogMode Then
                writer.WriteAttribute("style", "margin-left: 0")
            End If
            writer.WriteAttribute("id", "List" & objectsetID)
            writer.WriteLine(HtmlTextWriter.TagRightChar)

            writer.Indent += 1
            rowCount = 0
            ' Every row, including the header row, raises rowCount, so the first entry row gets
            ' "row" and the second gets "altrow".
            For Each row As DataRow In cuList.Rows
                writer.WriteBeginTag("tr")
                writer.Indent += 1
                'first colum always is the  Kategorie, Position, MinDate or colum=version/locked
                position = CStr(row("Pos"))
                cnt = row.ItemArray.Length - 1
                ' A row whose Pos is "0" carries the column captions rather than an entry. It
                ' becomes the header row, with a blank status header and a Pos sort header.
                If position = "0" Then  ' Colum instead Position
                    writer.WriteLine(HtmlTextWriter.TagRightChar)
                    writer.WriteLine(headerCell("", objectsetID, -1, "sortcol-none"))
                    writer.WriteLine(MakeHeaderCell(pager, "position", "Pos", "Pos", objectsetID, -1, "sortcol-asc"))
                    ' Data columns start at index 7. The earlier columns are metadata, such as
                    ' Pos, ID and status, which are read by name.
                    For i = 7 To cnt
                        sColValue = ""
                        If Not Convert.IsDBNull(row(i)) Then sColValue = CStr(row(i))

                        visibleName = cuList.Columns(i).ColumnName
                        ' The first five characters of the column name are cut to get the sort
                        ' field. For example, "fieldTitle" yields "Title". The header's column id
                        ' is the index minus one.
                        Dim sortField As String = visibleName.Substring(5)
                        writer.WriteLine(MakeHeaderCell(pager, sortField, sColValue, visibleName, objectsetID, i - 1, ""))
                    Next
                Else
                    'Interface definiert
                    statusIcons = ""
                    containerID = CInt(row("ID"))
                    Dim acontainerstatus As String = CStr(row("status"))
                    ' Status "3" (version) shows no icon. Status "9" shows the deleted icon only
                    ' when CUListEntryDeleteOnPublish is "1" or "true". Other statuses show a
                    ' timer icon named after the status for inactive entries, plus the changed
                    ' icon when CUEntryModificationIcon is on.
                    If acontainerstatus.Equals("3") Then       'Container-Version
                        statusIcons = ""
                    ElseIf acontainerstatus.Equals("9") Then
                        If Utility.GetSettingValue("CUListEntryDeleteOnPublish").Equals("1") Or Utility.GetSettingValue("CUListEntryDeleteOnPublish").Equals("true", StringComparison.OrdinalIgnoreCase) Then
                            statusIcons = "<img height=""8"" width=""8"" src=""img/entry.deleted.gif"" />"
                        End If
                    Else                     'Veroeffentlichtt Datum gesetzt oder gelockt (Status > 1)
                        If Not Utility.IsActiveEntry(containerID) Then
                            statusIcons = String.Format("<img height=""8"" width=""8"" src=""img/timer{0}.gif"" />", acontainerstatus)
                        End If
                        If Utility.GetSettingValue("CUEntryModificationIcon").Equals("1") Or Utility.GetSettingValue("CUEntryModificationIcon").Equals("true", StringComparison.OrdinalIgnoreCase) Then
                            statusIcons += "<img height=""8"" width=""8"" src=""img/entry.changed.gif"" />"
                        End If
                    End If
                    ' These attributes must be written before the tag is closed below, because
                    ' WriteBeginTag leaves the tr open for attributes.
                    writer.WriteAttribute("id", "TD" & containerID)
                    If rowCount Mod 2 = 0 Then
                        writer.WriteAttribute("class", "altrow")
                    Else
                        writer.WriteAttribute("class", "row")
                    End If
                    Dim currentPath As String = ""
                    ' Rows with status "9" get no path and no click handler, so deleted entries
                    ' cannot be opened.
                    If Not acontainerstatus.Equals("9") Then ' deleted 
                        ' With mPathArray {"5","12","40"}, mLevel 2, set 99 and container 300, the
                        ' path becomes "5-12-99-300".
                        If mPathArray.Length > mLevel Then
                            currentPath = String.Format("{0}-{1}-{2}", String.Join("-", mPathArray, 0, mLevel), mObjectSet.Id, containerID)
                        Else
                            currentPath = String.Format("{0}-{1}-{2}", String.Join("-", mPathArray), mObjectSet.Id, containerID)
                        End If
                        ' In blog mode a path that lacks the parent id is rebuilt from the cleaned
                        ' full path plus parent, set and entry ids.
                        If IsBlogMode AndAlso Array.IndexOf(currentPath.Split("-"c), mObjectSet.Parent.Id.ToString()) < 0 Then
                            currentPath = CleanupPath(String.Join("-", mPathArray))
                            currentPath = String.Format("{0}-{1}-{2}-{3}", currentPath, mObjectSet.Parent.Id, mObjectSet.Id, containerID)
                        End If
                        currentPath = Utility.RemoveDuplicate(currentPath)
                        ' After a search or reset in this request, rows open through
                        ' OpenEntryPath, which posts. Otherwise they open through the async data
                        ' attributes or OpenPath.
                        If forceSearchFields Then
                            'Classical behavior: we do a post-way
                            writer.WriteAttribute("onclick", String.Format("OpenEntryPath('{0}', 0)", currentPath))
                        Else
                            If IsAsync Then
                                writer.WriteAttribute("data-open-async", String.Format("{0}", currentPath))
                                writer.WriteAttribute("data-container-id", CStr(containerID))
                            Else
                                'This mode prevent the POST-Way in favour of the loading from current level of the objectset urged to show items subsequently this apply
                                'only in case the initial click was provenient from a search grid.
                                writer.WriteAttribute("onclick", String.Format("OpenPath('{0}')", currentPath))
                            End If

                        End If

                    End If
                    writer.WriteLine(HtmlTextWriter.TagRightChar)
                    writer.WriteLine("<td>{0}</td>", statusIcons)
                    writer.WriteLine("<td>{0}</td>", position)

                    Dim isWysiwyg As Boolean
                    ' The format defaults to day-first. Because the variable is declared per row,
                    ' a format taken from one date column carries over to later columns in the
                    ' same row that have no entry of their own.
                    Dim dateformat As Object = "dd.MM.yyyy HH:mm"
                    For i = 7 To cnt
                        If IsDBNull(row(i)) Then
                            writer.Write("<td>&nbsp;</td>")
                        Else
                            hiddenName = CStr(row(i) & "")
                            visibleName = cuList.Columns(i).ColumnName

                            If (dateFieldColumns.ContainsKey(visibleName.ToLower())) Then
                                dateformat = dateFieldColumns(visibleName.ToLower())
                            End If
                            ' Only columns whose names contain "datetime_" are reformatted. Values
                            ' that do not parse in the invariant "u" pattern are shown as they
                            ' are.
                            If visibleName.ToLower().Contains("datetime_") Then

                                Dim testDateTime As DateTime
                                If DateTime.TryParseExact(hiddenName, "u", CultureInfo.InvariantCulture, DateTimeStyles.None, testDateTime) Then
                                    ' Year 1 marks a time-only value. Midnight shows as empty, and
                                    ' 14:05 shows as "14:05".
                                    If testDateTime.Year = 1 Then
                                        hiddenName = IIf(testDateTime.Hour = 0 And testDateTime.Minute = 0, "", testDateTime.Hour.ToString().PadLeft(2, "0"c) & ":" & testDateTime.Minute.ToString().PadLeft(2, "0"c))
                                    Else
                                        If testDateTime.Hour = 0 And testDateTime.Minute = 0 Then
                                            hiddenName = testDateTime.ToString(dateformat)
                                            ' At midnight the formatted time part after the last
                                            ' space is cut, so "dd.MM.yyyy 00:00" keeps only the
                                            ' date.
                                            hiddenName = hiddenName.Remove(hiddenName.LastIndexOf(" "))
                                        Else
                                            hiddenName = testDateTime.ToString(dateformat)
                                        End If
                                    End If
                                End If
                            End If



                            isWysiwyg = IsWysiwygField(visibleName, wysiwygColumns)
                            writer.WriteLine(MakeTableCell(hiddenName, visibleName, isWysiwyg))
                        End If 'if dbnull
                    Next 'for

                End If
                writer.Indent -= 1
                writer.WriteEndTag("tr")
                rowCount += 1
            Next 'row
        Catch ex As Exception
            Trace.WriteLine("MakeGrid() error: " & ex.Message)
        End Try
        writer.Indent -= 1
        writer.WriteEndTag("table")
        writer.WriteEndTag("div")
    End Sub

    ' Sets the page size for the cu list.
    Private Function SetPageSize(ByVal objectsetID As Integer) As PagerParameter
        Dim parameters As PagerParameter = DirectCast(Me.ParentContainerUI.PagerParameters.GetItem(objectsetID.ToString()), PagerParameter)
        Dim pageSize As String = Me.mObjectSet.Properties("PageSize").Value

        If (parameters IsNot Nothing) Then
            ' Update the page size.
            parameters.PageSize = 0
            [Integer].TryParse(pageSize, parameters.PageSize)
        Else
            parameters = New PagerParameter()
            parameters.PageSize = 0
            [Integer].TryParse(pageSize, parameters.PageSize)
            parameters.CuListID = objectsetID
            Me.ParentContainerUI.PagerParameters.Add(parameters)
        End If

        Return parameters
    End Function

    ' Renders the pager for the cu list.
    Private Function RenderPager(ByVal writer As Global.System.Web.UI.HtmlTextWriter, ByVal objectsetID As Integer, ByVal totalRows As Integer) As PagerEditor
        Dim pager As New PagerEditor
        Try
            pager.PagerParameters = Me.ParentContainerUI.PagerParameters
            pager.CurrentCuListID = objectsetID
            Dim parameters As PagerParameter = DirectCast(pager.PagerParameters.GetItem(objectsetID.ToString()), PagerParameter)
            parameters.TotalRows = totalRows
            pager.IsAsync = Me.IsAsync
            pager.RenderControl(writer)
        Catch ex As Exception
            DevLog.Write("ObjectSetEditor.RenderPager", ex.Message)
        End Try
        Return pager
    End Function

    ' Gets the wysiwyg columns for the cu list.
    Private Function GetWysiwygColumns(ByVal listID As Integer) As StringCollection
        Dim columns As New StringCollection()
        Dim con As SqlClient.SqlConnection = Nothing
        Dim rdr As IDataReader = Nothing

        Try
            con = New SqlClient.SqlConnection(Utility.ConnString)
            con.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(con, "udsp_CU_GET_Wysiwyg_Columns")
            Utility.AddInputParameter(cmd, "@ListID", listID)
            Utility.AddInputParameter(cmd, "@langID", MaskLanguage)

            rdr = cmd.ExecuteReader()

            ' Loop through the columns.
            While rdr.Read()
                columns.Add("field" + rdr.GetString(0).Trim().ToLower())
            End While
        Catch ex As Exception
            DevLog.Write("ObjectSetEditor.GetWysiwygColumns", ex.Message)
        Finally
            If rdr IsNot Nothing Then
                rdr.Close()
            End If

            If con IsNot Nothing Then
                con.Close()
            End If
        End Try

        Return columns
    End Function

    ' Gets the date field columns and their formats for the cu list.
    Private Function GetDateFieldColumns(ByVal listID As Integer) As Dictionary(Of String, String)
        Dim columns As New Dictionary(Of String, String)()
        Dim con As SqlClient.SqlConnection = Nothing
        Dim rdr As IDataReader = Nothing

        Try
            con = New SqlClient.SqlConnection(Utility.ConnString)
            con.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(con, "udsp_CU_GET_DateField_Columns")
            Utility.AddInputParameter(cmd, "@ListID", listID)
            rdr = cmd.ExecuteReader()

            ' Loop through the columns.
            While rdr.Read()
                Dim myType As String = rdr.GetString(1)
                If (myType = "3" Or myType = "4") Then
                    myType = "MM/dd/yyyy HH:mm"
                Else
                    myType = "dd.MM.yyyy HH:mm"
                End If

                columns.Add("datetime_" + rdr.GetString(0).Trim().ToLower(), myType)
            End While
        Catch ex As Exception
            DevLog.Write("ObjectSetEditor.GetDateFieldColumns", ex.Message)
        Finally
            If rdr IsNot Nothing Then
                rdr.Close()
            End If

            If con IsNot Nothing Then
                con.Close()
            End If
        End Try

        Return columns
    End Function

    ' Determines if the specified field is wysiwyg.
    Private Function IsWysiwygField(ByVal field As String, ByVal columns As StringCollection) As Boolean
        field = field.ToLower()
        Return columns.Contains(field)
    End Function

    ' Add the search feature
    Private Function GenerateInputSearchTextbox(fieldname As String) As String
        If IsSetListSearch(mObjectSet) Then
            fieldname = SearchFieldPrefix & fieldname
            Dim searchvalue As String = ""
            Dim search As String

            If HttpContext.Current.Session.Item(SearchSessionName) IsNot Nothing Then
                Dim formData As Collections.Specialized.NameValueCollection = HttpContext.Current.Session(SearchSessionName)
                If formData.Item(fieldname) IsNot Nothing Then searchvalue = formData.Item(fieldname).ToString
            End If
            search = String.Format("<br/><input type=""text"" name = ""{0}"" value =""{1}"" {2} style=""width:95%""/>", fieldname, HttpUtility.HtmlAttributeEncode(searchvalue), SubmitOnEnterScript)

            Return search
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Uses the current form, or the saved form on a pager/path request without a post. Each
    ''' non-empty prefixed field whose column name is only letters, digits and underscores adds a
    ''' "like" clause, and the clauses are joined with AND.
    ''' </summary>
    Private Function BuildSearchFields() As String
        Dim searchFields As String = ""
        Dim formData As Collections.Specialized.NameValueCollection = HttpContext.Current.Request.Form
        If (HttpContext.Current.Request.QueryString("path") IsNot Nothing OrElse HttpContext.Current.Request.QueryString("pager") IsNot Nothing) AndAlso HttpContext.Current.Request.Form.Keys.Count = 0 Then
            If HttpContext.Current.Session.Item(SearchSessionName) IsNot Nothing Then
                formData = HttpContext.Current.Session(SearchSessionName)
            End If
        End If
        For Each fieldname As String In formData.Keys
            If (fieldname.StartsWith(SearchFieldPrefix, StringComparison.Ordinal) AndAlso formData.Item(fieldname).ToString() <> "") Then
                Dim columnName As String = fieldname.Substring(SearchFieldPrefix.Length)
                If System.Text.RegularExpressions.Regex.IsMatch(columnName, "^[A-Za-z0-9_]+$") Then
                    If searchFields <> "" Then
                        searchFields += " AND "
                    End If
                    ' Single quotes are doubled after Utility.EditorReplaceUmlaut. For a value
                    ' that step leaves unchanged, O'Neil on fieldTitle gives " fieldTitle like
                    ' '%O''Neil%' ".
                    searchFields += String.Format(" {0} like '%{1}%' ", columnName, Utility.EditorReplaceUmlaut(formData.Item(fieldname).ToString()).Replace("'", "''"))
                End If
            End If
        Next
        ' Only a real post replaces the saved form, so pager requests keep the filter entered
        ' earlier.
        If (HttpContext.Current.Request.Form.Keys.Count > 0) Then
            HttpContext.Current.Session(SearchSessionName) = HttpContext.Current.Request.Form
        End If

        Return searchFields
    End Function

    ''' <summary>
    ''' Clears both the saved form and the last applied filter for this set.
    ''' </summary>
    Private Sub ResetSearchFields()
        HttpContext.Current.Session(SearchSessionName) = Nothing
        HttpContext.Current.Session(SearchSessionPreviousValueName) = Nothing
    End Sub


    ''' <summary>
    ''' List search is on when ContainerSetListSearch is "1" or "true", ignoring case. A null set
    ''' counts as off.
    ''' </summary>
    Private Function IsSetListSearch(list As ObjectSet) As Boolean
        If list IsNot Nothing Then
            Return list.Properties("ContainerSetListSearch").Value.Equals("1", StringComparison.OrdinalIgnoreCase) OrElse list.Properties("ContainerSetListSearch").Value.Equals("true", StringComparison.OrdinalIgnoreCase)
        End If
        Return False
    End Function


    ''' <summary>
    ''' Defines SearchOnEnter, which clicks the element with the search button id when key code 13
    ''' (Enter) is pressed in a search textbox.
    ''' </summary>
    Private Function GenScriptCheckKeypress() As String
        Dim script As String = ""
        script += vbCrLf + "<script type=""text/javascript"">"
        script += "function SearchOnEnter(e){e = e || window.event;if (e.keyCode === 13) {" & _
        vbTab & vbTab & "document.getElementById('" & ObjectSetEditor.SubmitSearchButton & "').click();" & _
        "}}"
        script += "</script>"
        Return script
    End Function


    ''' <summary>
    ''' Applies only to sets whose grandparent is a blog content holder. It keeps the open-path
    ''' elements that occur in the set's parent path, in open-path order. With openPath "5-7-12-99"
    ''' and parent path "5-12-40", the result is "5-12". Other paths are returned unchanged.
    ''' </summary>
    Public Function CleanupPath(openPath As String) As String
        If mObjectSet.Parent IsNot Nothing AndAlso mObjectSet.Parent.Parent IsNot Nothing AndAlso mObjectSet.Parent.Parent.IsBlogContentHolder Then

            Dim parentPath As String = mObjectSet.GetParentPath()

            Dim parentPathArray As String() = Utility.CleanupPath(openPath)

            Dim legitPathElements As IEnumerable(Of String) = From element As String In parentPathArray Where parentPath.Split("-"c).Contains(element)

            Dim cleanPath As String = legitPathElements.Aggregate("", Function(current, p) current + p + "-")

            Return cleanPath.TrimEnd("-"c)

        End If
        Return openPath
    End Function


End Class
