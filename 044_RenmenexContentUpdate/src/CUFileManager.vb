' Renders a document-manager page by loading an HTML template embedded in the assembly and
' substituting named placeholders in it. OnPreRender picks the page language and loads the label
' texts. Render then resolves the file and object set named by Name by walking up the control
' tree, requires a master entry that has files, and reads its table, detail and info field lists.
' Those lists become JavaScript array literals and a header-row HTML fragment, which are
' substituted before the label texts. Render needs OnPreRender to have run first, and any
' exception it meets is written into the page as text instead of propagating.
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports Renmenex
Imports Renmenex.ContentUpdate.CUBusinessLogic.FileManagementTool
Imports System.Configuration
Imports Renmenex.ContentUpdate.CUBusinessLogic


''' <summary>
''' A WebControl whose output is built entirely in Render. Most fields below are filled in during
''' that call rather than set by the page.
''' </summary>
Public Class CUFileManager
	Inherits System.Web.UI.WebControls.WebControl


	''' <summary>
	''' The appSettings key that the constructor reads. Its value ends up in the "WS" placeholder.
	''' </summary>
	Public Const ConfigKey_WebServiceForDocumentManagerRootPath = "WebServiceDocumentManagerRoot"

	Public Enum FieldDataOrigin
		CUProperty = 0
		CUFileProperty = 1
	End Enum

	''' <summary>
	''' Holds Nothing if the key is absent from appSettings. String.Replace treats a Nothing
	''' replacement as empty, so the "WS" placeholder is then simply removed.
	''' </summary>
	Private mWSRootPath As String = ""

	''' <summary>
	''' Replaced in createPlaceholdersForDynamicContent. Its entries drive both GetShownColumns and
	''' the header cells built by GetHeaderText.
	''' </summary>
	Private listTableFields As New System.Collections.Generic.List(Of Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay)()
	''' <summary>
	''' Detail fields feed GetEditableColumns only.
	''' </summary>
	Private listDetailFields As New System.Collections.Generic.List(Of Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay)()
	''' <summary>
	''' Info fields feed GetInfoFields, and they decide whether GetHeaderText adds an info column.
	''' </summary>
	Private infoFields As New System.Collections.Generic.List(Of Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay)()

	Private mName As String
	Private mObjectSet As ObjectSet
	Private mSort As String
	Private mFilter As String
	Private mMaxRows As Integer = 0
	''' <summary>
	''' Concatenated with "" when it becomes a placeholder, so Nothing produces an empty string in
	''' the template.
	''' </summary>
	Private mMasterEntryID As System.Nullable(Of Integer) = Nothing
	Private mContainers As Containers
	Private mPreview As Boolean
	''' <summary>
	''' Resolved by getParentContainer from Name. Afterwards only its Preview flag is changed.
	''' </summary>
	Private mFile As File
	''' <summary>
	''' Set to True only when the tree walk stops at a header or footer RepeaterItem, in which case
	''' the files come from the master entry.
	''' </summary>
	Private IsMasterContainer As Boolean = False
	Private mDateCulture As String = "de-CH"
	''' <summary>
	''' Created in Init_Lang. Every label lookup in Render and GetHeaderText depends on it already
	''' existing.
	''' </summary>
	Private CULabelling As ExtendedLabelling
	Private _textStreamReader As StreamReader
	Private _assembly As System.Reflection.Assembly
	''' <summary>
	''' Resolved from the Web property. A value above zero is set on a File or ObjectSet before it
	''' is loaded by name, so the name lookup is scoped to that web.
	''' </summary>
	Private webId As Integer = 0

