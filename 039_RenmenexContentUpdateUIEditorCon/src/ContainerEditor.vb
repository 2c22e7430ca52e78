' Builds the editing view of one content container as a web control. Each render helper loads one
' field object in the container's language and writes a two-column table row: a caption cell and
' an edit cell. Most helpers skip the row when the language check fails, and some also skip it
' when the visible property is hidden. For blog content holders, LoadBLogContainer creates a child
' ContainerEditor for each sub container and passes its settings down. BlogSave then saves through
' those children, and LoadBlogButtons adds the action buttons. mContainer must be set before any
' render or blog method runs, and many of them also read CULabelling.
#Region "Imports"

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

#End Region

''' <summary>
''' Webcontrol das einen Container Objekten aus einer Containers collection anzeigt oder editierbar macht gemäß der angegebenen EditMode property (enum).
''' </summary>
<ToolboxData("<{0}:ContainerEditor runat=server></{0}:ContainerEditor>")> _
Partial Public Class ContainerEditor
  Inherits WebControl


#Region "Öffentliche Eigenschaften"

#Region "Mitglied"

  ''' <summary>
  ''' The container being edited; its Id and LanguageCode feed every render helper and every blog
  ''' method.
  ''' </summary>
  Private mContainer As Container
  Private mContainers As Containers

  ''' <summary>
  ''' Ist ein String, der angibt welchen Weg man durch die Containerstruktur gehen will um los zu kommen von der Wurzel zum jeweiligen Container
  ''' </summary>
  Private mOpenPath As String

  ''' <summary>
  ''' Ist ein Numerischer Wert, der die tiefe in der die String- und Objektstruktur ist oder werden soll
  ''' </summary>
  Private mLevel As Integer

  ''' <summary>
  ''' Ist der Wert von Workflow Start ausgewählt wurde dann true sonst false
  ''' </summary>
  Private mStartWorkflow As String

#End Region

#Region "Objekt Webuis"
  ''' <summary>
  ''' Objekt Ui
  ''' </summary>
  Private mObjectSetWebUI As ObjectSetEditor

#End Region

  ''' <summary>
  ''' Ist ein String Array welche den OpenPath als Array enthält
  ''' </summary>
  Private mPathArray As String()

#Region "SS2TSO new control"
  ''' <summary>
  ''' Current Workflow UI object.
  ''' </summary>
  Private mWorkflowWebUI As WorkflowEditor
#End Region

#End Region

#Region "Eigenschaften"

  ''' <summary>
  ''' Gets or sets the in memory before agreed changes have been observed.
  ''' Attribut of Containeraffection table
  ''' </summary>
  Private misActive As Boolean

  ''' <summary>
  ''' LoadBlogButtons appends a row to this table and puts the blog action panel in it.
  ''' </summary>
  Private mTabBarTable As New Table

  Private mCancelUrl As String

  Private hasChanged As Boolean = False



  Private divPosition As HtmlGenericControl

  Public isDeleted As Boolean
  Public isVisible As Boolean = True
  Public isObjectSetEntry As Boolean
  Public isForm As Boolean
  Public ParentContainerUI As ContainerEditor
  Public SubContainerUI As ContainerEditor
  ''' <summary>
  ''' Filled only by LoadBLogContainer, with one editor for each blog sub container; BlogSave saves
  ''' nothing through children while it is Nothing.
  ''' </summary>
  Public SubContainerUIList As List(Of ContainerEditor)
  Public editingObjectSetId As Integer
  Public isRendered As Boolean = False
  Public isBlogMode As Boolean = False
  Public isAsync As Boolean = False

#End Region


