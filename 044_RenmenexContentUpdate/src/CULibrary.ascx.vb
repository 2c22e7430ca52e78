Option Strict Off
Imports System.Web
Imports System.Web.UI

Public Class CULibrary
    Inherits System.Web.UI.WebControls.WebControl

    Private mTrashCaption As String
	Private mTrashPosition As String = "bottom"
	Private mShow As Boolean
	''' <summary>
	''' Collects client-script fragments through the Script setter; ScriptRender writes them into
	''' loadDragNDrop.
	''' </summary>
	Private mScript As String = ""
    Private mCSSHref As String = ""
	Private mDeleteQuestion As String = ""
	Private mCUPage As Page
	''' <summary>
	''' Exposed through a String property under Option Strict Off. Setting "True" or "False"
	''' converts to Boolean, other text throws InvalidCastException, and reading returns "True" or
	''' "False".
	''' </summary>
	Private mShowLayoutSelection As Boolean = False
	''' <summary>
	''' Replaces the "-placeholders-" token in mScript, immediately followed by SubLibraries.
	''' </summary>
	Public PlaceHolderNames As String
	''' <summary>
	''' Filled by PartLibraryRender with "'folderN'," items, so both library renders must finish
	''' before ScriptRender reads it.
	''' </summary>
	Private SubLibraries As String
    Public Property ShowLayoutSelection() As String
        Get
            Return mShowLayoutSelection
        End Get
        Set(ByVal Value As String)
            mShowLayoutSelection = Value
        End Set
    End Property

    ' Trash Caption
    ' Allow you to change the default trash caption ; otherwise, take the translated one
    Public Property TrashCaption() As String
        Get
            Return mTrashCaption
        End Get
        Set(ByVal Value As String)
            mTrashCaption = Value
        End Set
    End Property

    Public Property DeleteQuestion() As String
		Get
			Return mDeleteQuestion
		End Get
		Set(ByVal Value As String)
			mDeleteQuestion = Value
		End Set
	End Property

	' Trash Position
	' accept top or bottom [default].
    Public Property TrashPosition() As String
        Get
            Return mTrashPosition
        End Get
        Set(ByVal Value As String)
            mTrashPosition = Value
        End Set
    End Property

    ' Script
    ' server side script to put on the onLoad client side function
    Public Property Script() As String
        Get
            Return mScript
        End Get
        Set(ByVal Value As String)
            ' Assignments append rather than replace. For example, Script = "a" followed by Script
            ' = "b" gives "ab", and no assignment can clear it.
            mScript &= Value
        End Set
    End Property

    ' CSS Href
    ' link to the cu css file
    Public Property CSSHref() As String
        Get
            ' Built lazily from the application path of a new Container, bound late through
            ' Object, and cached so later reads reuse it.
            If mCSSHref = "" Then
                Dim libraryContainer As Object = New Container()
                mCSSHref = libraryContainer.Web.AbsoluteApplicationPath & "tool/css/CULibrary.css"
            End If
            Return mCSSHref
        End Get
        Set(ByVal Value As String)
            mCSSHref = Value
        End Set
    End Property

    ' Show
    Public Property Show() As Boolean
        Get
            ' Uses the same latch as CUContainerLibrary.Show: arrange=true can turn it on, and
            ' nothing here turns it off.
            If Not mShow Then
                If Me.Page.Request.QueryString("arrange") = "" Then
                Else
                    If Me.Page.Request.QueryString("arrange") = "true" Then
                        mShow = True
                    End If
                End If
            End If
            Return mShow
        End Get
        Set(ByVal Value As Boolean)
            mShow = Value
        End Set
    End Property

    ''' <summary>
    ''' On the first call it fills an empty TrashCaption and DeleteQuestion from labels in the UI
    ''' language and stores them back, so later calls reuse them. Render calls it before
    ''' ScriptRender, which writes DeleteQuestion into the script.
    ''' </summary>
    Private Function TrashRender() As String
		Dim trash As String
		Dim label As New Labelling.Labelling(Identity.UILanguageId)
        If TrashCaption = "" Then TrashCaption = label.getString("LibraryTrashLabel")
        If DeleteQuestion = "" Then DeleteQuestion = label.getString("LibraryDeleteQuestion")

		' The targetid of -1 identifies the trash as the drop target.
		trash = "<div id=""LibraryTrash"" class=""CULibraryTrash"" height=""50"" width=""60"" targetid=""-1""  >"
		' Needs mCUPage, which Render assigns before any helper runs.
		trash &= "<img src=""" & mCUPage.Web.AbsoluteApplicationPath & "/tool/img/trash.gif"" /> " & TrashCaption & "</div>"
		Return trash
	End Function

    ''' <summary>
    ''' Order inside the Library div: the handle, the trash if it is on top, the part library, the
    ''' container library, the optional layout icons, then the trash if it is at the bottom. The
    ''' scripts follow the closing div.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
		Dim pinTop As String = "", pinLeft As String = ""

		If writer Is Nothing Then Throw New ArgumentNullException("writer")
		If Show Then
			' A fresh page object is created on each render; TrashRender, PartLibraryRender,
			' RenderLayoutSelection and ScriptRender all read this field.
			mCUPage = New Page
			writer.Write("<div id=""Library"" ")
			' The cookies hold the panel position as CSS lengths. For example, "120px" becomes 120
			' after "px" is stripped, giving ";top:120px". A negative value adds no offset, so the
			' absolute positioning uses no top or left for that axis.
			If Me.Page.Request.Cookies("libraryY") IsNot Nothing AndAlso Me.Page.Request.Cookies("libraryY").Value <> "" Then

				If Not CInt(Me.Page.Request.Cookies("libraryY").Value.ToLower.Replace("px", "")) < 0 Then pinTop = ";top:" & Me.Page.Request.Cookies("libraryY").Value
				If Not CInt(Me.Page.Request.Cookies("libraryX").Value.ToLower.Replace("px", "")) < 0 Then pinLeft = ";left:" & Me.Page.Request.Cookies("libraryX").Value

				writer.Write("style=""position:absolute;z-index:999" & pinTop & pinLeft & """ ")
			Else
				writer.Write("style=""position:absolute;z-index:999"" ")
			End If
			writer.Write(">")
			' The LibraryHandle div is the drag handle that ScriptRender passes to the Library
			' Draggable.
			writer.WriteLine("<div id=""LibraryHandle""  class=""CULibraryHandle"" ><img id=""LibraryPin"" src=""" & mCUPage.Web.AbsoluteApplicationPath & "tool/img/pinup.gif"" onclick=""PinLibrary()"" /></div>")
			If String.Compare(TrashPosition, "top", True) = 0 Then
				writer.Write(TrashRender())
			End If
			' Both calls append to mScript and SubLibraries, which ScriptRender consumes
			' afterwards.
			PartLibraryRender("CUPart", writer)
			PartLibraryRender("Container", writer)
            ' The String property is converted back to Boolean for this test.
            If ShowLayoutSelection Then
				RenderLayoutSelection(writer)
			End If
			If String.Compare(TrashPosition, "top", True) <> 0 Then
				writer.Write(TrashRender())
			End If
			writer.WriteLine("</div>")
			' Runs after the markup and both library renders, so mScript and SubLibraries are
			' complete when they are written.
			ScriptRender(mCUPage.Web.AbsoluteApplicationPath, writer)
		End If
	End Sub

	Private Sub RenderLayoutSelection(ByVal writer As System.Web.UI.HtmlTextWriter)
		Dim pageLibrary As New Rubric
		Dim iconImg As String
		' The page's PageLibraryID takes precedence over the CUPageLibraryID setting. When both
		' are empty, no Layout section is written.
		If mCUPage.Properties("PageLibraryID").Value <> "" OrElse Utility.GetSettingValue("CUPageLibraryID") <> "" Then

			If mCUPage.Properties("PageLibraryID").Value <> "" Then
				pageLibrary.Load(CInt(mCUPage.Properties("PageLibraryID").Value))
			Else
				pageLibrary.Load(CInt(Utility.GetSettingValue("CUPageLibraryID")))
			End If
            writer.Write("<div class=""LibraryTitel"" >Layout</div>")
            ' Only pages with a LayoutIcon property are offered as layouts.
            For Each layoutPage As Page In pageLibrary.Pages
				If layoutPage.Properties("LayoutIcon").Value <> "" Then
                    Dim isAvailable As Boolean = True
					' A layout is offered only if every one of its placeholder names exists on the
					' current page with an Id of at least 1. A single missing placeholder hides
					' it.
					For Each placeholder As Container In layoutPage.Containers
                        If mCUPage.Containers(placeholder.ObjName).Id < 1 Then
                            isAvailable = False
                        End If
                    Next
                    If isAvailable Then
                        ' The layout currently in use gets the highlighted icon variant. For
                        ' example, "img/l2.gif" becomes "img/l2+.gif".
                        If layoutPage.Properties("template").Value = mCUPage.Properties("template").Value Then
                            iconImg = mCUPage.Web.AbsoluteApplicationPath & layoutPage.Properties("LayoutIcon").Value.Replace(".gif", "+.gif")
                        Else
                            iconImg = mCUPage.Web.AbsoluteApplicationPath & layoutPage.Properties("LayoutIcon").Value
                        End If
                        ' Clicking the icon passes the layout's template name and the current page
                        ' id to the client-side ChangeLayout.
                        writer.Write("<img class=""LibraryLayout"" src=""" & iconImg & """ alt=""" & layoutPage.Properties("description").Value & """ onclick=""ChangeLayout('" & layoutPage.Properties("template").Value & "', '" & mCUPage.Id.ToString & "');"" />  ")
                    End If
                End If
			Next
        End If

	End Sub
    ''' <summary>
    ''' libraryType "Container" selects the class4M icon and sourceid -2; any other value selects
    ''' class4 and 0. Either way, the library id is looked up under libraryType &amp; "LibraryId",
    ''' for example "CUPartLibraryId".
    ''' </summary>
    Private Sub PartLibraryRender(ByVal libraryType As String, ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim library As New Container
        Dim icon, containerIcon, folderIcon, sourceId As String
		Dim folderId As Integer
		If libraryType = "Container" Then
			icon = mCUPage.Web.AbsoluteApplicationPath & "tool/img/class/class4M.gif"
			sourceId = "-2"
		Else
			icon = mCUPage.Web.AbsoluteApplicationPath & "tool/img/class/class4.gif"
			sourceId = "0"
		End If
		folderIcon = library.Web.AbsoluteApplicationPath & "tool/img/class/class2.gif"
		If Me.Page.Request("LibraryFolderId") <> "" Then
			folderId = CInt(Me.Page.Request("LibraryFolderId"))
		End If
		' The web property takes precedence over the application setting. When both are empty,
		' nothing is written for this library.
		If mCUPage.Web.Properties(libraryType & "LibraryId").Value <> "" OrElse Utility.GetSettingValue(libraryType & "LibraryId") <> "" Then

			If mCUPage.Web.Properties(libraryType & "LibraryId").Value <> "" Then
				library.Load(CInt(mCUPage.Web.Properties(libraryType & "LibraryId").Value))
			Else
				library.Load(CInt(Utility.GetSettingValue(libraryType & "LibraryId")))
			End If
			' Set after Load, so the captions written below are read in the current page's
			' language.
			library.LanguageCode = mCUPage.LanguageCode

			writer.Write("<div class=""LibraryTitel"" >" & library.Caption & "</div>")
			For Each cont As Container In library.Containers
                ' Top-level containers without read permission get neither a row nor a draggable.
                If cont.ReadPermission Then
					containerIcon = cont.Properties("TemplateIcon").Value
					If containerIcon = "" Then
                        containerIcon = icon
                    End If
                    writer.WriteLine("<div class=""LibraryEntry"" sourceid=""" & sourceId & """ id=""Container" & cont.Id & """  container=""" & cont.Id & """   ><img height=""20"" width=""20"" src=""" & containerIcon & """ /> " & cont.Caption & "</div>")
                    ' Goes through the appending Script setter, so each listed container adds one
                    ' Draggable line to loadDragNDrop.
                    Script = "new Draggable('Container" & cont.Id & "', {revert:elementRetour}); " & vbCrLf
                End If
			Next

			For Each rub As Rubric In library.Rubrics
                ' Folders that are read-only or unreadable are skipped entirely, including their
                ' contents.
                If Not rub.IsReadOnly And rub.ReadPermission Then
                    writer.WriteLine("<div class=""LibraryFolderEntry""  ><a border=""0"" href=""javascript:Folder_Click(" & rub.Id & ")"" ><img  src=""" & folderIcon & """ /> " & rub.Caption & "</a></div>")
                    ' Folder contents are made sortable as a group instead of getting individual
                    ' Draggable calls.
                    Script = "Sortable.create('folder" & rub.Id & "',{tag:'div',only:'LibraryEntry',constraint:false});"
                    ' Leaves a trailing comma, for example "'folder5','folder9',", and is spliced
                    ' after PlaceHolderNames.
                    SubLibraries &= "'folder" & rub.Id & "',"
                    ' The folder div starts hidden; its id matches the one used in
                    ' Sortable.create.
                    writer.WriteLine("<div id=""folder" & rub.Id & """ class=""LibraryFolder"" style=""display:none"" >")
                    For Each cont As Container In rub.Containers
                        containerIcon = cont.Properties("TemplateIcon").Value
                        If containerIcon = "" Then
                            containerIcon = icon
                        End If
                        writer.WriteLine("<div class=""LibraryEntry"" sourceid=""" & sourceId & """ id=""Container" & cont.Id & """  container=""" & cont.Id & """  ><img height=""20"" width=""20"" src=""" & containerIcon & """ /> " & cont.Caption & "</div>")
                    Next
                    writer.WriteLine("</div>")
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' url is concatenated directly with "tool/...", so it needs a trailing slash, as
    ''' AbsoluteApplicationPath is expected to supply.
    ''' </summary>
    Private Sub ScriptRender(ByVal url As String, ByVal writer As System.Web.UI.HtmlTextWriter)
		writer.WriteLine("<script src=""" & url & "tool/js/lib/prototype.js"" type=""text/javascript"" ></script>")
		writer.WriteLine("<script src=""" & url & "tool/js/src/scriptaculous.js"" type=""text/javascript"" ></script>")
        writer.WriteLine("<script src=""" & url & "tool/js/dragndropmanager.js"" type=""text/javascript"" ></script>")
		writer.WriteLine("<link rel=""stylesheet"" href=""" & CSSHref & """ type=""text/css"" media=""screen"" />")
		writer.WriteBeginTag("script")
		writer.WriteAttribute("type", "text/javascript")
		writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(vbCrLf)
        ' These globals give the client-side drag-and-drop and layout code their server handler
        ' endpoints.
        writer.WriteLine("var managerurl = '" & url & "tool/DragNDropManager.ashx'")
        writer.WriteLine("var layouturl = '" & url & "tool/LayoutManager.ashx'")
        ' Holds the text TrashRender filled in earlier in the same render.
        writer.WriteLine("var deleteQuestion = """ & DeleteQuestion & """")
        writer.WriteLine("function loadDragNDrop(){")
        ' Writes all collected Draggable and Sortable calls, with the "-placeholders-" token
        ' replaced by the placeholder names and folder ids.
        writer.Write(mScript.Replace("-placeholders-", PlaceHolderNames & SubLibraries))
        ' Entries at the top level of the library can be reordered only within the Library div.
        writer.WriteLine("Sortable.create('Library',{tag:'div',only:'LibraryEntry',containment:['Library'],constraint:false});")
        writer.WriteLine("new Draggable('Library', {revert:LibraryDrag,handle:'LibraryHandle'}); ")
		' Dropping an entry on the trash calls the client-side TrashDrop.
		writer.WriteLine("Droppables.add('LibraryTrash', {hoverclass:'TrashHover',onDrop:TrashDrop}) ;")
		writer.Write("}" & vbCrLf)
		' Assigning window.onload replaces any handler set earlier on the page, and the replaced
		' handler does not run.
		writer.Write("window.onload =  loadDragNDrop;")
		writer.Write(vbCrLf)
		writer.WriteEndTag("script")
	End Sub
End Class