#Region "Labels"
	''' <summary>
	''' Pairs a bare placeholder name with its substitute text. The affix is only added at
	''' replacement time in ReplacePlaceholder.
	''' </summary>
	Private Class Replacement
		Private _placeholderToReplace As String
		Private _replaceValue As String

		Public Sub New(ByVal placeholder As String, ByVal value As String)
			_placeholderToReplace = placeholder
			_replaceValue = value
		End Sub

		Public Property PlaceholderToReplace() As String
			Get
				Return _placeholderToReplace
			End Get
			Set(ByVal value As String)
				_placeholderToReplace = value
			End Set
		End Property
		Public Property ReplaceValue() As String
			Get
				Return _replaceValue
			End Get
			Set(ByVal value As String)
				_replaceValue = value
			End Set
		End Property
	End Class


	''' <summary>
	''' The template marks a placeholder by wrapping its name in this affix on both sides. For
	''' example, "ObjectSetID" appears in the template as "__{}_ObjectSetID__{}_".
	''' </summary>
	Private ReadOnly PlaceholderAffix As String = "__{}_"
	''' <summary>
	''' Each identifier in this region serves two purposes: it is the placeholder name in the
	''' template and the key looked up in CULabelling. It must therefore match both.
	''' </summary>
	Private ReadOnly FileManager_UploadSingleDocument As String = "FileManager_UploadSingleDocument"
	Private ReadOnly FileManager_UploadMultipleDocuments As String = "FileManager_UploadMultipleDocuments"
	Private ReadOnly FileManager_DownloadForViewing As String = "FileManager_DownloadForViewing"
	Private ReadOnly FileManager_DownloadForEditing As String = "FileManager_DownloadForEditing"
	Private ReadOnly FileManager_EditDocumentInformation As String = "FileManager_EditDocumentInformation"
	Private ReadOnly FileManager_ReplaceWithNewDocument As String = "FileManager_ReplaceWithNewDocument"
	Private ReadOnly FileManager_DeleteDocument As String = "FileManager_DeleteDocument"
	Private ReadOnly FileManager_UndoCheckOut As String = "FileManager_UndoCheckOut"
	Private ReadOnly FileManager_CheckInDocument As String = "FileManager_CheckInDocument"
	Private ReadOnly FileManager_UploadDocument As String = "FileManager_UploadDocument"
	Private ReadOnly FileManager_SaveChanges As String = "FileManager_SaveChanges"
	Private ReadOnly FileManager_SureToDelete As String = "FileManager_SureToDelete"
	Private ReadOnly FileManager_ConfirmReplacing As String = "FileManager_ConfirmReplacing"
	Private ReadOnly FileManager_DocumentLockedInformation As String = "FileManager_DocumentLockedInformation"
	Private ReadOnly FileManager_UploadSuccessInformation As String = "FileManager_UploadSuccessInformation"
	Private Const FileManager_CheckOut_Notification As String = "FileManager_CheckOut_Notification"
	Private Const FileManager_CheckOut_Editor As String = "FileManager_CheckOut_Editor"
	Private Const FileManager_FileProperty_Date As String = "FileManager_FileProperty_Date"
	Private Const FileManager_FileProperty_Source As String = "FileManager_FileProperty_Source"
	Private Const FileManager_CheckOut_CheckOutAt As String = "FileManager_CheckOut_CheckOutAt"
	Private Const FileManager_FileProperty_UnknownFileType As String = "FileManager_FileProperty_UnknownFileType"
	Private Const FileManager_Error_CouldNotUploadDocument As String = "FileManager_Error_CouldNotUploadDocument"
	Private Const FileManager_Notification_ReplaceExistingFile As String = "FileManager_Notification_ReplaceExistingFile"
	Private Const FileManager_Error_CouldNotReplaceDocument As String = "FileManager_Error_CouldNotReplaceDocument"
	Private Const FileManager_Error_CouldNotDeleteDocument As String = "FileManager_Error_CouldNotDeleteDocument"
	Private Const FileManager_Error_CouldNotEditDocument As String = "FileManager_Error_CouldNotEditDocument"
	Private Const FileManager_Error_CouldNotDownloadDocument As String = "FileManager_Error_CouldNotDownloadDocument"
	Private Const FileManager_Error_CouldNotCheckInDocument As String = "FileManager_Error_CouldNotCheckInDocument"
	Private Const FileManager_Msg_SelectFileToUpload As String = "FileManager_Msg_SelectFileToUpload"
	''' <summary>
	''' These three are not template placeholders. GetHeaderText looks them up directly as header
	''' cell texts.
	''' </summary>
	Private Const FileManager_InfoColumn As String = "FileManager_InfoColumn"
	Private Const FileManager_MenuColumn As String = "FileManager_MenuColumn"
	Private Const FileManager_TypeColumn As String = "FileManager_TypeColumn"