#Region "Blog Container"

  ''' <summary>
  ''' Each call replaces SubContainerUIList with a new list, so editors from an earlier call are
  ''' dropped; it also sets isBlogMode.
  ''' </summary>
  Private Sub LoadBLogContainer(ByVal blogContainer As Container)
    SubContainerUIList = New List(Of ContainerEditor)
    Me.isBlogMode = True


    ' Sub Container laden.
    For Each c As Container In blogContainer.Containers
      ' Set inside the loop, so this editor is only marked active when the blog container has at
      ' least one sub container.
      Me.IsActive = True

      ' Each child editor gets the sub container, its collection, a level one deeper, the same
      ' path, the same labelling and form settings, and a back link to this editor.
      Dim sub_ceUI As New ContainerEditor
      sub_ceUI.IsActive = True
      sub_ceUI.Containers = c.Containers
      sub_ceUI.Container = c
      'fix the level. If not done, save button on Blog Detail page does not work anymore
      sub_ceUI.Level = mLevel + 1
      sub_ceUI.OpenPath = mOpenPath
      sub_ceUI.CULabelling = Me.CULabelling
      sub_ceUI.ParentContainerUI = Me

      'Isform for the subcontainer is not set. Therefore it couldn't be synchronized. 
      sub_ceUI.isForm = Me.isForm

      sub_ceUI.PagerParameters = PagerParameters
      sub_ceUI.Newsletter = Newsletter


      Trace.WriteLine("mContainer.LoadData: " & c.Id & ", Name: " & c.ObjName)

      ' Any exception while loading an entry is traced and then passed on to the caller, so an
      ' entry is never left out of SubContainerUIList or without its object set editor unnoticed.
      Try
        sub_ceUI.LoadData(True)
        sub_ceUI.IsActive = True
        ' The list keeps the enumeration order of blogContainer.Containers, and BlogSave saves the
        ' children in this order.
        SubContainerUIList.Add(sub_ceUI)

        ''''' Added subcontainer objectsets ''''''''
        If c.ObjectSets.Count > 0 Then

          ' This local shadows the field of the same name, so Me.mObjectSetWebUI is not changed;
          ' only the child editor receives this instance below.
          Dim mObjectSetWebUI = New ObjectSetEditor()
          mObjectSetWebUI.ObjectSets = c.ObjectSets

          ' The path for the object set editor depends on the parent. Under a blog content holder,
          ' a path with several dash-separated segments is cleaned, de-duplicated and rejoined,
          ' and the level ends at mLevel + 2. Otherwise the path is rebuilt from the first cleaned
          ' segment plus the parent and container ids. For example, with parent 20 and container
          ' 31 it becomes that segment followed by "-20-31".
          If c.Parent.IsBlogContentHolder Then
            mObjectSetWebUI.Level = mLevel + 1
            ' True when mOpenPath contains a dash, that is, when it holds more than one segment.
            If Not mOpenPath.IndexOf("-") < 0 Then
              mObjectSetWebUI.OpenPath = String.Join("-", Utility.RemoveDuplicate(Utility.CleanupPath(mOpenPath)))
              mObjectSetWebUI.Level += 1
            Else
              mObjectSetWebUI.OpenPath = Utility.RemoveDuplicate(Utility.CleanupPath(mOpenPath)(0) & "-" & c.Parent.Id & "-" & c.Id)
            End If
          Else
            ' For any other parent, the object set editor sits one level below this editor and
            ' uses the same open path.
            mObjectSetWebUI.Level = mLevel + 1
            mObjectSetWebUI.OpenPath = mOpenPath
          End If


          ' The parent is the sub container's editor, not this one, so the object set belongs to
          ' that child.
          mObjectSetWebUI.ParentContainerUI = sub_ceUI
          mObjectSetWebUI.CULabelling = Me.CULabelling
          mObjectSetWebUI.LoadData()
          ' ObjectSet is assigned only after LoadData has run, and it takes the entry at index 1
          ' of the sub container's object sets.
          mObjectSetWebUI.ObjectSet = c.ObjectSets(1)

          sub_ceUI.mObjectSetWebUI = mObjectSetWebUI
        End If

      Catch ex As Exception
        Trace.WriteLine("error from loaddata(): " & ex.Message)
        Throw
      End Try

    Next

  End Sub

  ''' <summary>
  ''' Adds buttons only for blog content holders. Each button calls the client function sendButton
  ''' with an action name and the container id.
  ''' </summary>
  Private Sub LoadBlogButtons()
    Dim blogOverviewUrl As String = GetBlogOverviewUrl()
    If Me.mContainer.IsBlogContentHolder Then
      Dim mCell0 As New TableCell
      Dim buttonPanel As New Panel With {.CssClass = "sticky-panel action"}

      ' Label texts are joined with " /"; for example, labels "Save" and "Close" give "Save
      ' /Close".
      buttonPanel.Controls.Add(New Button With {
        .Text = String.Format("{0} /{1}", CULabelling.getString("SaveButton"), CULabelling.getString("Close2Button")),
        .CommandName = "BlogSaveClose",
        .OnClientClick = String.Format("sendButton('BlogSaveClose', this, {0})", mContainer.Id)})

      buttonPanel.Controls.Add(New Button With {
        .Text = CULabelling.getString("SaveButton"),
        .CommandName = "BlogSaveClose",
        .OnClientClick = String.Format("sendButton('BlogSave', this, {0})", mContainer.Id)})

      buttonPanel.Controls.Add(New Button With {
        .Text = CULabelling.getString("DeleteButton"),
        .CommandName = "BlogDelete",
        .OnClientClick = String.Format("sendButton('BlogDelete', this, {0})", mContainer.Id)})

      ' The blog id comes from the entry at index 1 of the parent objects of class BlogPage.
      Dim blogContainers As Objects = mContainer.GetParentObjects(CUClass.BlogPage)
      Dim BlogId As Integer = blogContainers(1).Id

      ' Cancel depends on the saved state of the blog. For a saved blog it goes straight to the
      ' overview page and returns false, so no postback happens. Otherwise it sends BlogCancel
      ' through sendButton.
      Dim _result As Boolean = BlogUtil.CheckBlogIsSaved(BlogId)
      If _result Then
        buttonPanel.Controls.Add(New Button With {
          .Text = CULabelling.getString("CancelButton"),
          .CommandName = "BlogCancel",
          .OnClientClick = String.Format("window.location='{0}'; return false;", blogOverviewUrl)})
      Else
        buttonPanel.Controls.Add(New Button With {
          .Text = CULabelling.getString("CancelButton"),
          .CommandName = "BlogCancel",
          .OnClientClick = String.Format("sendButton('BlogCancel', this, {0})", mContainer.Id)})
      End If
      ' A new row is added, and the five-column cell holding the panel is placed in the row at
      ' index 1.
      mTabBarTable.Rows.Add(New TableRow)
      mCell0.Attributes.Add("colspan", "5")
      mCell0.Controls.Add(buttonPanel)
      mTabBarTable.Rows(1).Cells.Add(mCell0)
    End If
  End Sub

  ''' <summary>
  ''' Uses the first parent object whose ClassId is Blog. If there is none, the Id of a new,
  ''' unloaded Obj goes into the URL. For example, blog 42 with language code 1 gives
  ''' ../tool/BlogOverview.aspx?obj_id=42&amp;Lang=1&amp;Mode=0.
  ''' </summary>
  Private Function GetBlogOverviewUrl() As String
    Dim ContainerBlog As Obj = New Obj()
    For Each p As Obj In From parentObj As Obj In mContainer.GetParentObjects(CUClass.Blog) Where parentObj.ClassId = CUClass.Blog
      ContainerBlog = p 'Get the BlogObject from the Current Container Object 
      Exit For
    Next
    Return String.Format("../tool/BlogOverview.aspx?obj_id={0}&Lang={1}&Mode=0", ContainerBlog.Id, mContainer.LanguageCode)
  End Function

  ''' <summary>
  ''' Runs only for blog content holders. Each child editor saves its content, then the blog's URL
  ''' rewrite is saved, and when isClose is set the browser is sent to the blog overview.
  ''' </summary>
  Private Sub BlogSave(Optional isClose As Boolean = False)
    If Not Me.mContainer.IsBlogContentHolder Then
      Exit Sub
    End If
    Trace.WriteLine("BlogSave() - ActiveContainerId: " & Me.mContainer.Id)
    Dim isSavePressed As Boolean = False

    If Not SubContainerUIList Is Nothing Then
      For Each c As ContainerEditor In SubContainerUIList
        ' The flag is passed from child to child: each SaveContent call receives the value
        ' returned by the previous one.
        isSavePressed = c.SaveContent(isSavePressed)

        If Not isClose Then
          ' When the page stays open, each child's container is replaced by a new Container that
          ' carries only the same Id and language code.
          Dim c1 As New Container()
          c1.LanguageCode = Me.mContainer.LanguageCode
          c1.Id = c.Container.Id
          c.Container = c1
        End If
      Next
    End If

    'Save changes.
    Dim BlogObj As Obj = mContainer.Parent
    ' The blog object is the parent of the edited container, and its URL rewrite is saved after
    ' all children.
    UrlRewriteUtils.SaveBlogUrlRewrite(BlogObj)

    If isClose Then
      ' Response.Redirect with a single argument ends the current response, so nothing after it
      ' runs when closing.
      System.Web.HttpContext.Current.Response.Redirect(GetBlogOverviewUrl())
    End If

  End Sub

