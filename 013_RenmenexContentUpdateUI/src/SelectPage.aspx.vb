' Creates a new page under the parent named by the page_id query value by copying a template
' picked from the folder named by TempFolder. Page_Load runs on every request and loads the
' parent, the folder and the WebID and Lang query values, which the click handler reads later on
' postback. On the first request only, and only when the folder grants read permission, it fills
' the labels and then the template drop-down. When the selection changes, the workflow editor is
' shown or hidden to match the template's create workflow. AddButton_Click copies the template,
' derives its name, captions and filenames, runs workflow, category, directory and
' content-property steps, and then redirects to page.aspx.
Imports Renmenex.Labelling
Imports System.Web.UI.WebControls
Imports Renmenex.Utility.MediaObjects
Imports Renmenex.Utility.FileUtility
Imports System.Web
Imports Renmenex.ContentUpdate.XmlConverter
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports Renmenex.Utility
Imports System.IO
Imports Renmenex.ContentUpdate.Api.IContentProperties
Imports System.Collections.Generic
Imports Renmenex.ContentUpdate.CUBusinessLogic.Dtos
Imports Renmenex.ContentUpdate.CUBusinessLogic.Interfaces.Util
Imports Microsoft.ApplicationBlocks.Data
Imports System.Linq
Imports System.Data.SqlClient
Partial Public Class SelectPage
    Inherits System.Web.UI.Page

    Private CUObj As Obj
    Private CUTempFolder As Rubric
    Private CUTempFolderID As String
    Private UtilityUI As EditorControls.UtilityUI = New EditorControls.UtilityUI
    Private WebID As String
    ''' <summary>
    ''' Starts as the default language, but Page_Load replaces it with the Lang query value whenever
    ''' the folder is readable, even when that value is absent.
    ''' </summary>
    Private Lang As String = UtilCommon.GetDefaultLanguage.ToString
    ''' <summary>
    ''' Set by Labelling and used by DropDown as the placeholder text, so Labelling must run first.
    ''' </summary>
    Private DropDownVariable As String
    Private MaskLanguage As String
    Private CULabelling As Labelling.Labelling

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Dieser Methodenaufruf ist für den Webformular-Designer erforderlich.
        'Nicht mit dem Code-Editor bearbeiten.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Falls back to "0" so that labelling and the folder still get a language if reading
        ' Identity.UILanguageId throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Labelling.Labelling(MaskLanguage)

        CUObj = New Obj
        ' Reloaded on postbacks too, because AddButton_Click needs the parent's Id, ClassId and
        ' properties.
        CUObj.Load(Request.QueryString("page_id"))

        CUTempFolderID = Request.QueryString("TempFolder")
        CUTempFolder = New Rubric
        CUTempFolder.Load(CUTempFolderID)

        CUTempFolder.LanguageCode = MaskLanguage
        ' Without read permission the add form and button are hidden, so no template can be chosen
        ' or submitted.
        If CUTempFolder.ReadPermission Then
            WebID = Request.QueryString("WebID")
            Lang = Request.QueryString("Lang")
            ' The drop-down is filled only on the first request, so postbacks rely on the control
            ' keeping its items.
            If Not IsPostBack Then
                Labelling()
                DropDown(CUTempFolder)
            End If

            If Not String.IsNullOrEmpty(Request.QueryString("fromList")) Then
                If CancelButton IsNot Nothing Then
                    CancelButton.Visible = True
                    ' A backUrl that fails IsNavigableUrl is replaced by an empty string rather
                    ' than dropped.
                    Dim cancelUrl As String = System.Web.HttpUtility.UrlDecode(Request.QueryString("backUrl"))
                    If Not IsNavigableUrl(cancelUrl) Then
                        cancelUrl = String.Empty
                    End If
                    ' JavaScriptStringEncode escapes quotes and backslashes so the URL stays
                    ' inside the double-quoted literal, and "return false" stops the button from
                    ' posting back.
                    CancelButton.OnClientClick = String.Format("javacript:window.location=""{0}""; return false;", System.Web.HttpUtility.JavaScriptStringEncode(cancelUrl))
                End If
            End If
        Else
            AddPageFieldset.Visible = False
            AddButton.Visible = False
        End If
    End Sub


    Private Shared Function IsNavigableUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        Dim target As Uri = Nothing
        If Not Uri.TryCreate(url.Trim(), UriKind.RelativeOrAbsolute, target) Then Return False
        If target.IsAbsoluteUri Then
            Return target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps
        End If
        ' Only the part before the first ? or # is checked, so colons inside query values are
        ' still allowed.
        Dim pathPart As String = url.Split("?"c, "#"c)(0)
        Return pathPart.IndexOf(":"c) < 0
    End Function

    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("AddPageLabel")
        TabLabel.Text = CULabelling.getString("NewPageLabel")

        AddLegend.InnerText = CULabelling.getString("AddPageLabel")
        AddTextBoxLabel.InnerText = CULabelling.getString("NameLabel")
        AddTextBoxLabel.Attributes.Add("for", "Name")
        AddDropDownLabel.InnerText = CULabelling.getString("PageTypeLabel")
        AddDropDownLabel.Attributes.Add("for", "Seiten Typ")
        AddButton.Text = CULabelling.getString("AddButton")
        DropDownVariable = CULabelling.getString("ChoosePagetypeLabel")

        If CancelButton IsNot Nothing Then
            CancelButton.Text = CULabelling.getString("CancelButton")
        End If

    End Sub

    ''' <summary>
    ''' Index 0 holds the placeholder with an empty value. Templates from the folder that pass
    ''' LanguageCheck for the Lang query value are inserted at 1, 2, … in folder order, so index 0
    ''' always means that nothing is chosen.
    ''' </summary>
    Private Sub DropDown(ByVal folder As Rubric)

        Dim number As Integer = 1
        Dim templateObj As Obj

        AddDropDown.Items.Insert(0, New ListItem(DropDownVariable, ""))

        For Each templateObj In folder.Objects

            If templateObj.LanguageCheck(Request.QueryString("Lang")) Then
                AddDropDown.Items.Insert(number, New ListItem(templateObj.Caption, templateObj.Id))
                number = number + 1
            End If
        Next
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Dim objTempTemplate, NewPage As Obj
        Dim sId As String
        Dim strTitle As String
        Dim strFilename As String
        Dim nLangType As Integer
        Dim defaultLanguage As Integer

        ' Index 0 is the placeholder, so a click with no template chosen does nothing.
        If AddDropDown.SelectedIndex > 0 Then
            sId = AddDropDown.SelectedItem.Value
            strTitle = AddTextBox.Text

            objTempTemplate = New Obj(sId)

            ' The copy is placed under the parent loaded in Page_Load.
            NewPage = New ObjAdmin(objTempTemplate).Copy(CUObj.Id, True)

            ' An empty title falls back to the copy's current name plus its id; for example, a
            ' copy named "News" with id 512 gets "News512".
            If strTitle = "" Then
                strTitle = NewPage.ObjName & NewPage.Id
            End If

            ' Placeholders in the filename pattern are expanded before the rename below, so [Name]
            ' gets the copied template's name. For example, "[ParentName]_[id].html" with parent
            ' "home" and id 512 becomes "home_512.html".
            strFilename = If(NewPage.Properties("Filename").Value, "")
            strFilename = Replace(strFilename, "[id]", NewPage.Id)
            strFilename = Replace(strFilename, "[Name]", NewPage.ObjName)


            ' Count is used as a Boolean, so any nonzero count counts as having a parent;
            ' ParentPages is indexed from 1 here.
            If NewPage.ParentPages.Count Then
                strFilename = Replace(strFilename, "[ParentName]", NewPage.ParentPages(1).ObjName)
            Else
                ' "[ParentName]_" is removed before the bare token so that no leading underscore
                ' is left; for example, "[ParentName]_[id].html" becomes "512.html".
                strFilename = Replace(strFilename, "[ParentName]_", "")
                strFilename = Replace(strFilename, "[ParentName]", "")
            End If

            ' The cleaned title becomes the page's name, and repeated '-' characters are then
            ' collapsed when the result is not empty.
            NewPage.ObjName = Utility.ReplaceCharacter(strTitle)

            If Not String.IsNullOrEmpty(NewPage.ObjName) Then
                NewPage.ObjName = UtilCommon.ReplaceMultiCharactersToOne(NewPage.ObjName, "-"c)
            End If

            nLangType = NewPage.Properties("Caption").LangType

            ' For lang types 0 and 2 the caption is written only in the default language, and
            ' captions in other languages are then deleted. For other lang types the same caption
            ' is written in every language of the page.
            If (nLangType = 0 Or nLangType = 2) Then
                defaultLanguage = UtilCommon.GetDefaultLanguage
                NewPage.LanguageCode = defaultLanguage
                NewPage.Caption = strTitle


                DeletePageCaptions(NewPage.Id, defaultLanguage)

            Else
                Dim objLanguage As Language
                For Each objLanguage In NewPage.Languages
                    NewPage.LanguageCode = objLanguage.Id
                    NewPage.Caption = strTitle
                Next
            End If

            ' LanguageCode is reset to Lang here because the loop above leaves it at the last
            ' language. The filename is the cleaned name followed by the expanded pattern, passed
            ' through GetValidFilename.
            NewPage.LanguageCode = Lang
            NewPage.Properties("Filename").Value = UtilCommon.GetValidFilename(String.Concat(Utility.RemoveInvalidCharsForDirectoryName(NewPage.ObjName), strFilename), "file", True)

            ' Child pages copied with the template get the new page's name prefixed to their own
            ' filename, rebuilt with each child's id.
            If NewPage.Pages.Count > 0 Then
                For Each objPages As Obj In NewPage.Pages
                    objPages.Properties("Filename").Value = UtilCommon.BuildPagename(String.Concat(NewPage.ObjName, objPages.Properties("Filename").Value), Nothing, objPages.Id)
                Next
            End If

            ' Any "[id]" inside a property value of a contained object is replaced by that
            ' object's own id.
            For Each GrObj As Obj In NewPage.Objects
                For Each prop As CUProperty In GrObj.Properties
                    If prop.Value IsNot Nothing AndAlso prop.Value.IndexOf("[id]", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        prop.Value = Replace(prop.Value, "[id]", GrObj.Id)
                    End If
                Next
            Next

            ' The create workflow starts only when the copy has one, which is the same test that
            ' shows the workflow editor.
            If NewPage.Events("create").Workflow.Id > 0 Then
                NewPage.Events("create").Workflow.Start()
            End If

            If NewPage.ClassId = CUClass.Page Then
                ' When the parent's Categories value is "1", its categories are added to the new
                ' page and then cascaded down through the new page's containers and pages.
                If CUObj.Properties("Categories").Value.Trim() = "1" Then
                    ObjAdmin.CopyCategoriesWithoutDeletingExisting(CUObj.Id, NewPage.Id)
                    CopyCategoriesForPageContainer(NewPage)
                End If
                NewPage.LanguageCode = Lang
                EventPageExtension.CONT_Even_Pages_Changed(NewPage)
            End If

            ' A PageAsFileDirectory value of "2" sets up a directory under the first parent page,
            ' or relative to the page itself when it has no parent.
            If NewPage.Properties("PageAsFileDirectory").Value.Equals("2") Then
                If NewPage.ParentPages IsNot Nothing AndAlso NewPage.ParentPages.Count > 0 Then
                    SetupDirectoryPage(NewPage, NewPage.ParentPages.Item(1))
                Else
                    SetupDirectoryPage(NewPage, NewPage)
                End If
            End If

            If UtilCommon.CheckUsingPropertyValueLookup Then
                If UtilCommon.childWithLookup3(NewPage.Id).Count > 0 Then
                    UtilCommon.setFileInfo(NewPage.Id)
                End If
            End If
            ' update content property selection for datasource
            If CUObj.ClassId = CUClass.ContentPageList Then
                Dim selectionGroupIdx As Integer = 0
                ' The selection group index is read from the first parameter of backUrl, starting
                ' at "page_id". For example, "list.aspx?a=1&page_id=42&b=3" is cut to
                ' "page_id=42&b=3" and yields 42; a missing or non-numeric value leaves 0.
                Dim backUrl = HttpUtility.UrlDecode(Request.QueryString("backUrl"))

                If Not String.IsNullOrEmpty(backUrl) AndAlso backUrl.IndexOf("page_id", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    backUrl = backUrl.Substring(backUrl.IndexOf("page_id", StringComparison.CurrentCultureIgnoreCase))

                    Dim parameters As String() = backUrl.Split("&".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                    Dim partSplit As String() = parameters(0).Split("=".ToCharArray())
                    If partSplit.Length > 1 Then
                        Integer.TryParse(partSplit(1), selectionGroupIdx)
                    End If
                End If

                ObjAdmin.SetDefaultContentProperty(objTempTemplate.Id, selectionGroupIdx, CUObj.Id, NewPage.Id, 0, Identity.ContactId, CUObj.ContentPropertyIdSelectionDef)
            ElseIf NewPage.ContentPropertyId > 0 Then
                ' Outside a content page list, the parent id moves to the second argument and 0
                ' takes the third.
                ObjAdmin.SetDefaultContentProperty(objTempTemplate.Id, CUObj.Id, 0, NewPage.Id, 0, Identity.ContactId, CUObj.ContentPropertyId)
            End If

            ' Default content values take the caption in the language set last, which is Lang,
            ' together with the current time.
            If CUObj.ClassId = CUClass.ContentPageList OrElse NewPage.ContentPropertyId > 0 Then
                Dim contentProperties = NewPage.ContentProperties
                If contentProperties IsNot Nothing AndAlso contentProperties.Id > 0 Then
                    Dim changeDefaultCM As New SetDefaultValuesToObjContentCommand
                    changeDefaultCM.Id = contentProperties.Id
                    changeDefaultCM.ContentName = NewPage.Caption
                    changeDefaultCM.DateContent = DateTime.Now
                    changeDefaultCM.LanguageId = NewPage.LanguageCode
                    ContentPropertiesUtility.SetDefaultValuesToObjContentProperties(changeDefaultCM)
                End If
                ContentPropertiesUtility.SavePublishListPageFilePath(0, NewPage.Id, NewPage.LanguageCode, 0)
            End If

            ' The list context (fromList and the re-encoded backUrl) is passed on only for pages
            ' with a content property; both redirects ask page.aspx to reload with reload=2.
            If NewPage.ContentPropertyId > 0 Then
                Response.Redirect("page.aspx?parent_id=" & CUObj.Id & "&page_id=" & NewPage.Id & "&reload=2&WebID=" & WebID &
                                       "&Lang=" & Lang & "&fromList=true&backUrl=" & HttpUtility.UrlEncode(Request.QueryString("backUrl")))
            Else
                Response.Redirect("page.aspx?parent_id=" & CUObj.Id & "&page_id=" & NewPage.Id & "&reload=2&WebID=" & WebID &
                                       "&Lang=" & Lang)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks down the tree, copying categories from each object to its direct containers and pages
    ''' and then recursing into each child. For a container, it also reaches the Container children
    ''' of its ObjectSet children, loads each one as an Obj, copies categories to it and recurses.
    ''' </summary>
    Private Sub CopyCategoriesForPageContainer(ByVal pcObj As Obj)
        If pcObj IsNot Nothing Then
            ' copy categories
            For Each con As Container In pcObj.Containers
                CopyCategories(pcObj, con)
                CopyCategoriesForPageContainer(con)
            Next

            For Each page As Obj In pcObj.Pages
                CopyCategories(pcObj, page)
                CopyCategoriesForPageContainer(page)
            Next

            If pcObj.ClassId = CUClass.Container Then
                Dim pagereference As IList(Of Integer) = GetContainerIDs(pcObj.Id, CUClass.ObjectSet)
                If pagereference IsNot Nothing AndAlso pagereference.Count > 0 Then
                    For Each pageRefID As Integer In pagereference
                        Dim recipes As IList(Of Integer) = GetContainerIDs(pageRefID, CUClass.Container)
                        If recipes IsNot Nothing AndAlso recipes.Count > 0 Then
                            For Each recipeID As Integer In recipes
                                Dim cookBookPage As New Obj(recipeID)
                                CopyCategories(pcObj, cookBookPage)
                                CopyCategoriesForPageContainer(cookBookPage)
                            Next
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub CopyCategories(ByVal parent As Obj, ByVal child As Obj)
        ObjAdmin.CopyCategoriesWithoutDeletingExisting(parent.Id, child.Id)
    End Sub

    ''' <summary>
    ''' Returns True as soon as any container of the page has parent rows with both class id 3 and
    ''' class id 7. Read errors are caught, leaving the flags as they were set so far, and the
    ''' reader is closed in every case.
    ''' </summary>
    Private Function IsDetailPage(ByVal page As Obj) As Boolean
        Dim res As Boolean = False

        If page IsNot Nothing Then
            For Each con As Container In page.Containers
                Dim isInOrgRecipe As Boolean = False
                Dim isInBigCookBook As Boolean = False
                Dim array_id As Integer = 0

                ' The container id is formatted into the query twice, once as the function
                ' argument and once as the child_ID filter.
                Dim sqlstring As String = String.Format("select obj_class_id  from  dbo.GetParentObjects(0, {0}) where child_ID = {0}", con.Id)
                Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, sqlstring)
                Try
                    While dr.Read()
                        array_id = dr.GetInt32(0)
                        If array_id = 7 Then isInOrgRecipe = True
                        If array_id = 3 Then isInBigCookBook = True
                    End While
                Catch ex As Exception

                Finally
                    If dr IsNot Nothing Then dr.Close()

                End Try


                If isInBigCookBook Then

                    If isInOrgRecipe Then
                        res = True
                        Exit For
                    End If

                End If

            Next

        End If

        Return res
    End Function

    ''' <summary>
    ''' Counts visible topic rows for the object; a null or DBNull result gives False.
    ''' </summary>
    Private Function HaveObjectCategoriesTopics(ByVal obj_id As Integer) As Boolean
        Dim res As Boolean = False
        Dim sql As String = String.Format("select COUNT(*) from NL_OBJ_CATEGORIES_TOPICS where fk_obj_id = {0} and visible = 1", obj_id)
        Dim cnt As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql)
        If (cnt IsNot Nothing AndAlso Not Convert.IsDBNull(cnt)) Then
            res = Convert.ToInt32(cnt) > 0
        End If
        Return res
    End Function

    Private Function GetContainerIDs(ByVal containerID As Integer, ByVal class_id As Integer) As IList(Of Integer)
        Return Utility.GetChildContainerIds(containerID, class_id)
    End Function

    ''' <summary>
    ''' Loads the selected template to read its create workflow. The editor is bound and shown only
    ''' when that workflow's Id is above 0, and the placeholder or a template without a workflow
    ''' clears and hides it.
    ''' </summary>
    Private Sub AddDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDropDown.SelectedIndexChanged
        Dim objTemplate As New Page
        If AddDropDown.SelectedIndex > 0 Then

            objTemplate.Load(AddDropDown.SelectedItem.Value)
            If objTemplate.Events("create").Workflow.Id > 0 Then
                wfeditor.Workflow = objTemplate.Events("create").Workflow
                wfeditor.isActive = True
                wfeditor.Visible = True
            Else
                wfeditor.isActive = False
                wfeditor.Workflow = Nothing
                wfeditor.Visible = False
            End If
        Else
            wfeditor.isActive = False
            wfeditor.Workflow = Nothing
            wfeditor.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' When the page has no parent, the page itself is passed in, so its own current paths serve as
    ''' the prefix.
    ''' </summary>
    Private Sub SetupDirectoryPage(ByVal page As Obj, ByVal parentPage As Obj)

        Dim newDirName As String = page.ObjName

        ' The directory name is always the page name.
        page.Properties("DirectoryName").Value = page.ObjName
        DevLog.Write("SetupDirectoryPage()", "new dir name: " & newDirName)

        If page.Properties("FilePathFlexible").Value.Equals("1") Then
            ' The name is appended to the parent's path, and doubled slashes are collapsed; for
            ' example, parent "/news/" and name "sport" give "//news/sport/", which becomes
            ' "/news/sport/".
            page.Properties("FilePath").Value = ("/" & parentPage.Properties("FilePath").Value & newDirName & "/").Replace("//", "/")
        End If
        If page.Properties("FileTemplatePathFlexible").Value.Equals("1") Then
            page.Properties("FileTemplatePath").Value = ("/" & parentPage.Properties("FileTemplatePath").Value & newDirName & "/").Replace("//", "/")
        End If
        UtilDirectory.SetPathForFile(page)

        ' The template path is mapped to a physical folder and created when it does not exist yet.
        Dim nDirInfo As New DirectoryInfo(Server.MapPath(page.Properties("FileTemplatePath").Value))
        If Not nDirInfo.Exists Then
            nDirInfo.Create()
        End If
    End Sub

    Shared Sub DeletePageCaptions(objId As Integer, defaultLanguageId As Integer)
        Utility.DeletePageCaptions(objId, defaultLanguageId)
    End Sub

End Class
