Option Strict On
''' <summary>
''' Writes a drag-and-drop library panel during Render, but only when Show is true. The panel holds
''' a trash drop target and the entries of two container libraries, whose ids come from web
''' properties or from application settings.
''' </summary>
Public Class CUContainerLibrary
	Inherits System.Web.UI.WebControls.WebControl

	''' <summary>
	''' Written straight after the trash image in Render; when it is Nothing, no caption text
	''' follows the image.
	''' </summary>
	Private mTrashCaption As String
	''' <summary>
	''' Only a case-insensitive match of "top" places the trash before the library lists; any other
	''' value, including Nothing, places it after them.
	''' </summary>
	Private mTrashPosition As String = "bottom"
	''' <summary>
	''' Acts as a latch. Once true, from the setter or from the query string, it stays true for the
	''' control's lifetime.
	''' </summary>
	Private mShow As Boolean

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

	' Trash position
	' accept top or bottom [default].
	Public Property TrashPosition() As String
		Get
			Return mTrashPosition
		End Get
		Set(ByVal Value As String)
			mTrashPosition = Value
		End Set
	End Property

	' Show

	Public Property Show() As Boolean
		Get
			' The query string is read only while mShow is false, so a true value is never turned
			' back to false here. For example, ?arrange=true makes it true, and a later read skips
			' the check.
			If Not mShow Then
				' A missing arrange key returns Nothing, which VB treats as equal to "", so this
				' empty branch leaves mShow unchanged.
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
	''' Writes nothing when Show is false. Otherwise it writes one outer Library div containing the
	''' trash, then the part library, then the container library, with the trash at the top or the
	''' bottom.
	''' </summary>
	Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
		' Provides the Web.Properties lookups for the two library ids.
		Dim cuPage As New Page
		If writer Is Nothing Then Throw New ArgumentNullException("writer")
		If Show Then
			Dim library As New Container
			writer.WriteLine("<div id=""Library"" >")
			' One folder icon is shared by the rubric rows of both library sections.
			Dim libraryClass As String = library.Web.TemplateServer & "/contentupdate/tool/images/class/class2.gif"
			Dim folderId As Integer
			' HttpRequest's indexer searches the query string, form, cookies and server variables.
			' When the key is absent, folderId stays 0, so a rubric expands only if its Id is 0. A
			' non-numeric value makes CInt throw.
			If Me.Page.Request("LibraryFolderId") <> "" Then folderId = CInt(Me.Page.Request("LibraryFolderId"))
            ' The trash markup is built once and written at exactly one of two points. Its drop
            ' handler passes -1 as the target.
            Dim trash As String = "<div id=""LibraryTrash"" height=""50"" width=""60"" onDragEnter=""PlaceHolder_DragEnter(this)"" onDragOver=""PlaceHolder_DragOver(this)"" onDragLeave=""PlaceHolder_DragLeave(this)""  onDrop=""PlaceHolder_Drop(-1,this)"" >"
			trash &= "<img src=""" & Me.Page.Request.ApplicationPath.TrimEnd("/"c) & "/tool/images/trash.gif"" /> " & TrashCaption & "</div>"
			If String.Compare(TrashPosition, "top", True) = 0 Then
				writer.Write(trash)
			End If
			' The web property takes precedence over the application setting. When both are empty,
			' the whole part-library section is skipped.
			If cuPage.Web.Properties("CUPartLibraryId").Value <> "" OrElse Utility.GetSettingValue("CUPartLibraryId") <> "" Then

				If cuPage.Web.Properties("CUPartLibraryId").Value <> "" Then
					' CInt throws if the stored id is not numeric.
					library.Load(CInt(cuPage.Web.Properties("CUPartLibraryId").Value))
				Else
					library.Load(CInt(Utility.GetSettingValue("CUPartLibraryId")))
				End If

                ' This is the fallback icon for part entries whose TemplateIcon property is empty.
                Dim containerClass As String = library.Web.TemplateServer & "/contentupdate/tool/images/class/class4.gif"
                Dim containerIcon As String
                writer.Write("<div class=""LibraryTitel"" >" & library.Caption & "</div>")
                For Each cont As Container In library.Containers
                    containerIcon = cont.Properties("TemplateIcon").Value
                    If containerIcon = "" Then
                        containerIcon = containerClass
                    End If
                    ' The first DragStart argument, 0, marks part-library entries; the container
                    ' library below passes -2 instead.
                    writer.WriteLine("<div class=""LibraryEntry"" onDragStart=""Control_DragStart(0," & cont.Id & ",this)""  onDrag=""Control_Drag()""  onDragEnd=""Control_DragEnd()"" ><img height=""20"" width=""20"" src=""" & containerIcon & """> " & cont.Caption & "</div>")
                Next
                For Each rub As Rubric In library.Rubrics
                    ' Folder rows cancel dragging and only invoke LibraryFolder_Click with the
                    ' rubric id.
                    writer.WriteLine("<div class=""LibraryEntry"" ondragstart=""return false;""  ><a border=""0"" href=""javascript:LibraryFolder_Click(" & rub.Id & ")"" ><img height=""20"" width=""20"" src=""" & libraryClass & """> " & rub.Caption & "</a></div>")
                    ' Only the rubric matching folderId lists its containers, indented by 20px.
                    ' For example, LibraryFolderId=7 expands only the rubric with Id 7.
                    If folderId = rub.Id Then
                        For Each c As Container In rub.Containers
                            containerIcon = c.Properties("TemplateIcon").Value
                            If containerIcon = "" Then
                                containerIcon = containerClass
                            End If
                            writer.WriteLine("<div class=""LibraryEntry"" style=""padding-left:20px;cursur:pointer"" onDragStart=""Control_DragStart(0," & c.Id & ",this)""  onDrag=""Control_Drag()""  onDragEnd=""Control_DragEnd()"" ><img height=""20"" width=""20"" src=""" & containerIcon & """> " & c.Caption & "</div>")
                        Next
                    End If
                Next

            End If

			' The same library object is reloaded here, so this section no longer sees the part
			' library's data.
			If cuPage.Web.Properties("ContainerLibraryId").Value <> "" OrElse Utility.GetSettingValue("ContainerLibraryId") <> "" Then

				If cuPage.Web.Properties("ContainerLibraryId").Value <> "" Then
					library.Load(CInt(cuPage.Web.Properties("ContainerLibraryId").Value))
				Else
					library.Load(CInt(Utility.GetSettingValue("ContainerLibraryId")))
				End If

                ' The class4M icon distinguishes container-library entries from part entries.
                Dim containerClass As String = library.Web.TemplateServer & "/contentupdate/tool/images/class/class4M.gif"
                Dim containerIcon As String
                writer.Write("<div class=""LibraryTitel"" >" & library.Caption & "</div>")
                For Each cont As Container In library.Containers
                    containerIcon = cont.Properties("TemplateIcon").Value
                    If containerIcon = "" Then
                        containerIcon = containerClass
                    End If
                    ' The value -2 tells the client-side drop code that the entry comes from the
                    ' container library.
                    writer.WriteLine("<div class=""LibraryEntry"" onDragStart=""Control_DragStart(-2," & cont.Id & ",this)""  onDrag=""Control_Drag()""  onDragEnd=""Control_DragEnd()"" ><img height=""20"" width=""20"" src=""" & containerIcon & """> " & cont.Caption & "</div>")
                Next
                For Each rub As Rubric In library.Rubrics
                    writer.WriteLine("<div class=""LibraryEntry""  ondragstart=""return false;"" ><a border=""0"" href=""javascript:LibraryFolder_Click(" & rub.Id & ")"" ><img height=""20"" width=""20"" src=""" & libraryClass & """> " & rub.Caption & "</a></div>")
                    If folderId = rub.Id Then
                        For Each c As Container In rub.Containers
                            containerIcon = c.Properties("TemplateIcon").Value
                            If containerIcon = "" Then
                                containerIcon = containerClass
                            End If
                            writer.WriteLine("<div class=""LibraryEntry"" style=""padding-left:20px;cursur:pointer"" onDragStart=""Control_DragStart(-2," & c.Id & ",this)""  onDrag=""Control_Drag()""  onDragEnd=""Control_DragEnd()"" ><img height=""20"" width=""20"" src=""" & containerIcon & """> " & c.Caption & "</div>")
                        Next
                    End If
                Next

            End If

            ' Bottom is the default: any value other than "top" ends up here.
            If String.Compare(TrashPosition, "top", True) <> 0 Then
				writer.Write(trash)
			End If

			writer.WriteLine("</div>")
		End If

	End Sub

End Class