#End Region

#Region "ContainerEditor control methods"

  Private MaskLanguage As String

  ''' <summary>
  ''' The Labelling instance for the current language.
  ''' </summary>
  ''' <remarks>This is needed get translations from the database.</remarks>
  Public CULabelling As Renmenex.Labelling.Labelling

  Public PagerParameters As PagerParameterCollection
  Public Newsletter As Newsletter
  Public PageProp_Locked As String = String.Empty
  Private hasContactVotingObject As Boolean = False

#Region "render field typs "
  ''' <summary>
  ''' Loads a Field by the object's id in the container's language. A row is written only if the
  ''' language check passes and the visible property is not "hidden". The edit cell holds the markup
  ''' that MaskBox returns for this container.
  ''' </summary>
  Public Sub RenderFieldItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As Field = New Field
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) = True AndAlso f.Properties("visible").Value <> "hidden" Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      ' WriteBeginTag leaves the tag open for attributes, so the closing ">" is written by hand;
      ' WriteFullBeginTag writes the complete start tag.
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.Write(f.MaskBox(mContainer.Id))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'ends in fields.ascx file
    End If

  End Sub

  ''' <summary>
  ''' Same row layout as RenderFieldItem. The edit cell is stretched to full width, and MaskBox also
  ''' receives the caption and the AddButton label.
  ''' </summary>
  Public Sub RenderContentPageListItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As New ContentPageList

    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) = True AndAlso f.Properties("visible").Value <> "hidden" Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteBeginTag("td")
      writer.WriteAttribute("style", "width:100%")
      writer.Write(">"c)
      writer.Write(f.MaskBox(mContainer.Id, f.Caption, CULabelling.getString("AddButton")))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'ends in fields.ascx file
    End If

  End Sub


  ''' <summary>
  ''' Products only need to pass the language check; the visible property is not consulted.
  ''' </summary>
  Public Sub RenderProductItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As Product = New Product
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) = True Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.Write(f.MaskBox(mContainer.Id))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'ends in fields.ascx file
    End If

  End Sub