#End Region

	''' <summary>
	''' Hidden from the designer's property browser. Reading and writing still go straight to the
	''' base class.
	''' </summary>
	<ComponentModel.Browsable(False)>
	Public Overrides Property CssClass As String
		Get
			Return MyBase.CssClass
		End Get
		Set(value As String)
			MyBase.CssClass = value
		End Set
	End Property

	''' <summary>
	''' The name or id of a web. getParentContainer turns it into webId.
	''' </summary>
	Public Property Web As String


	''' <summary>
	''' The web-service root is read once for each control instance.
	''' </summary>
	Public Sub New()
		mWSRootPath = System.Configuration.ConfigurationManager.AppSettings(ConfigKey_WebServiceForDocumentManagerRootPath)
	End Sub

	Public Property Preview() As Boolean
		Get
			Return mPreview
		End Get
		Set(ByVal Value As Boolean)
			mPreview = Value
		End Set
	End Property

	Public Property Name() As String
		Get
			Return mName
		End Get
		Set(ByVal Value As String)
			mName = Value
		End Set
	End Property

	Public Property Sort() As String
		Get
			Return mSort
		End Get
		Set(ByVal value As String)
			mSort = value
		End Set
	End Property

	Public Property Filter() As String
		Get
			Return mFilter
		End Get
		Set(ByVal value As String)
			mFilter = value
		End Set
	End Property

	Public Property MaxRows() As Integer
		Get
			Return mMaxRows
		End Get
		Set(ByVal value As Integer)
			mMaxRows = value
		End Set
	End Property

	''' <summary>
	''' Setting this also refreshes mContainers from the new set, so the assigned value must not be
	''' Nothing.
	''' </summary>
	Public Property ObjectSet() As ObjectSet
		Get
			Return mObjectSet
		End Get
		Set(ByVal value As ObjectSet)
			mObjectSet = value
			mContainers = mObjectSet.Containers
		End Set
	End Property

	''' <summary>
	''' Starts at the default language. Init_Lang may override it from the query string, and the
	''' tree walks may later replace it with the parent page's language code.
	''' </summary>
	Private LanguageIDValue As Integer = UtilCommon.GetDefaultLanguage()
	Public Property LanguageID() As Integer
		Get
			Return LanguageIDValue
		End Get
		Set(ByVal Value As Integer)
			LanguageIDValue = Value
		End Set
	End Property

	Public Property Containers() As Containers
		Get
			Return mContainers
		End Get
		Set(ByVal value As Containers)
			mContainers = value
		End Set
	End Property


	''' <summary>
	''' Integer.Parse throws when "lang" is missing or not numeric, for example "?lang=en". The
	''' exception is swallowed and LanguageID keeps its current value, whereas "?lang=2" sets it to
	''' 2.
	''' </summary>
	Private Sub Init_Lang()
		' Get the site language of the public page
		Try
			Dim QueryStringParam As String = Context.Request.QueryString("lang")

			LanguageID = Integer.Parse(QueryStringParam)
		Catch
			' no lang, set default
		End Try

		' Labels are fixed to the language chosen at this point. A later change of LanguageID
		' during the tree walks does not reload them.
		CULabelling = New ExtendedLabelling(LanguageID, "documentmanager_labels")
	End Sub

	''' <summary>
	''' Init_Lang has to run before Render, because Render and GetHeaderText read CULabelling.
	''' </summary>
	Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
		Init_Lang()
		MyBase.OnPreRender(e)
	End Sub

	''' <summary>
	''' The dynamic replacements must be built before the translation check. Building them runs the
	''' tree walks that set mObjectSet when Name is given. LanguageID is passed in as an argument
	''' before those walks, so field captions and PageLanguageID use the language set in Init_Lang.
	''' </summary>
	Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
		Try
			'Create list of all placeholders and replacements for dynamic content
			Dim listReplacements As System.Collections.Generic.List(Of Replacement) = Me.createPlaceholdersForDynamicContent(LanguageID)
			'Add all the label placeholders too
			listReplacements.AddRange(Me.createPlaceholdersForLabels())

			' When the object set's parent is a container that has not been translated into the
			' current language, nothing is rendered. The replacements built above are then
			' discarded.
			Dim parentContainer As New Container(mObjectSet.ParentId)
			If parentContainer.ClassId = CUClass.Container And Not parentContainer.LanguageCheck(Me.LanguageID) Then
				writer.Write("")  ' dont render objects which arent translated
			Else

				' Get the html code which contains the placeholders
				_assembly = System.Reflection.Assembly.GetExecutingAssembly()
				' If no resource with this name exists, GetManifestResourceStream returns Nothing
				' and the StreamReader constructor throws. The catch below writes that error into
				' the page.
				_textStreamReader = New StreamReader(_assembly.GetManifestResourceStream("Renmenex.ContentUpdate.DocumentManager_html.htm"))

				Dim preRenderedOutput As String = Me.replacePlaceholders(_textStreamReader.ReadToEnd(), listReplacements)

				_textStreamReader.Close()

				writer.WriteLine(preRenderedOutput)
			End If

		Catch ex As Exception
			' Exceptions thrown on purpose in createPlaceholdersForDynamicContent, such as a
			' missing master entry, reach the page through this message.
			writer.WriteLine("An unexpected error happened: " + ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Applies the replacements in list order, each one to the output of the previous one. Dynamic
	''' values are replaced before labels, so a dynamic value that itself contains an affix-wrapped
	''' label name would be substituted by a later label pass. If the same name appears twice in the
	''' list, the first entry wins because its token is already gone.
	''' </summary>
	Private Function replacePlaceholders(ByVal textWithPlaceholders As String, ByVal placeholders As System.Collections.Generic.List(Of Replacement)) As String
		Dim returnValue As String = textWithPlaceholders
		For Each placeholderReplacement As Replacement In placeholders
			returnValue = ReplacePlaceholder(placeholderReplacement.PlaceholderToReplace, placeholderReplacement.ReplaceValue, returnValue)
		Next
		Return returnValue
	End Function

	Protected Function ReplacePlaceholder(ByVal placeholderValue As String, ByVal replaceValue As String, ByVal text As String) As String
		' Replaces every occurrence using an ordinal, case-sensitive match. Given "ObjectSetID"
		' and "42", "__{}_ObjectSetID__{}_" becomes "42" wherever it appears.
		Return text.Replace(PlaceholderAffix & placeholderValue & PlaceholderAffix, replaceValue)
	End Function

	''' <summary>
	''' Every label placeholder the template can contain must be listed here, or it stays in the
	''' output unreplaced. CancelButton and DeleteButton are plain label keys that have no constant.
	''' </summary>
	Private Function createPlaceholdersForLabels() As System.Collections.Generic.List(Of Replacement)
		Dim returnValue As New System.Collections.Generic.List(Of Replacement)()
		'Overview
		returnValue.Add(Me.createReplacementForLabel(FileManager_CheckInDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_ConfirmReplacing))
		returnValue.Add(Me.createReplacementForLabel(FileManager_DeleteDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_DocumentLockedInformation))

		returnValue.Add(Me.createReplacementForLabel(FileManager_DownloadForEditing))
		returnValue.Add(Me.createReplacementForLabel(FileManager_DownloadForViewing))
		returnValue.Add(Me.createReplacementForLabel(FileManager_EditDocumentInformation))
		returnValue.Add(Me.createReplacementForLabel(FileManager_ReplaceWithNewDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_SaveChanges))
		returnValue.Add(Me.createReplacementForLabel(FileManager_SureToDelete))
		returnValue.Add(Me.createReplacementForLabel(FileManager_UndoCheckOut))

		returnValue.Add(Me.createReplacementForLabel(FileManager_UploadDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_UploadMultipleDocuments))
		returnValue.Add(Me.createReplacementForLabel(FileManager_UploadSingleDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_UploadSuccessInformation))

		'Dynamic
		returnValue.Add(Me.createReplacementForLabel(FileManager_CheckOut_Notification))
		returnValue.Add(Me.createReplacementForLabel(FileManager_CheckOut_Editor))
		returnValue.Add(Me.createReplacementForLabel(FileManager_FileProperty_Date))
		returnValue.Add(Me.createReplacementForLabel(FileManager_FileProperty_Source))
		returnValue.Add(Me.createReplacementForLabel(FileManager_CheckOut_CheckOutAt))
		returnValue.Add(Me.createReplacementForLabel(FileManager_FileProperty_UnknownFileType))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Error_CouldNotUploadDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Notification_ReplaceExistingFile))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Error_CouldNotReplaceDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Error_CouldNotDeleteDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Error_CouldNotEditDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Error_CouldNotDownloadDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Error_CouldNotCheckInDocument))
		returnValue.Add(Me.createReplacementForLabel(FileManager_Msg_SelectFileToUpload))

		returnValue.Add(Me.createReplacementForLabel("CancelButton"))
		returnValue.Add(Me.createReplacementForLabel("DeleteButton"))

		Return returnValue
	End Function

	''' <summary>
	''' The text is looked up in CULabelling's language, which is the one Init_Lang chose.
	''' </summary>
	Private Function createReplacementForLabel(ByVal labelIdentifier As String) As Replacement
		Return New Replacement(labelIdentifier, CULabelling.getString(labelIdentifier))
	End Function

	''' <summary>
	''' Besides returning the replacements, this sets mFile, mObjectSet, mContainers, mMasterEntryID
	''' and the three field lists. It throws when the object set has no master entry, or when the
	''' master entry has no files.
	''' </summary>
	Private Function createPlaceholdersForDynamicContent(ByVal pageLanguageID As Integer) As System.Collections.Generic.List(Of Replacement)
		Dim returnValue As New System.Collections.Generic.List(Of Replacement)()

		' get parent container and set File object based on Name property
		getParentContainer()

		' get ObjectSet and Masterentry 
		getParentObjectSet()

		' Preview is only ever switched on here, never off.
		If mFile IsNot Nothing Then
			If mPreview Then
				mFile.Preview = True
			End If
		End If

		Dim masterEntry As Container = Nothing
		' Any failure in GetMaster is treated the same as having no master entry, which leads to
		' the exception below.
		Try
			masterEntry = Me.ObjectSet.GetMaster()
		Catch ex As Exception
			masterEntry = Nothing
		End Try

		If masterEntry Is Nothing Then
			Throw New Exception("Please add a MasterEntry to the ContainerSet.")
		End If

		Try
			Me.mMasterEntryID = masterEntry.Id
		Catch ex As Exception
			mMasterEntryID = Nothing
		End Try


		' Each field list falls back to an empty list when loading it fails. A misconfigured field
		' set therefore yields empty columns rather than an error.
		If masterEntry.Files IsNot Nothing AndAlso masterEntry.Files.Count > 0 Then

			Try
				listTableFields = Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay.GetTableFieldsByContainer(masterEntry, pageLanguageID)
			Catch ex As Exception
				listTableFields = New System.Collections.Generic.List(Of Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay)()
			End Try

			Try
				listDetailFields = Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay.GetDetailFieldsByContainer(masterEntry, pageLanguageID)
			Catch ex As Exception
				listDetailFields = New System.Collections.Generic.List(Of Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay)()
			End Try

			Try
				infoFields = Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay.GetInfoFieldByContainer(masterEntry, pageLanguageID)
			Catch ex As Exception
				infoFields = New System.Collections.Generic.List(Of Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay)()
			End Try
		Else
			Throw New Exception("Please add an object of type File to the MasterEntry on the ContainerSet.")
		End If

		' get parentPage, FileDirectoryDefaultPage & FileDefaultPart of ObjectSet
		Dim parentPage As Obj = UtilCommon.GetParentPageOfObj((Me.ObjectSet))
		' The object set must define FileDirectoryDefaultPage, FileDefaultPart and
		' AllowFileUpload. The values are trimmed, and AllowFileUpload is lower-cased, so "True"
		' reaches the template as "true".
		Dim defaultPage = Me.ObjectSet.Properties("FileDirectoryDefaultPage").Value.Trim
		Dim defaultPart = Me.ObjectSet.Properties("FileDefaultPart").Value.Trim()
		Dim allowFileUpload As String = Me.ObjectSet.Properties("AllowFileUpload").Value.ToLower
		' Joins six values with pipes in a fixed order: page id, default page, default part,
		' language, web id and object set id. For instance, 12, "docs", "main", 1, 3 and 40 give
		' "12|docs|main|1|3|40".
		Dim multiFileParams As String = String.Format("{0}|{1}|{2}|{3}|{4}|{5}", parentPage.Id, defaultPage, defaultPart, Me.ObjectSet.LanguageCode, Me.ObjectSet.WebId, Me.ObjectSet.Id)
		' The host name followed by the application path, with no scheme or port.
		Dim applicationRootPath As String = HttpContext.Current.Request.Url.Host + HttpContext.Current.Request.ApplicationPath()

		' Either setting may be absent, in which case its placeholder is removed from the output.
		Dim publicDownloadHandler As String = System.Configuration.ConfigurationManager.AppSettings(CUBusinessLogic.Constants.AppSettingKeys.DocumentManagement.PUBLISHED_FILE_DOWNLOAD_HANDLER)
		Dim callbackPage As String = System.Configuration.ConfigurationManager.AppSettings("ExtranetCallbackPage")

		'headerinfos
		returnValue.Add(New Replacement("ObjectSetID", Me.ObjectSet.Id & ""))
		returnValue.Add(New Replacement("MasterEntryID", Me.mMasterEntryID & ""))
		returnValue.Add(New Replacement("shownColumns", Me.GetShownColumns()))
		returnValue.Add(New Replacement("InfoFields", Me.GetInfoFields()))
		returnValue.Add(New Replacement("editableColumns", Me.GetEditableColumns(masterEntry)))
		returnValue.Add(New Replacement("reverseProxyHandler", "ReverseProxy.api"))
		returnValue.Add(New Replacement("WS", Me.mWSRootPath))
		returnValue.Add(New Replacement("multiFileParams", multiFileParams))
		returnValue.Add(New Replacement("headerText", Me.GetHeaderText(masterEntry)))
		returnValue.Add(New Replacement("allowFileUpload", allowFileUpload))
		returnValue.Add(New Replacement("applicationRootPath", applicationRootPath))
		returnValue.Add(New Replacement("PageLanguageID", CStr(pageLanguageID)))
		returnValue.Add(New Replacement("PublicGetFileHandler", publicDownloadHandler))
		returnValue.Add(New Replacement("ExtranetCallbackPage", callbackPage))
		Return returnValue
	End Function


	''' <summary>
	''' Does nothing when Name is empty. Otherwise it walks up from Parent and stops at the first
	''' CUContainer, the first CUControl, or the first RepeaterItem whose parent is a CUObjectSet.
	''' Any other control is skipped on the way up.
	''' </summary>
	Private Sub getParentContainer()
		webId = Renmenex.ContentUpdate.UtilCommon.GetObjIdByNameOrId(Me.Web)

		Dim currentControl As System.Web.UI.Control
		Dim parentControl As CUControl
		Dim parentFiles As New Files()
		Dim isPreview As Boolean = False
		Dim fileFromControl As Boolean = False
		currentControl = Parent

		If mName <> "" Then
			' File Object of the parent Container loading using Name property
			While Not currentControl Is Nothing
				If TypeOf currentControl Is CUContainer Then
					Dim parentCUContainer As CUContainer
					parentCUContainer = currentControl
					parentFiles = parentCUContainer.Container.Files
					isPreview = parentCUContainer.Container.Preview
					Exit While
				ElseIf TypeOf currentControl Is CUControl Then
					parentControl = currentControl
					If (parentControl.Container IsNot Nothing) Then
						parentFiles = parentControl.Container.Files
						isPreview = parentControl.CUPage.Preview
					Else
						isPreview = parentControl.CUPage.Preview
						' Only in this branch does the parent page's language replace LanguageID
						' for the file lookup below.
						Me.LanguageID = parentControl.CUPage.LanguageCode
						fileFromControl = True
					End If

					Exit While
				ElseIf TypeOf currentControl Is RepeaterItem Then
					Dim parentItem = CType(currentControl, RepeaterItem)
					If TypeOf parentItem.Parent Is CUObjectSet Then
						' Header and footer items take their files from the object set's master.
						' An item row maps its index to the container one higher, so ItemIndex 0
						' reads Containers(1).
						If parentItem.ItemType = ListItemType.Header Or parentItem.ItemType = ListItemType.Footer Then
							parentFiles = CType(parentItem.Parent, CUObjectSet).ObjectSet.GetMaster().Files
							Me.IsMasterContainer = True
						Else
							parentFiles = CType(parentItem.Parent, CUObjectSet).Containers(parentItem.ItemIndex + 1).Files
						End If
						Exit While
					End If
				End If
				currentControl = currentControl.Parent
			End While

			If parentFiles.Count > 0 Then
				' A numeric Name such as "3" uses the integer indexer, parentFiles(3). Any other
				' Name uses the name indexer.
				If IsNumeric(mName) Then
					mFile = parentFiles(CInt(mName))
				Else
					mFile = parentFiles(mName)
				End If
			End If

			' Falls back to loading the file directly when the parent had no files, or had no
			' match, or the match has an empty ObjName. A numeric Name loads by id; otherwise the
			' name is loaded, scoped to webId when that is positive.
			If mFile Is Nothing OrElse mFile.ObjName = "" Then

				Dim fileId As Integer = -1
				mFile = New File()

				If Integer.TryParse(mName, fileId) Then
					mFile.Load(fileId)
					mFile.Preview = isPreview
				Else
					If webId > 0 Then
						mFile.WebId = webId
					End If
					mFile.LoadByName(mName)
				End If

				' When the walk ended at a CUControl with no container, the loaded file takes its
				' preview flag and language from that control's page.
				If fileFromControl Then
					mFile.Preview = isPreview
					mFile.LanguageCode = Me.LanguageID
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Walks up the control tree the same way getParentContainer does, but this time for the object
	''' set. Header and footer repeater items get no special handling here, and a CUControl always
	''' sets LanguageID.
	''' </summary>
	Private Sub getParentObjectSet()
		Dim currentControl As System.Web.UI.Control
		Dim parentControl As CUControl
		Dim parentObjectSets As New ObjectSets()
		currentControl = Parent

		If mName <> "" Then
			Page.Trace.Write("objset 1")
			' ObjectSet Object based on the Name property
			While Not currentControl Is Nothing
				If TypeOf currentControl Is CUContainer Then
					Dim parentCUContainer As CUContainer
					parentCUContainer = currentControl
					parentObjectSets = parentCUContainer.Container.ObjectSets
					Exit While
				ElseIf TypeOf currentControl Is CUControl Then
					parentControl = currentControl
					Me.LanguageID = parentControl.CUPage.LanguageCode
					If (parentControl.Container IsNot Nothing) Then
						parentObjectSets = parentControl.Container.ObjectSets
					End If

					Exit While
				ElseIf TypeOf currentControl Is RepeaterItem Then
					Dim parentItem = CType(currentControl, RepeaterItem)
					If TypeOf parentItem.Parent Is CUObjectSet Then
						parentObjectSets = CType(parentItem.Parent, CUObjectSet).Containers(parentItem.ItemIndex + 1).ObjectSets
						Exit While
					End If
				End If
				currentControl = currentControl.Parent
			End While
			Page.Trace.Write("objset 2")

			' The set comes from the parent's collection only when Name is not numeric. A numeric
			' Name always loads a fresh set by id, even when the parent has sets.
			If parentObjectSets.Count > 0 Then
				If IsNumeric(mName) Then
					mObjectSet = New ObjectSet()
					mObjectSet.Load(CInt(mName))
				Else
					mObjectSet = parentObjectSets(mName)
				End If
				mObjectSet.Sort = mSort
				mObjectSet.Filter = mFilter
				mObjectSet.MaxRows = mMaxRows
				Page.Trace.Write("objset 2.5")
				mContainers = mObjectSet.Containers
				' An object set without containers sets the control's Visible to False.
				If mContainers.Count = 0 Then
					Visible = False
				End If

				Page.Trace.Write("objset 3")
			Else
				' No parent sets were found, so the set is loaded on its own. Only in this branch
				' is its language set from LanguageID.
				mObjectSet = New ObjectSet()
				If IsNumeric(mName) Then
					mObjectSet.Load(CInt(mName))
				Else
					If webId > 0 Then
						mObjectSet.WebId = webId
					End If
					mObjectSet.LoadByName(mName)
				End If
				mObjectSet.LanguageCode = LanguageID
				mObjectSet.Sort = mSort
				mObjectSet.Filter = mFilter
				mObjectSet.MaxRows = mMaxRows
				mContainers = mObjectSet.Containers
				Page.Trace.Write("objset 4")
			End If

			' Pushes the set's language and preview flag down to each container, so that later
			' reads of their content use those settings.
			If mContainers IsNot Nothing AndAlso mObjectSet IsNot Nothing Then
				For Each childContainer As Container In mContainers
					childContainer.LanguageCode = mObjectSet.LanguageCode
					childContainer.Preview = mObjectSet.Preview
				Next
			End If
		End If
	End Sub



	''' <summary>
	''' Produces a JavaScript array literal ending in a semicolon, for the template. The trailing
	''' comma is trimmed, so an empty list gives "[ ];". One field with caption "Titel" and name
	''' "Title" gives `[ { Description:"Titel",Name: "Title" } ];`.
	''' </summary>
	Private Function GetShownColumns() As String
		Dim returnValue As New StringBuilder("[")

		For Each listItem As Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay In listTableFields
			returnValue.Append(" { Description:""" + HttpUtility.JavaScriptStringEncode(listItem.TitleCaption) + """,Name: """ + HttpUtility.JavaScriptStringEncode(listItem.FieldName) + """ },")
		Next

		returnValue = New StringBuilder(returnValue.ToString.TrimEnd(","c) & " ];")
		Return returnValue.ToString()
	End Function

	''' <summary>
	''' Uses the same format as GetShownColumns but without the trailing semicolon, so an empty list
	''' gives "[ ]".
	''' </summary>
	Private Function GetInfoFields() As String
		Dim returnValue As New StringBuilder("[")

		For Each listItem As Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay In infoFields
			returnValue.Append(" { Description:""" + HttpUtility.JavaScriptStringEncode(listItem.TitleCaption) + """,Name: """ + HttpUtility.JavaScriptStringEncode(listItem.FieldName) + """ },")
		Next

		returnValue = New StringBuilder(returnValue.ToString.TrimEnd(","c) & " ]")
		Return returnValue.ToString()
	End Function

	''' <summary>
	''' Builds one entry per detail field. A file-property field shows its caption, a property field
	''' shows the first property value of the master entry's object of that name, and any other type
	''' stays empty. Rows is emitted as a quoted string, while Type is emitted as an unquoted
	''' number.
	''' </summary>
	Private Function GetEditableColumns(ByVal masterEntry As Container) As String
		Dim returnValue As New StringBuilder("[")

		For Each listItem As Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay In listDetailFields
			Dim FieldValue As Object = String.Empty

			If listItem.FieldType = CUBusinessLogic.DocumentManager_FieldToDisplay.FieldDataOrigin.CUFileProperty Then
				FieldValue = listItem.TitleCaption
			ElseIf listItem.FieldType = CUBusinessLogic.DocumentManager_FieldToDisplay.FieldDataOrigin.CUProperty Then
				Dim propObj As Obj = masterEntry.FindObj(listItem.FieldName)
				If propObj IsNot Nothing Then
					If propObj.Properties.Count > 0 Then
						FieldValue = propObj.Properties(1).Value
					End If
				End If
			End If

			returnValue.Append(" { Rows:""" & listItem.FieldRowsCount & """,Description:""" & HttpUtility.JavaScriptStringEncode(CStr(FieldValue)) & """,Name: """ & HttpUtility.JavaScriptStringEncode(listItem.FieldName) & """, Type: " & listItem.FieldType & " },")
		Next

		returnValue = New StringBuilder(returnValue.ToString.TrimEnd(","c) & " ];")
		Return returnValue.ToString()
	End Function

	''' <summary>
	''' Builds the header table row. A type column goes first unless one of the table fields is
	''' named Filetype (case ignored), in which case the type label appears at that field's
	''' position. The remaining columns follow the table field order. An info column is added only
	''' when info fields exist, and a menu column is always added last.
	''' </summary>
	Private Function GetHeaderText(ByVal masterEntry As Container) As String
		Dim returnValue As New StringBuilder("<tr class=""dheader"">" & vbTab & vbCrLf)

		Dim mimetypeDisplayed As Boolean = False

		For Each headerfield As Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay In listTableFields
			If headerfield.FieldName.Equals("Filetype", StringComparison.OrdinalIgnoreCase) Then
				mimetypeDisplayed = True
				Exit For
			End If
		Next
		If Not mimetypeDisplayed Then
			returnValue.Append(" <td class=""dcell""> " & CULabelling.getString(FileManager_TypeColumn) & " </td> " & vbCrLf)
		End If
		For Each listItem As Renmenex.ContentUpdate.CUBusinessLogic.DocumentManager_FieldToDisplay In listTableFields
			If listItem.FieldType = CUBusinessLogic.DocumentManager_FieldToDisplay.FieldDataOrigin.CUFileProperty Then
				If listItem.FieldName.Equals("Filetype", StringComparison.OrdinalIgnoreCase) Then
					returnValue.Append(" <td class=""dcell""> " & CULabelling.getString(FileManager_TypeColumn) & " </td> " & vbCrLf)
				Else
					returnValue.Append("   <td class=""dcell"">" + listItem.TitleCaption + " </td> " & vbCrLf)
				End If
			ElseIf listItem.FieldType = CUBusinessLogic.DocumentManager_FieldToDisplay.FieldDataOrigin.CUProperty Then
				Dim propObj As Obj = masterEntry.FindObj(listItem.FieldName)
				' Stays True unless a property value was written. A field whose object or property
				' is missing therefore still gets an empty cell, which keeps the column count
				' aligned.
				Dim emptyColCreated As Object = True

				If propObj IsNot Nothing Then
					If propObj.Properties.Count > 0 Then
						returnValue.Append("   <td class=""dcell"">" + propObj.Properties(1).Value + " </td> " & vbCrLf)
						emptyColCreated = False
					End If
				End If

				If CBool(emptyColCreated) Then
					returnValue.Append("   <td class=""dcell""> </td> " & vbCrLf)
				End If
			End If

		Next

		If infoFields.Count > 0 Then
			returnValue.Append(" <td class=""dcell"">" + CULabelling.getString(FileManager_InfoColumn) + "</td> " & vbCrLf)
		End If

		returnValue.Append(" <td class=""dcell"">" + CULabelling.getString(FileManager_MenuColumn) + "</td> " & vbCrLf)

		returnValue.Append(" </tr> " & vbCrLf)
		Return returnValue.ToString()
	End Function

End Class