#Region "Categorietree"

  ''' <summary>
  ''' Writes a button row with no language or visibility check. A ButtonReference that is missing,
  ''' not a number or outside 0 to 255 falls back to 1. A StartingCategoryId that does not parse
  ''' falls back to 0.
  ''' </summary>
  Public Sub RenderProductCategoryItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As ProductCategory = New ProductCategory
    Dim ButtonNr As Byte
    Dim CatClusterStartingCategoryId As Integer
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If Byte.TryParse(o.Properties("ButtonReference").Value, ButtonNr) = False Then
      ButtonNr = 1
    End If
    If Integer.TryParse(o.Properties("StartingCategoryId").Value, CatClusterStartingCategoryId) = False Then
      CatClusterStartingCategoryId = 0
    End If

    writer.WriteFullBeginTag("tr")
    writer.WriteBeginTag("td")
    writer.Write(">"c)
    writer.Write("&nbsp;")
    writer.WriteEndTag("td")
    writer.WriteFullBeginTag("td")
    writer.WriteBeginTag("input")
    'ProductCategory starts rendering here
    writer.WriteAttribute("class", "button")
    writer.WriteAttribute("style", "margin-bottom:5px;")
    ' With ButtonReference "3", the id and name are btnProductCategories3; a value of "300" fails
    ' the Byte parse and gives btnProductCategories1.
    writer.WriteAttribute("id", "btnProductCategories" & ButtonNr)
    writer.WriteAttribute("name", "btnProductCategories" & ButtonNr)
    writer.WriteAttribute("type", "button")
    ' Passing True makes the writer HTML-encode the caption inside the value attribute.
    writer.WriteAttribute("value", o.Caption, True)
    ' For example, container 15, language 1, button 3 and start category 0 give
    ' ProductCategoryWindow(15,1,3, 0).
    writer.WriteAttribute("onclick", String.Format("ProductCategoryWindow({0},{1},{2}, {3})", mContainer.Id, f.LanguageCode, ButtonNr, CatClusterStartingCategoryId))
    writer.WriteLine(" />")
    'ProductCategory ends in fields.ascx file
    writer.WriteEndTag("td")
    writer.WriteEndTag("tr")
    writer.WriteLine()
  End Sub

#End Region

  ''' <summary>
  ''' Same pattern as RenderFieldItem for product document downloads, including the hidden check.
  ''' </summary>
  Public Sub RenderProductDownloadType(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As New ProductDocumentDownload
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) = True AndAlso f.Properties("visible").Value <> "hidden" Then
      'ProductDocumentDownload starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.Write(f.MaskBox(mContainer.Id))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'ProductDocumentDownload ends in fields.ascx file
    End If

  End Sub

  'Date field
  Public Sub RenderDateFieldItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    ' Date fields only need to pass the language check; the visible property is not consulted.
    Dim f As DateField = New DateField
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) = True Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.Write(f.MaskBox(mContainer.Id))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'DateField ends in fields.ascx file

    End If

  End Sub
#End Region


#Region "RenderMaskTypes"

  ''' <summary>
  ''' Writes a link row whose anchor id is the field id. The anchor text is the HTML-encoded URL, or
  ''' the ChooseLabel text when no URL is set.
  ''' </summary>
  Public Sub RenderLinkItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As Link = New Link
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption & ":")
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.WriteBeginTag("a")
      writer.WriteAttribute("id", f.Id)
      Dim isAllowedToEdit As Boolean = Utility.AllowEditFieldOnShadowObject(f)

      ' An editable field opens SelectLinkWindow with the field id and language code. Otherwise
      ' the link points to "#readonly", cancels its click and gets a " [readonly]" suffix.
      If isAllowedToEdit Then
        writer.WriteAttribute("href", "javascript:SelectLinkWindow(" & f.Id & "," & mContainer.LanguageCode & ")")
      Else
        writer.WriteAttribute("href", "#readonly")
        writer.WriteAttribute("onclick", "return false;")
      End If

      writer.WriteAttribute("title", f.Caption, True)
      writer.Write(">"c)
      If (f.Url <> "") Then
        writer.Write(HttpUtility.HtmlEncode(f.Url))
      Else
        writer.Write(CULabelling.getString("ChooseLabel"))
      End If

      If Not isAllowedToEdit Then
        writer.Write(" [readonly]")
      End If

      writer.WriteEndTag("a")
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'ends in fields.ascx file
    End If

  End Sub

  ''' <summary>
  ''' Builds the whole row in a StringBuilder with no language or visibility check, showing a 90 by
  ''' 70 preview. The source falls back to the CUNoImage label when there is no file name or when
  ''' ProcessedSrc throws.
  ''' </summary>
  Public Sub RenderImageItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    Dim f As Image = New Image
    Dim imageControl As StringBuilder = New StringBuilder()
    Dim src As String
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)
    f.Width = 90
    f.Height = 70
    f.Preview = True
    If f.FileName = "" Then
      src = Me.CULabelling.getString("CUNoImage")
    Else
      Try
        src = f.ProcessedSrc

      Catch ex As Exception
        src = Me.CULabelling.getString("CUNoImage")
      End Try
    End If
    ' The refer file name from this image record is added to the link title below.
    Dim cubImg As CubImage = UtilCommon.LoadCubImage(f.Properties("templatePath").Value, f.FileName)
    imageControl.Append("<tr><td class=""FieldCaption"">")
    imageControl.Append(f.Caption & ":")
    imageControl.Append("</td><td style=""width:100%"">")
    Dim userRole As Role = New Role(Identity.RoleId)
    ' The anchor is only opened when the user's role allows image upload, and the closing tag uses
    ' the same test, so the tags always pair. An editable field opens imageWindow with the field
    ' id, language and web id; otherwise the link does nothing.
    If userRole.ImageUpload Then
      If Utility.AllowEditFieldOnShadowObject(f) Then
        imageControl.Append("<a href=javascript:imageWindow(")
        imageControl.Append(f.Id & "," & mContainer.LanguageCode & "," & mContainer.WebId)
        imageControl.Append(") title=""" & HttpUtility.HtmlAttributeEncode(f.FileName & UtilCommon.DisplayReferFilename(f.FileName, cubImg.ReferFileName)) & """>")
      Else
        imageControl.Append("<a href=""javascript:return false;"">")
      End If
    End If
    imageControl.Append("<img border=0 src=""" & HttpUtility.HtmlAttributeEncode(src) & """ width=""90"" height=""70"" id=""" & HttpUtility.HtmlAttributeEncode(f.ObjName) & """ alt=""" & HttpUtility.HtmlAttributeEncode(f.FileName) & """ />")

    If userRole.ImageUpload Then
      imageControl.Append("</a>")
    End If
    ' Source page information is only added for images that have a file name.
    If f.FileName <> String.Empty Then
      imageControl.Append(UtilCommon.RenderContentPropertySourcePage(f))
    End If
    imageControl.Append("</td></tr>")
    writer.Write(imageControl.ToString())
  End Sub

  ''' <summary>
  ''' Builds a file row with no language check. The link always wraps the file icon and name. An
  ''' editable field opens fileWindow with the field id, language and the container's ParentId,
  ''' where images pass the web id instead.
  ''' </summary>
  Public Sub RenderFileItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)

    Dim f As File = New File
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)
    Dim FileControl As StringBuilder = New StringBuilder()
    Dim cubFile As CubFile
    cubFile = UtilCommon.LoadCubFile(f.Properties("templatePath").Value, f.FileName, f.FileStore)
    FileControl.Append("<tr><td class=""FieldCaption"">")
    FileControl.Append(f.Caption & ":</td><td style=""width:100%"">")
    If Utility.AllowEditFieldOnShadowObject(f) Then
      FileControl.Append("<a href=javascript:fileWindow(")
      FileControl.Append(f.Id & "," & mContainer.LanguageCode & "," & mContainer.ParentId)
      FileControl.Append(") title=""" & HttpUtility.HtmlAttributeEncode(f.FileName) & """>" & "<img style=""float: left;"" border=""0"" src=""img/class/class9.gif"" alt="""" />")
    Else
      FileControl.Append("<a href=""javascript:return false;"">" & "<img style=""float: left;"" border=""0"" src=""img/class/class9.gif"" alt="""" />")
    End If
    ' The span text is the encoded file name followed by whatever DisplayReferFilename returns for
    ' the stored refer file name.
    FileControl.Append("<span id=""" & HttpUtility.HtmlAttributeEncode(f.ObjName) & """ >" & HttpUtility.HtmlEncode(f.FileName & UtilCommon.DisplayReferFilename(f.FileName, cubFile.ReferFileName)) & "</span></a></li>")
    If f.FileName <> String.Empty Then
      FileControl.Append(UtilCommon.RenderContentPropertySourcePage(f))
    End If
    FileControl.Append("</td></tr>")
    writer.Write(FileControl.ToString())
  End Sub

  ''' <summary>
  ''' Same pattern as RenderFieldItem for authors, including the hidden check.
  ''' </summary>
  Public Sub RenderAuthorItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)

    Dim f As New Author
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)

    If f.LanguageCheck(mContainer.LanguageCode) = True AndAlso f.Properties("visible").Value <> "hidden" Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.Write(f.MaskBox(mContainer.Id))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'ends in fields.ascx file
    End If

  End Sub

  'Theme
  Public Sub RenderThemeItem(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal o As Renmenex.ContentUpdate.Obj)
    ' Writes the same row as RenderFieldItem, then registers the theme's startup script when the
    ' control sits on a page.
    Dim f As Theme = New Theme
    f.LanguageCode = mContainer.LanguageCode
    f.Load(o.Id)
    If f.LanguageCheck(mContainer.LanguageCode) = True AndAlso f.Properties("visible").Value <> "hidden" Then
      'ContainerEditor starts rendering here
      writer.WriteFullBeginTag("tr")
      writer.Indent += 1
      writer.WriteBeginTag("td")
      writer.WriteAttribute("class", "FieldCaption")
      writer.Write(">"c)
      writer.Write(f.Caption)
      writer.WriteEndTag("td")
      writer.WriteLine()
      writer.WriteFullBeginTag("td")
      writer.Write(f.MaskBox(mContainer.Id))
      writer.WriteEndTag("td")
      writer.Indent -= 1
      writer.WriteEndTag("tr")
      writer.WriteLine()
      'Theme ends in fields.ascx file

      If Page Is Nothing = False Then
        ' The key comes from the source element id; for example, element "t5" gives "t5_script". A
        ' second registration with the same type and key is ignored, so each element's script is
        ' emitted at most once.
        Dim key As String = String.Format("{0}_script", f.SourceElementId)
        Page.ClientScript.RegisterStartupScript(Page.GetType(), key, f.RenderScript())
      End If
    End If

  End Sub

  ''' <summary>
  ''' Returns an unordered list with one item per image, each holding a caption and a 90 by 70
  ''' preview. It returns an empty string for an empty collection and throws for Nothing.
  ''' </summary>
  Public Function ImageList(ByVal images As Images) As String
    Dim imageControl As StringBuilder = New StringBuilder()
    Dim f As Image
    Dim src As String

    Dim imageCount As Integer = 0

    If images Is Nothing Then
      Throw New ArgumentNullException("images")
    End If

    Dim htmlList As String = ""
    If images.Count > 0 Then

      For Each f In images
        f.Width = 90
        f.Height = 70
        f.Preview = True

        imageCount += 1

        If f.FileName = "" Then
          src = Me.CULabelling.getString("CUNoImage")
        Else
          ' ProcessedSrc is called outside any Try, so an exception from it leaves ImageList.
          src = f.ProcessedSrc
        End If
        Dim cubImg As CubImage = UtilCommon.LoadCubImage(f.Properties("templatePath").Value, f.FileName)
        imageControl.Append("<li><p>")
        imageControl.Append(f.Caption)
        imageControl.Append(":</p>")
        Dim userRole As Role = New Role(Identity.RoleId)
        ' The image link is added only for roles allowed to upload. Unlike RenderImageItem, there
        ' is no shadow-object edit check here.
        If userRole.ImageUpload Then
          imageControl.Append("<a href=javascript:imageWindow(")
          imageControl.Append(f.Id & "," & mContainer.LanguageCode & "," & mContainer.WebId)
          imageControl.Append(") title=""" & HttpUtility.HtmlAttributeEncode(f.FileName & UtilCommon.DisplayReferFilename(f.FileName, cubImg.ReferFileName)) & """>")
        End If
        imageControl.Append("<img border=0 src=""" & HttpUtility.HtmlAttributeEncode(src) & """ width=""90"" height=""70"" id=""" & HttpUtility.HtmlAttributeEncode(f.ObjName) & """ alt=""" & HttpUtility.HtmlAttributeEncode(f.FileName) & """ />")
        If userRole.ImageUpload Then
          imageControl.Append("</a>")
        End If
        imageControl.Append("</li>")
      Next
      htmlList = "<ul class=""imglist"">" & imageControl.ToString() + "</ul>"

    End If

    Return htmlList
  End Function
#End Region

#End Region


End Class
