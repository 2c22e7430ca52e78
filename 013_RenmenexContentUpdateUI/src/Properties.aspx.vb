Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.collections.generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Edits the stored properties of one content object in a browser form, then does the follow-up
''' work that saving, copying or deleting that object needs. Page_Init loads the current user, and
''' Page_Load builds the shared Obj and the labelling for the UI language. Page_PreRender binds the
''' property list on the first request, where PropertyRepeater_ItemDataBound and ShowProps pick an
''' editor control for each property. SaveButton_Click writes the repeater rows back into
''' Obj.Properties by position; RenameFileName, UpdateCubImages and UpdateCubFiles then bring the
''' image and file registry records, their usage links and their storage kind (disk or database) in
''' line with the new values. DeleteOkButton_Click collects the image and file records of the object
''' and its children before deletion and recomputes their status afterwards, and every handler
''' relies on Page_Load having set Obj first.
''' </summary>
Public Class Properties
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh in Page_Load on every request and shared with the ObjectInfo1 control; every
    ''' handler below reads and writes properties through this one instance.
    ''' </summary>
    Public Obj As Obj
    ''' <summary>
    ''' UI language id held as text; it stays "0" when reading Identity.UILanguageId throws, and it
    ''' is copied into Obj.LanguageCode.
    ''' </summary>
    Private MaskLanguage As String
    ''' <summary>
    ''' Turns label keys into display text for MaskLanguage; it is created in Page_Load, so it can
    ''' be used only from Load onwards.
    ''' </summary>
    Private CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Current user, loaded in Page_Init; its ObjectStatus flag decides whether the page-status
    ''' dropdown is shown and whether its value is saved.
    ''' </summary>
    Private mUser As New User
    ''' <summary>
    ''' Contact id of the signed-in identity, taken in Page_Init just before mUser is loaded with
    ''' it.
    ''' </summary>
    Private userID As Integer = 0

#Region " Vom Web Form Designer generierter Code "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Hinweis: Die folgende Methode ist für den Web Form Designer erforderlich
        'Nehmen Sie keine Änderungen daran mit dem Code-Editor vor.
        InitializeComponent()
        ' The user is loaded here, before Load and PreRender, because both the PreRender display
        ' and the save handler read mUser.ObjectStatus.
        userID = Identity.ContactId
        mUser.Load(userID)
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Default kept when reading the UI language throws; the empty Catch lets the page go on
        ' with language "0".
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch

        End Try
        ' Labelling needs the language id, so it can only be created after the try block has
        ' settled MaskLanguage.
        CULabelling = New Labelling.Labelling(MaskLanguage)

        ' A new Obj is made on every request, and the same reference goes to ObjectInfo1, so that
        ' control and this page work on one instance; the language code is set on it afterwards.
        Me.Obj = New Obj
        Dim info As ObjectInfo = Page.FindControl("ObjectInfo1")
        info.Obj = Me.Obj
        Me.Obj.LanguageCode = MaskLanguage
        ' On any postback (save, copy, delete or cancel), the navigation frame in the top window
        ' is reloaded so that it shows the handler's changes.
        If IsPostBack Then litJavaScript.Text = "<script>top.NaviFrame.location.reload();</script>"
    End Sub


    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' The created, modified and last-user header is rebuilt on every request, postbacks
        ' included, so it shows the values after a save.
        ContainerInfo.Text = "Created: " & Me.Obj.Created & "  &nbsp;&nbsp; "
        ContainerInfo.Text &= "Modified: " & Me.Obj.Modified & "  &nbsp;&nbsp; "
        ContainerInfo.Text &= "LastUser: " & Me.Obj.LastUserName

        ' Binding happens only on the first request; on postback the repeater rows come from view
        ' state, and SaveButton_Click rebinds on its own after saving.
        If Not Page.IsPostBack Then

            ' Each bound item raises PropertyRepeater_ItemDataBound, which loads long text and
            ' calls ShowProps to choose the editor control.
            PropertyRepeater.DataSource = Me.Obj.Properties
            PropertyRepeater.DataBind()
            ' The name box is filled only on the first request; after a save SaveButton_Click
            ' writes the stored name back into it.
            ObjNameTextBox.Text = Me.Obj.ObjName

            ' The status dropdown appears only for users with ObjectStatus set and for objects of
            ' class id 3; SaveButton_Click uses the same condition before saving the status.
            If mUser.ObjectStatus AndAlso Me.Obj.ClassId.Equals(3) Then
                liPageStatus1.Visible = True
                ' Selects the item whose value equals the stored Status_Obj and relabels each item
                ' with the key "PageStatus" plus its value; for example, value 2 reads the label
                ' key "PageStatus2".
                For i = 0 To PageStatusDropDown1.Items.Count - 1
                    If PageStatusDropDown1.Items(i).Value = Me.Obj.Status_Obj Then PageStatusDropDown1.Items(i).Selected = True
                    PageStatusDropDown1.Items(i).Text = CULabelling.getString("PageStatus" & PageStatusDropDown1.Items(i).Value)
                Next
            End If

            Labelling()
            CodeGeneratorButton.Attributes.Add("onclick", "openCodeGenerator(" & Me.Obj.Id & ")")

            ' Any non-empty Mode except "3" sends the browser to page.aspx instead of showing this
            ' form, so the form renders only when Mode is absent or "3".
            If Request.QueryString("Mode") <> "" And Not Request.QueryString("Mode") = "3" Then
                Dim PageId As Integer = Me.Obj.Id
                ' Pages and mails redirect to themselves. Any other object goes to its nearest
                ' page ancestor, or to a mail ancestor when it has no page ancestor, and otherwise
                ' to its own id.
                If Me.Obj.ClassId <> CUClass.Page AndAlso Me.Obj.ClassId <> CUClass.Mail Then
                    Dim PageCollection As Objects = Me.Obj.GetParentObjects(CUClass.Page)
                    If PageCollection.Count > 0 Then
                        ' The collection is indexed from 1 here, as Webs(1) and the language loop
                        ' elsewhere in this class show, so index Count picks the last entry
                        ' returned by GetParentObjects.
                        PageId = PageCollection(PageCollection.Count).Id
                    Else
                        Dim SetCollection As Objects = Me.Obj.GetParentObjects(CUClass.Mail)
                        If SetCollection.Count > 0 Then
                            PageId = SetCollection(SetCollection.Count).Id
                        End If
                    End If

                End If
                ' Example: "/cu/properties.aspx?obj_id=42&Mode=1" with page ancestor 17 becomes
                ' "/cu/page.aspx?page_id=17&Mode=1". Both Replace calls are case-sensitive, so
                ' "Properties.aspx" or "OBJ_ID" in the URL would stay unchanged.
                Dim strUrl As String = Request.Url.PathAndQuery.Replace("obj_id=" & Me.Obj.Id, "page_id=" & PageId)
                strUrl = strUrl.Replace("properties.aspx", "page.aspx")

                ' Response.Redirect ends the response here, so the remaining first-load steps do
                ' not run in redirect mode.
                Response.Redirect(strUrl)
            End If
            If Request.QueryString("Reload") = "1" Then
                ' Rewrites the directory frame URL so the new object appears under its parent;
                ' with ParentId 5 and Id 42, the first "-5" becomes "-5-42". The JavaScript regex
                ' has no g flag, so only the first match changes.
                Me.Page.RegisterClientScriptBlock("ClientScript", "<script> parent.directory.document.location.href = parent.directory.document.location.href.replace(/-" & Me.Obj.ParentId & "/,'-" & Me.Obj.ParentId & "-" & Me.Obj.Id & "') </script>")
            End If
            ' An object id of 0 has no stored object behind it, so the delete button is switched
            ' off.
            If Me.Obj.Id = 0 Then
                RemoveObjectButton.Enabled = False
            End If

        End If
    End Sub


    ''' <summary>
    ''' Fills every fixed caption from CULabelling. It is called only on the first request, so on
    ''' postbacks the captions depend on the controls keeping their text in view state.
    ''' </summary>
    Private Sub Labelling()
        ObjNameLabel.InnerText = CULabelling.getString("ObjectNameLabel")

        AddObjectButton.Text = CULabelling.getString("AddObjectButton")
        RemoveObjectButton.Text = CULabelling.getString("DeleteObjectButton")
        CopyObjectButton.Text = CULabelling.getString("CopyObjectButton")
        AddToLibraryButton.Text = CULabelling.getString("AddToLibraryButton")
        SaveButton.Text = CULabelling.getString("SaveButton")
        ' RemoveObjectButton_Click later uses this text as a composite format string, with the
        ' object id, name and child count as its arguments.
        DeleteLiteral.Text = CULabelling.getString("DeleteObjectMessage")
        DeleteOkButton.Text = CULabelling.getString("DeleteButton")
        DeleteCancelButton.Text = CULabelling.getString("CancelButton")
        DeleteLegend.InnerText = CULabelling.getString("ConfirmDeleteLabel")
        PropertiesLegend.InnerText = CULabelling.getString("PropertiesLabel")

        ' CodeGeneratorButton is an HTML input, so its caption is set through Value rather than
        ' Text.
        Me.CodeGeneratorButton.Value = CULabelling.getString("CodeGeneratorButton")
    End Sub

    ''' <summary>
    ''' Sets up one repeater row for one property. It fills the textbox and label, then uses the
    ''' upper-cased property name to show either the textbox (sometimes with browse and edit
    ''' buttons) or a dropdown with fixed choices, selects the stored value, and locks the row when
    ''' the property blocks editing. SaveButton_Click reads a row through its textbox when that is
    ''' visible and through the dropdown otherwise, so the visibility set here decides which control
    ''' supplies the saved value.
    ''' </summary>
    Public Sub ShowProps(ByVal prop As CUProperty, ByVal item As RepeaterItem)
        ' All six controls must exist in every item template; a missing one makes the CType result
        ' Nothing, and the first member access on it then fails.
        Dim PropertyTextBox As TextBox = CType(item.FindControl("PropertyTextBox"), TextBox)
        Dim PropertyDropDown As DropDownList = CType(item.FindControl("PropertyDropDown"), DropDownList)
        Dim PropertyBrowseButton As HtmlControls.HtmlInputButton = CType(item.FindControl("BrowseButton"), HtmlControls.HtmlInputButton)
        Dim PropertyEditButton As HtmlControls.HtmlInputButton = CType(item.FindControl("EditButton"), HtmlControls.HtmlInputButton)
        Dim PropertyLiteral As Literal = CType(item.FindControl("PropertyLiteral"), Literal)
        Dim PropertyLabel As HtmlControls.HtmlContainerControl = CType(item.FindControl("PropertyLabel"), HtmlControls.HtmlContainerControl)
        Dim blockEditing As Boolean = prop.BlockEditing
        ' The textbox gets the value even for dropdown properties; only its Visible flag decides
        ' which control is read back on save.
        PropertyTextBox.Text = prop.Value
        PropertyLabel.InnerText = prop.Name
        PropertyLabel.Attributes.Add("for", prop.Name)

        ' Names are compared in upper case, so "FileStore" and "FILESTORE" reach the same Case;
        ' the "Xyz".ToUpper cases are simply upper-case constants written in mixed case.
        Select Case UCase(prop.Name)
            Case "FTPSERVER", "FTPSERVER2"
                ' The FTP link is rendered only when the caller's remote host equals this fixed
                ' address; it combines the URL-encoded FTPUser and FTPPassword values, this
                ' property's server and the Path property.
                If Request.ServerVariables("Remote_Host") = "203.0.113.10" Then
                    PropertyLiteral.Text = "<a target=""ftp"" href=""ftp://" & Server.UrlEncode(Me.Obj.Properties("FTPUser").Value) & ":" & Server.UrlEncode(Me.Obj.Properties("FTPPassword").Value) & "@" & prop.Value & "/" & Me.Obj.Properties("Path").Value & """ ><img border=0 src=img/link.gif /></a>"
                End If
                PropertyTextBox.Visible = True
            Case "FTPPASSWORD", "FTPPASSWORD2"
                PropertyTextBox.Visible = True
            ' Templates get a browse dialog and an editor; the editor button opens editor.aspx
            ' with this property's PropId.
            Case "TEMPLATE", "PLAINTEXTTEMPLATE"
                PropertyTextBox.Visible = True
                PropertyBrowseButton.Visible = True
                PropertyEditButton.Visible = True
            Case "TEMPLATEPATH", "FILETEMPLATEPATH"
                PropertyTextBox.Visible = True
                ' Web objects get no browse button for template paths; for the fixed remote host,
                ' the value is mapped to a server path and its drive letter swapped before the
                ' link is emitted.
                If Me.Obj.ClassId <> CUClass.Web Then PropertyBrowseButton.Visible = True
                If Request.ServerVariables("Remote_Host") = "203.0.113.10" And Not prop.Value = "" Then PropertyLiteral.Text = "<a  target=files href=""" & Replace(Server.MapPath(prop.Value), "E:", "I:") & """ ><img border=0 src=img/link.gif /></a>"
            Case "OUTPUTSWFPATH"
                PropertyTextBox.Visible = True
                PropertyBrowseButton.Visible = True
            Case "LAYOUT"
                PropertyTextBox.Visible = True
                PropertyBrowseButton.Visible = True
            Case "ORDER"
                ' Stored "DESC" means newest first and an empty value means newest last, so a
                ' property with no value selects "NewEntriesLastLabel".
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("NewEntriesFirstLabel"), "DESC"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("NewEntriesLastLabel"), ""))
                PropertyDropDown.Visible = True
            Case "ALLOWIMPORTEXPORT"
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("NoImportExportButton"), ""))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ImportLabel"), "import"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ExportLabel"), "export"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ImportExportLabel"), "both"))
                PropertyDropDown.Visible = True
            ' Both load flags store the text "true" or "false" rather than "1" or "0".
            Case "LOAD BUTTON"
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("NotActiveLabel"), "false"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ActiveLabel"), "true"))
                PropertyDropDown.Visible = True
            Case "AUTOMATICALLY LOAD"
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("NotActiveLabel"), "false"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ActiveLabel"), "true"))
                PropertyDropDown.Visible = True
            ' The WYSIWYG property is shown with the caption "Field type"; its stored code "2"
            ' (CheckBox) is what SaveButton_Click checks before turning an empty text into "-1".
            Case "WYSIWYG"
                PropertyLabel.InnerText = "Field type"
                PropertyDropDown.Items.Add(New ListItem("WYSIWYG", "1"))
                PropertyDropDown.Items.Add(New ListItem("WYSIWYG-TextField", "4"))
                PropertyDropDown.Items.Add(New ListItem("WYSIWYG-10", "5"))
                PropertyDropDown.Items.Add(New ListItem("WYSIWYG-10-TextField", "6"))
                ' The plain text field is stored as an empty value, so an unset WYSIWYG property
                ' shows as a text field.
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("TextfieldLabel"), ""))
                PropertyDropDown.Items.Add(New ListItem("CheckBox", "2"))
                PropertyDropDown.Items.Add(New ListItem("DropDown", "3"))
                PropertyDropDown.Visible = True
            Case "FORMAT"
                PropertyDropDown.Items.Add(New ListItem("JPEG", ""))
                PropertyDropDown.Items.Add(New ListItem("GIF", "GIF"))
                PropertyDropDown.Items.Add(New ListItem("PNG", "PNG"))
                PropertyDropDown.Visible = True
            Case "UPLOADONLY"
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ScaleImageLabel"), ""))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ScaleImageNoLabel"), "1"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("AlternativeImageNoScaleLabel"), "2"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("KeepFilenameLabel"), "3"))
                PropertyDropDown.Visible = True
            Case "NEWSCOPYMODE"
                PropertyDropDown.Items.Add(New ListItem("", ""))
                PropertyDropDown.Items.Add(New ListItem("Copy", "copy"))
                PropertyDropDown.Items.Add(New ListItem("Move", "move"))
                PropertyDropDown.Visible = True
            Case "CSS"
                PropertyTextBox.Visible = True
                PropertyBrowseButton.Visible = True
            ' These flags use an empty value for false and "1" for true. Other yes/no properties
            ' below use "0" and "1", or "" and "hidden", so the stored encoding differs from
            ' property to property.
            Case "BROWSABLE", "DELETABLE", "XMLREFERENCE", "XMLMANDATORY", "WYSIWYGPARSED"
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("FalseLabel"), ""))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("TrueLabel"), "1"))
                PropertyDropDown.Visible = True
            Case "CATEGORIES"
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("FalseLabel"), ""))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("TrueLabel"), "1"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("TrueAddLabel"), "2"))
                PropertyDropDown.Visible = True
            Case "VISIBLE"
                PropertyDropDown.Items.Add(New ListItem("True", ""))
                PropertyDropDown.Items.Add(New ListItem("False", "hidden"))
                PropertyDropDown.Visible = True
            Case "PARTMANAGEABLE"
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Items.Add(New ListItem("False", ""))
                PropertyDropDown.Visible = True
            Case "VISIBLEOVERVIEW"
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Visible = True
            Case "DISABLED"
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Visible = True
            Case "FLASHVIEWER"
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            ' An empty value means FTP, so a transfer protocol that was never set shows as FTP.
            Case "TRANSFERPROTOCOL"
                PropertyDropDown.Items.Add(New ListItem("FTP", ""))
                PropertyDropDown.Items.Add(New ListItem("SMB", "SMB"))
                PropertyDropDown.Items.Add(New ListItem("WebService", "WS"))
                PropertyDropDown.Visible = True
            Case "CONTAINERTYPE"
                PropertyDropDown.Items.Add(New ListItem("Standard", ""))
                PropertyDropDown.Items.Add(New ListItem("Placeholder", "1"))
                ' The two blog container types are offered only when the parent object is a blog
                ' page, so Obj.Parent must be available for any container-type property.
                If Me.Obj.Parent.ClassId = CUClass.BlogPage Then
                    PropertyDropDown.Items.Add(New ListItem("Blog Content Container", "2"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Property Container", "3"))
                End If
                PropertyDropDown.Visible = True

            Case "DATEFORMAT"
                PropertyDropDown.Items.Add(New ListItem("CH-Short", "1"))
                PropertyDropDown.Items.Add(New ListItem("CH-Long", "2"))
                PropertyDropDown.Items.Add(New ListItem("US-Short", "3"))
                PropertyDropDown.Items.Add(New ListItem("US-Long", "4"))
                PropertyDropDown.Items.Add(New ListItem("Based on browser setting", "5"))
                PropertyDropDown.Visible = True
            ' DateFieldType "2" (Time) is read again by SaveButton_Click, which then stores the
            ' text through Utility.ToHourMinute instead of ToYearMonDayDate.
            Case "DATEFIELDTYPE"
                PropertyDropDown.Items.Add(New ListItem("Date", "1"))
                PropertyDropDown.Items.Add(New ListItem("Time", "2"))
                PropertyDropDown.Items.Add(New ListItem("Date/Time", "3"))
                PropertyDropDown.Visible = True
            Case "VALUE"
                PropertyTextBox.Visible = True
                ' Values of 500 characters or more cannot be edited here: the box shows the word
                ' "LongText" and is disabled, and SaveButton_Click skips that exact word so the
                ' stored value is kept.
                If prop.Value.Length > 499 Then
                    PropertyTextBox.Text = "LongText"
                    PropertyTextBox.Enabled = False
                Else
                    ' Short values of Field objects get a four-row multiline box.
                    If Me.Obj.ClassId = CUClass.Field Then
                        PropertyTextBox.TextMode = TextBoxMode.MultiLine
                        PropertyTextBox.Rows = 4
                    End If
                End If
            Case "INDIVIDUALCONTENT"
                PropertyDropDown.Items.Add(New ListItem("", "0"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContactLabel"), "1"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ConditionLabel"), "2"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContactLabel") & " & " & CULabelling.getString("ConditionLabel"), "3"))

                PropertyDropDown.Visible = True
            ' Description and legend are converted back from HTML entities for editing, the
            ' reverse of the entity conversion SaveButton_Click applies to them.
            Case "Description".ToUpper
                PropertyTextBox.Visible = True
                PropertyTextBox.Text = UtilCommon.RevertToSpecialCharacter(PropertyTextBox.Text)

            Case "legend".ToUpper
                PropertyTextBox.Visible = True
                PropertyTextBox.Text = UtilCommon.RevertToSpecialCharacter(PropertyTextBox.Text)

            Case "CALENDAR"
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "FileLinkSet".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "HTMLTextPossible".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            ' The store choices save "" for Default, "0" for the file system and "1" for the
            ' database.
            Case "FileStore".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Default", ""))
                PropertyDropDown.Items.Add(New ListItem("FileSystem", "0"))
                PropertyDropDown.Items.Add(New ListItem("Database", "1"))
                PropertyDropDown.Visible = True

            Case "PDFOutputStore".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Default", ""))
                PropertyDropDown.Items.Add(New ListItem("FileSystem", "0"))
                PropertyDropDown.Items.Add(New ListItem("Database", "1"))
                PropertyDropDown.Visible = True
            Case "PageAsFileDirectory".ToUpper
                PropertyDropDown.Items.Add(New ListItem("No directory", "0"))
                PropertyDropDown.Items.Add(New ListItem("Only directory page", "1"))
                PropertyDropDown.Items.Add(New ListItem("Directory page and physical", "2"))
                PropertyDropDown.Visible = True
            Case "FilePathFlexible".ToUpper
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Visible = True
            Case "FileTemplatePathFlexible".ToUpper
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Visible = True
            Case "PathSetting".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Fix", "0"))
                PropertyDropDown.Items.Add(New ListItem("Set by directory page", "1"))
                PropertyDropDown.Visible = True
            Case "TemplatepathSetting".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Fix", "0"))
                PropertyDropDown.Items.Add(New ListItem("Set by directory page", "1"))
                PropertyDropDown.Visible = True
            Case "AllowFileUpload".ToUpper
                PropertyDropDown.Items.Add(New ListItem("No FileUpload", "0"))
                PropertyDropDown.Items.Add(New ListItem("Multi File Upload", "1"))
                PropertyDropDown.Items.Add(New ListItem("Multi File & Directory Upload", "2"))
                PropertyDropDown.Visible = True
            Case "FileDeleteCompletely".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "PageDeleteType".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Page delete", "0"))
                PropertyDropDown.Items.Add(New ListItem("Page Inactive", "1"))
                PropertyDropDown.Visible = True
            Case "PageDirectorySearchModifyActive".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "EnablePartProperty".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "ContainerSetSelectionSearch".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "CUListMasterCategory".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "ContainerSetListSearch".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "BlockCategoryInheritance".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            Case "SortOrder".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Ascending", "0"))
                PropertyDropDown.Items.Add(New ListItem("Descending ", "1"))
                PropertyDropDown.Visible = True
            Case "VotingSortField".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Contact Id", "1"))
                PropertyDropDown.Items.Add(New ListItem("First name ", "2"))
                PropertyDropDown.Items.Add(New ListItem("Last name", "3"))
                PropertyDropDown.Items.Add(New ListItem("Email ", "4"))
                PropertyDropDown.Items.Add(New ListItem("Vote", "5"))
                PropertyDropDown.Items.Add(New ListItem("Last update", "6"))
                PropertyDropDown.Visible = True

            ' Encryption codes are 0, 1, 2, 3 and 6; any other stored value matches no item and is
            ' not selected.
            Case "FTPEncryptionMode".ToUpper, "FTPEncryptionMode2".ToUpper
                PropertyDropDown.Items.Add(New ListItem("FTP", "0"))
                PropertyDropDown.Items.Add(New ListItem("FTPS Explicit", "1"))
                PropertyDropDown.Items.Add(New ListItem("FTPS Implicit", "2"))
                PropertyDropDown.Items.Add(New ListItem("SFTP", "3"))
                PropertyDropDown.Items.Add(New ListItem("SCP", "6"))
                PropertyDropDown.Visible = True

            ' Blog content codes depend on the object class: 1 to 7 for Field, 20 for DateField
            ' and 30 to 32 for Image; any other class gets only the empty choice.
            Case "BlogContentType".ToUpper
                PropertyDropDown.Items.Add(New ListItem("", ""))
                If Me.Obj.ClassId = CUClass.Field Then
                    PropertyDropDown.Items.Add(New ListItem("Blog Title", "1"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Introduction", "2"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Content Text", "3"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Guest Author Surname", "4"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Guest Author Firstname", "5"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Guest Author Function", "6"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Guest Author Description", "7"))
                ElseIf Me.Obj.ClassId = CUClass.DateField Then
                    PropertyDropDown.Items.Add(New ListItem("Blog Content Date", "20"))
                ElseIf Me.Obj.ClassId = CUClass.Image Then
                    PropertyDropDown.Items.Add(New ListItem("Blog Content Image", "30"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Guest Author Image Small", "31"))
                    PropertyDropDown.Items.Add(New ListItem("Blog Guest Author Image Big", "32"))
                End If
                PropertyDropDown.Visible = True
            Case "DisplayOutputLanguages".ToUpper
                PropertyDropDown.Items.Add(New ListItem("Use CUSetting", ""))
                PropertyDropDown.Items.Add(New ListItem("False", "false"))
                PropertyDropDown.Items.Add(New ListItem("True", "true"))
                PropertyDropDown.Visible = True
            Case "BlogURLName".ToUpper
                ' These items have text only, so the stored value equals the visible text, for
                ' example "Overview".
                PropertyDropDown.Items.Add(New ListItem(""))
                PropertyDropDown.Items.Add(New ListItem("DetailPage"))
                PropertyDropDown.Items.Add(New ListItem("Overview"))
                PropertyDropDown.Items.Add(New ListItem("Complete"))
                PropertyDropDown.Visible = True
            Case "ContentPropertyFromParent".ToUpper
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Items.Add(New ListItem("False", ""))
                PropertyDropDown.Visible = True
            ' Stores an internal field name such as "Date_Content" while showing a localised
            ' caption.
            Case "ContentFieldName".ToUpper
                PropertyDropDown.Items.Add(New ListItem("", ""))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentDateContent"), "Date_Content"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentDateAppointmentFrom"), "Date_AppointmentFrom"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentDateAppointmentTo"), "Date_AppointmentTo"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentTitle"), "Title"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentType"), "Type"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentAuthor"), "Author"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentOrigin"), "Origin"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentProject"), "Project"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentDossier"), "Dossier"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentTheme"), "Theme"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentTag"), "Tag"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentMeetingPlace"), "MeetingPlace"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentLink"), "Link"))
                PropertyDropDown.Items.Add(New ListItem(CULabelling.getString("ContentIntroduction"), "Introduction"))
                PropertyDropDown.Visible = True
            Case "AutoClearListOnExport".ToUpper
                PropertyDropDown.Items.Add(New ListItem("False", "0"))
                PropertyDropDown.Items.Add(New ListItem("True", "1"))
                PropertyDropDown.Visible = True
            ' Any property name not listed falls back to a plain textbox.
            Case Else
                PropertyTextBox.Visible = True
        End Select



        ' The stored value is selected when the dropdown contains it; for textbox-only properties
        ' the dropdown is empty and nothing is selected.
        If Not PropertyDropDown.Items.FindByValue(prop.Value) Is Nothing Then
            PropertyDropDown.Items.FindByValue(prop.Value).Selected = True
        ElseIf PropertyDropDown.Visible Then
            If prop.Name.Equals("DISABLED", StringComparison.OrdinalIgnoreCase) Then
                PropertyDropDown.Items.FindByValue("0").Selected = True
            End If
        End If

        ' Blocked properties stay visible but read-only or disabled, and lose their browse and
        ' edit buttons.
        If blockEditing Then
            PropertyTextBox.ReadOnly = True
            PropertyDropDown.Enabled = False
            PropertyBrowseButton.Visible = False
            PropertyEditButton.Visible = False
        Else
            ' The browse script receives this row's textbox client id (the item ClientID plus
            ' "_PropertyTextBox"), the object id and the property name.
            PropertyBrowseButton.Attributes.Add("onclick", "BrowseWindow('" & item.ClientID & "_PropertyTextBox','" & Me.Obj.Id & "','" & prop.Name & "')")
            PropertyBrowseButton.Value = CULabelling.getString("BrowseButton")
            ' The editor opens in a new window with the object, property, language and web ids in
            ' its query string.
            PropertyEditButton.Attributes.Add("onclick", "window.open('editor.aspx?ObjID=" & Me.Obj.Id & "&PropID=" & prop.PropId & "&LangID=" & Me.Obj.LanguageCode & "&WebID=" & Me.Obj.WebId & "')")
            PropertyEditButton.Value = CULabelling.getString("EditButton")
        End If
    End Sub


    ''' <summary>
    ''' Counts the child objects that GetChildObjects returns for the argument 99; the declared
    ''' return type is implicit Object, and the count fills the delete confirmation text.
    ''' </summary>
    Public Function getNrOfChildren(ByVal obj As Obj)
        Dim mColl As Objects = obj.GetChildObjects(99)
        Return mColl.Count
    End Function


#Region "Button Events"

    ''' <summary>
    ''' Writes the posted form back into Obj, then updates everything that depends on file names,
    ''' paths and storage. The old file name, template path and file store are captured first
    ''' because the loop below overwrites those property values, and the later registry updates need
    ''' both the old and the new values.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Dim Control As Control
        Dim val As String
        Dim oldTemplatePath As String = String.Empty
        Dim oldFileName As String = String.Empty
        Dim oldFileStore As FileStoreStatus

        ' Holds page objects below a non-page Image or File; their published copies are marked for
        ' deletion with the new path and name after the loop.
        Dim listPntList As New List(Of PhysicalFileDto)()

        Dim parentPath As String = String.Empty

        ' Only images, files and pages have file properties to track; for other classes the old
        ' values stay empty.
        If Me.Obj.ClassId = CUClass.Image OrElse Me.Obj.ClassId = CUClass.File OrElse Me.Obj.ClassId = CUClass.Page Then
            oldFileName = Me.Obj.Properties("Filename").Value
            oldTemplatePath = Me.Obj.Properties("templatePath").Value
            oldFileStore = Me.Obj.FileStore

            parentPath = Me.Obj.Properties("Path").Value

            If Not Me.Obj.ClassId = CUClass.Page Then
                ' Collects the child pages of an image or file. An image with no child pages is
                ' put into the list itself, while a file with none leaves the list empty and later
                ' falls back to the id-based call.
                Dim pageColl As Objects = Me.Obj.GetChildObjects(0, False, CUClass.Page)
                If pageColl IsNot Nothing AndAlso pageColl.Count > 0 Then
                    Dim pntPageObj As Obj = Nothing
                    Dim mPageObject As PhysicalFileDto = Nothing
                    For Each pntPageObj In pageColl
                        mPageObject = New PhysicalFileDto(pntPageObj)
                        listPntList.Add(mPageObject)
                    Next
                End If
                If (pageColl Is Nothing OrElse pageColl.Count = 0) AndAlso Me.Obj.ClassId = CUClass.Image Then
                    Dim mPageObject = New PhysicalFileDto(Me.Obj)
                    listPntList.Add(mPageObject)
                End If
            End If

        End If

        ' Header, footer and separator rows are skipped. Data row i maps to Obj.Properties(i + 1),
        ' so the repeater order must match the property collection bound in PreRender.
        For Each Item As RepeaterItem In PropertyRepeater.Items
            If Item.ItemType = ListItemType.AlternatingItem Or Item.ItemType = ListItemType.Item Then

                Control = Item.FindControl("PropertyTextBox")
                ' Each branch below calls CheckCreateProperty before assigning Value, because that
                ' method compares the new value with the one still stored on the property.
                If Not Control Is Nothing Then
                    ' A visible textbox supplies the value; otherwise the row was rendered as a
                    ' dropdown and is read from PropertyDropDown.
                    If CType(Control, TextBox).Visible Then
                        val = CType(Control, TextBox).Text
                        ' "LongText" is the marker ShowProps puts in place of values of 500
                        ' characters or more; skipping it leaves those values untouched.
                        If val <> "LongText" Then
                            ' An empty Text property on an object whose wysiwyg property is "2" is
                            ' stored as "-1" rather than empty.
                            If val = "" And Me.Obj.Properties("wysiwyg").Value = "2" And Me.Obj.Properties(Item.ItemIndex + 1).PropId = ObjectProperty.PropertyId.Text Then
                                CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), "-1")
                                Me.Obj.Properties(Item.ItemIndex + 1).Value = "-1"
                            Else
                                ' Date fields are normalised: with DateFieldType "2" the text
                                ' becomes hour and minute through Utility.ToHourMinute and blank
                                ' input clears it; any other type converts through
                                ' Utility.ToYearMonDayDate.
                                If Me.Obj.ClassId = CUClass.DateField AndAlso Me.Obj.Properties(Item.ItemIndex + 1).PropId = ObjectProperty.PropertyId.Text Then
                                    If Me.Obj.Properties("DateFieldType").Value.Equals("2") Then
                                        If val.Trim().Length = 0 Then
                                            CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), "")
                                            Me.Obj.Properties(Item.ItemIndex + 1).Value = ""
                                        Else
                                            CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), Utility.ToHourMinute(val))
                                            Me.Obj.Properties(Item.ItemIndex + 1).Value = Utility.ToHourMinute(val)
                                        End If
                                    Else
                                        CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), Utility.ToYearMonDayDate(val))
                                        Me.Obj.Properties(Item.ItemIndex + 1).Value = Utility.ToYearMonDayDate(val)
                                    End If
                                ElseIf (Me.Obj.ClassId = CUClass.File AndAlso Me.Obj.Properties(Item.ItemIndex + 1).PropId = ObjectProperty.PropertyId.Description) _
                                    Or (Me.Obj.ClassId = CUClass.Image AndAlso Me.Obj.Properties(Item.ItemIndex + 1).PropId = ObjectProperty.PropertyId.Description) _
                                    Or (Me.Obj.ClassId = ObjectClasses.Folder AndAlso Me.Obj.Properties(Item.ItemIndex + 1).PropId = ObjectProperty.PropertyId.Legend) Then
                                    ' Descriptions of files and images, and legends of folders,
                                    ' are stored with special characters turned into HTML entities
                                    ' and umlauts replaced; ShowProps reverts the entities for
                                    ' display.
                                    Dim valEscapePlainText As String = Utility.EditorReplaceUmlaut(UtilCommon.ConvertSpecialCharacterToHtmlEntites(val, False), False)
                                    CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), valEscapePlainText)
                                    Me.Obj.Properties(Item.ItemIndex + 1).Value = valEscapePlainText
                                ElseIf Me.Obj.Properties(Item.ItemIndex + 1).PropId = ObjectProperty.PropertyId.Text Then
                                    ' With HTMLTextPossible "1" the markup is kept. Apostrophes
                                    ' are swapped for a marker text around
                                    ' Utility.EditorReplaceUmlaut and restored afterwards; for
                                    ' example, "it's" becomes "itaa-ReverT-thIs-vAluE-ZZs" during
                                    ' the call and "it's" again after it.
                                    If Me.Obj.Properties("HTMLTextPossible").Value.Equals("1") Then
                                        Dim strTextValue As String = "aa-ReverT-thIs-vAluE-ZZ"
                                        Dim newText = val
                                        newText = newText.Replace("'", strTextValue)
                                        newText = Utility.EditorReplaceUmlaut(newText)
                                        newText = newText.Replace(strTextValue, "'")
                                        CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), newText)
                                        Me.Obj.Properties(Item.ItemIndex + 1).Value = newText
                                    Else
                                        ' Text without HTML gets the same entity and umlaut
                                        ' treatment as descriptions.
                                        Dim valEscapePlainText As String = Utility.EditorReplaceUmlaut(UtilCommon.ConvertSpecialCharacterToHtmlEntites(val, False), False)
                                        CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), valEscapePlainText)
                                        Me.Obj.Properties(Item.ItemIndex + 1).Value = valEscapePlainText
                                    End If
                                Else
                                    CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), val)
                                    Me.Obj.Properties(Item.ItemIndex + 1).Value = val
                                End If
                            End If
                        End If
                    Else
                        ' A hidden textbox means the row was a dropdown, and its SelectedValue is
                        ' stored; for example, "" is stored when a Browsable-style flag is set to
                        ' its "False" item.
                        Control = Item.FindControl("PropertyDropDown")
                        Dim val2 As String = CType(Control, DropDownList).SelectedValue
                        ' The previous value is read before the assignment so that a change of the
                        ' disabled flag can be detected below.
                        Dim formerValue As String = Me.Obj.Properties(Item.ItemIndex + 1).Value
                        CheckCreateProperty(Me.Obj.Properties(Item.ItemIndex + 1), val2)
                        Me.Obj.Properties(Item.ItemIndex + 1).Value = val2
                        ' PageDeleteType "0" means "Page delete"; any other value is passed as
                        ' True to UtilDirectory.SetPageDeleteType.
                        If Me.Obj.ClassId = CUClass.Page AndAlso Me.Obj.Properties(Item.ItemIndex + 1).Name.Equals("PageDeleteType") Then
                            UtilDirectory.SetPageDeleteType(Me.Obj.Id, Not val2 = "0")
                        End If
                        ' For container objects this runs for every dropdown-backed property,
                        ' passing that row's selected value to the allocation stored procedure.
                        If Me.Obj.ClassId = CUClass.Container Then
                            UpdateEntryIndividualContentSelection(Me.Obj.Id, val2)
                        End If
                        ' Only an actual change of the disabled flag updates the image or file
                        ' status; the lang query value parsed here stays 0 when it is absent or
                        ' not numeric.
                        If (Me.Obj.Properties(Item.ItemIndex + 1).Name.Equals("disabled", StringComparison.OrdinalIgnoreCase)) AndAlso val2 <> formerValue Then
                            Dim lang As Integer = 0
                            If Not Request.QueryString("lang") Is Nothing Then
                                Integer.TryParse(Request.QueryString("lang"), lang)
                            End If
                            ' Strips one leading and one trailing slash, each only while the path
                            ' is longer than one character; for example, "/media/pics/" becomes
                            ' "media/pics", while "/" stays "/".
                            Dim pagePath = Me.Obj.Properties("Path").Value
                            If (pagePath.Length > 1) Then
                                If (pagePath(0) = "/"c) Then
                                    pagePath = pagePath.Substring(1)
                                End If
                            End If
                            If (pagePath.Length > 1) Then
                                If (pagePath(pagePath.Length - 1) = "/"c) Then
                                    pagePath = pagePath.Substring(0, pagePath.Length - 1)
                                End If
                            End If
                            Dim fileName = Me.Obj.Properties("Filename").Value
                            If Me.Obj.ClassId = CUClass.Image Then
                                Me.Obj.UpdateImageStatus(pagePath.Trim(), fileName.Trim(), val2)
                            ElseIf Me.Obj.ClassId = CUClass.File Then
                                Me.Obj.UpdateFileStatus(pagePath.Trim(), fileName.Trim(), val2, Me.Obj.FileStore)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Runs after the loop so that it sees the saved Filename. It returns the original name
        ' when a file with non-ASCII characters was renamed and an empty string otherwise; that
        ' result tells UpdateCubImages and UpdateCubFiles whether a rename happened.
        Dim newFileName As String = RenameFileName()
        If Me.Obj.ClassId = CUClass.Image Then
            UpdateCubImages(oldFileName, oldTemplatePath, newFileName)
        ElseIf Me.Obj.ClassId = CUClass.File Then
            UpdateCubFiles(oldFileName, oldTemplatePath, newFileName, oldFileStore)
            ' After a file change, the file is reloaded by id in the current language and handed
            ' to the PDF browser publish list and to the PDF conversion request.
            Dim fileObject As New File()
            fileObject.Load(Me.Obj.Id)
            fileObject.LanguageCode = Me.Obj.LanguageCode
            ContentPropertiesUtility.UpdatePublishDocumentUsePdfBrowser(fileObject)
            UtilFile.SendPDFConvertRequest(fileObject)
        End If

        ' Published copies under the old name and path are marked for deletion. Pages use their
        ' own id; images and files use the collected child pages when there are any.
        If Me.Obj.ClassId = CUClass.Image OrElse Me.Obj.ClassId = CUClass.File OrElse Me.Obj.ClassId = CUClass.Page Then

            Dim fileName As String = Me.Obj.Properties("Filename").Value
            Dim strPath As String = Me.Obj.Properties("Path").Value

            If Me.Obj.ClassId = CUClass.Page Then
                UtilCommon.ChangePublishedPagesToDeleteStatus(Me.Obj.Id, Me.Obj.ClassId, oldFileName, parentPath, fileName, strPath)

                ' A page whose file name changed, compared case-insensitively after trimming, also
                ' gets its publish list file path saved.
                If Not oldFileName.Equals(fileName.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    ContentPropertiesUtility.SavePublishListPageFilePath(0, Me.Obj.Id, Me.Obj.LanguageCode, 0)
                End If
            Else
                If (listPntList IsNot Nothing AndAlso listPntList.Count > 0) Then
                    UtilCommon.ChangePublishedPagesToDeleteStatus(listPntList, fileName, strPath, Me.Obj.LanguageCode)
                Else
                    UtilCommon.ChangePublishedPagesToDeleteStatus(Me.Obj.Id, Me.Obj.ClassId, oldFileName, parentPath, fileName, strPath)
                End If
            End If

        End If

        ' Name and status are stored after the property loop; the status uses the same condition
        ' as the dropdown display in PreRender.
        Me.Obj.ObjName = ObjNameTextBox.Text
        If mUser.ObjectStatus AndAlso Me.Obj.ClassId.Equals(3) Then Me.Obj.Status_Obj = PageStatusDropDown1.SelectedValue

        ObjNameTextBox.Text = Me.Obj.ObjName
        ' Rebinding shows the saved values at once, because PreRender binds only on requests that
        ' are not postbacks.
        PropertyRepeater.DataSource = Me.Obj.Properties
        PropertyRepeater.DataBind()
        If Me.Obj.ClassId = CUClass.Field Then
            ' Saving a field refreshes the name of its parent page through that parent's fields.
            UtilCommon.UpdateParentPagename(Nothing, Me.Obj.Parent.Fields)
        End If

        ' Pages on a web that allows URL rewriting get their rewrite entry rebuilt from the new
        ' name, the UrlRewrite property and the live path.
        If Me.Obj.ClassId = CUClass.Page AndAlso AllowUrlRewrite() Then
            Dim urlRewriteDto As UrlRewriteDto = UrlRewriteUtils.AssignUrlRewriteDto(Me.Obj.Id, Me.Obj.LanguageCode, Me.Obj.ObjName, Me.Obj.Properties("UrlRewrite").Value, UrlRewriteUtils.MakeUrlRewritePageLivePath(Me.Obj), Identity.ContactId)
            urlRewriteDto.UndaObjectPageId = Me.Obj.Id
            UrlRewriteUtils.UpdateUrlRewrite(urlRewriteDto)
        End If

    End Sub

    ''' <summary>
    ''' Resolves the web id for this object and asks UrlRewriteUtils whether rewriting is allowed
    ''' for it. When WebId is 0 or negative, the first entry of Webs (index 1) is used, and the
    ''' result then goes through UtilCommon.GetWebIdOrPublishWebObjectId. DeleteOkButton_Click
    ''' repeats the same lookup to get the web id it deletes from.
    ''' </summary>
    Function AllowUrlRewrite() As Boolean
        '' Get website Id
        Dim webId As Integer = Me.Obj.WebId
        If webId <= 0 AndAlso Me.Obj.Webs IsNot Nothing AndAlso Me.Obj.Webs.Count > 0 Then
            webId = Me.Obj.Webs(1).Id
        End If
        webId = UtilCommon.GetWebIdOrPublishWebObjectId(Me.Obj, webId)
        Return UrlRewriteUtils.CheckAllowUrlRewrite(webId)
    End Function

    ''' <summary>
    ''' Long text is stored separately: for a saved Text property (Id not 0), the first LONGTEXT row
    ''' for the property value id replaces the value before ShowProps runs.
    ''' </summary>
    Private Sub PropertyRepeater_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles PropertyRepeater.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim prop As CUProperty = CType(e.Item.DataItem, CUProperty)
            Dim long_text As String = ""
            If prop.Id <> 0 AndAlso prop.PropId = ObjectProperty.PropertyId.Text Then

                Dim strSqlGetLongText As String = "select top 1 value from LONGTEXT where obj_prop_value_id = @obj_prop_value_id"
                ' ExecuteScalar gives Nothing when no row exists and DBNull for a null column;
                ' both leave long_text treated as empty, since in Visual Basic Nothing compares
                ' equal to "".
                Dim objLongText As Object = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationManager.AppSettings("DSN"), CommandType.Text, strSqlGetLongText, New SqlParameter("@obj_prop_value_id", prop.Id))

                If Not IsDBNull(objLongText) Then
                    long_text = CType(objLongText, String)
                End If
            End If
            If long_text <> "" Then
                long_text = long_text.Trim()
                ' The trimmed long text goes through SetValue, so ShowProps sees its full length
                ' and shows "LongText" when it has 500 characters or more.
                prop.SetValue(long_text)
            End If

            ShowProps(prop, e.Item)
        End If
    End Sub

    Private Sub AddObjectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddObjectButton.Click
        ' Passes the object id and current language to the creation page.
        Response.Redirect("NewObject.aspx?obj_id=" & Me.Obj.Id & "&Lang=" & Me.Obj.LanguageCode)
    End Sub

    Private Sub AddToLibraryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToLibraryButton.Click
        Response.Redirect("XMLexporter.aspx?Obj_id=" & Me.Obj.Id)
    End Sub

    Private Sub CopyObjectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyObjectButton.Click
        ' The copy gets its object sets loaded; then the directory frame URL swaps "-" plus the
        ' old id for "-" plus the new id, for example "-42" to "-57", first match only.
        Dim NewObj As Obj = Me.Obj.Copy
        AutoLoadObjectSet(NewObj, Me.Obj.LanguageCode)
        Me.Page.RegisterClientScriptBlock("ClientScript", "<script> parent.directory.document.location.href = parent.directory.document.location.href.replace(/-" & Me.Obj.Id & "/,'-" & NewObj.Id & "') </script>")
    End Sub

    Private Sub RemoveObjectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveObjectButton.Click
        ' Only shows the confirmation panel; nothing is deleted until DeleteOkButton_Click.
        DeletePanel.Visible = True
        ' String.Format ignores arguments the label text does not reference, so a text without a
        ' third placeholder simply omits the child count.
        DeleteLiteral.Text = String.Format(DeleteLiteral.Text, Me.Obj.Id, Me.Obj.ObjName, getNrOfChildren(Me.Obj))

    End Sub

    ''' <summary>
    ''' Deletes the object after recording which image and file registry entries it used, so their
    ''' status can be recomputed once the object is gone. Image records are keyed by template path
    ''' plus file name and file records by object id, each taken once. URL rewrite entries are
    ''' removed before Obj.Delete and physical resources after it, and then the browser is
    ''' redirected to start.aspx.
    ''' </summary>
    Private Sub DeleteOkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteOkButton.Click

        Dim fileName As String = ""
        Dim tempPath As String = ""
        Dim isGetImage As Boolean = False
        Dim isGetFile As Boolean = False
        Dim listDeleteImage As New Dictionary(Of String, KeyValuePair(Of String, String))
        Dim listDeleteFile As New Dictionary(Of Int32, KeyValuePair(Of CubFile, FileStoreStatus))

        ' Image and file children are fetched with True as second argument; the object itself is
        ' added when it is an image or a file, so deleting a single image also updates its own
        ' record.
        Dim ImageColl As Objects = Me.Obj.GetChildObjects(CUClass.Image, True)
        Dim FileColl As Objects = Me.Obj.GetChildObjects(CUClass.File, True)

        ' The resource file list is gathered here, before Obj.Delete, and removed only after it.
        Dim physicalFileColl = UtilCommon.GetDeleteResourceFiles(Me.Obj)

        If Me.Obj.ClassId = CUClass.Image Then
            ImageColl.Add(Me.Obj)
        End If

        If Me.Obj.ClassId = CUClass.File Then
            FileColl.Add(Me.Obj)
        End If

        DeletePanel.Visible = False
        ' The id is kept as text before deletion, for the redirect at the end.
        Dim objId = Me.Obj.Id.ToString
        Dim langs = Me.Obj.Languages
        For Each Img As Obj In ImageColl
            ' Each of the object's languages is visited by setting LanguageCode before reading
            ' Filename and templatePath; entries with an empty name or path are skipped.
            For langIndex = 1 To langs.Count
                Img.LanguageCode = langs(langIndex).Id
                fileName = Img.Properties("Filename").Value
                tempPath = Img.Properties("templatePath").Value
                If Not String.IsNullOrEmpty(fileName) And Not String.IsNullOrEmpty(tempPath) Then
                    ' The key joins path and name, so "img/" and "a.jpg" give "img/a.jpg" and the
                    ' same file in several languages is queued once; the pair holds the name as
                    ' Key and the path as Value.
                    If Not listDeleteImage.ContainsKey(tempPath & fileName) Then
                        listDeleteImage.Add(tempPath & fileName, New KeyValuePair(Of String, String)(fileName, tempPath))
                    End If
                End If
            Next
        Next

        For Each objFile As Obj In FileColl
            For langIndex = 1 To langs.Count
                objFile.LanguageCode = langs(langIndex).Id
                fileName = objFile.Properties("Filename").Value
                tempPath = objFile.Properties("templatePath").Value
                If Not String.IsNullOrEmpty(fileName) And Not String.IsNullOrEmpty(tempPath) Then
                    ' Files are keyed by object id, so for each file object only the first
                    ' language with both values is queued, with its CubFile loaded for the current
                    ' file store.
                    If Not listDeleteFile.ContainsKey(objFile.Id) Then
                        listDeleteFile.Add(objFile.Id, New KeyValuePair(Of CubFile, FileStoreStatus)(New CubFile().LoadByFilePath(tempPath, fileName, objFile.FileStore), objFile.FileStore))
                    End If
                End If
            Next
            ' Each file object is removed through UtilDirectory once all its languages have been
            ' read.
            UtilDirectory.DeleteFileObject(objFile)
        Next
        Dim currPageObject As Obj = Nothing
        ' Blog pages are removed through BlogUtil before the deletion; for containers, the related
        ' blog page is looked up now while the object still exists, and its overview image is
        ' updated after the deletion.
        If Me.Obj.ClassId = CUClass.BlogPage Then
            BlogUtil.DeleteBlogPage(Me.Obj)
        ElseIf (Me.Obj.ClassId = CUClass.Container) Then
            currPageObject = BlogUtil.GetBlogPageByImage(Me.Obj)
        End If
        ' Uses the same web-id fallback as AllowUrlRewrite to remove this object's rewrite entry.
        If (AllowUrlRewrite()) Then
            Dim webId As Integer = Me.Obj.WebId
            If webId <= 0 AndAlso Me.Obj.Webs IsNot Nothing AndAlso Me.Obj.Webs.Count > 0 Then
                webId = Me.Obj.Webs(1).Id
            End If
            webId = UtilCommon.GetWebIdOrPublishWebObjectId(Me.Obj, webId)

            UrlRewriteUtils.DeleteUrlRewrite(webId, Me.Obj.Id, Identity.ContactId)
        End If

        Me.Obj.Delete()

        UtilCommon.DeleteResourceFiles(physicalFileColl, True)

        If Me.Obj.ClassId = CUClass.Container Then
            BlogUtil.UpdateBlogOverviewImage(currPageObject, Me.Obj.LanguageCode)
        End If

        ' The KeyValuePair's Value is the template path and its Key the file name; isDelete True
        ' leaves the size history unchanged.
        For Each imgObj In listDeleteImage.Values
            Me.UpdateImageStatus(imgObj.Value, imgObj.Key, "", "", "", "", True)
        Next

        ' Each queued file record is passed to the overload taking a CubFile, with the file store
        ' recorded for it.
        For Each fileObj In listDeleteFile.Values
            UpdateFileStatus(fileObj.Key, fileObj.Value)
        Next

        Response.Redirect("start.aspx?deleted_id=" & objId & "&Reload=1")
    End Sub

    Private Sub DeleteCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteCancelButton.Click
        DeletePanel.Visible = False
    End Sub

#End Region


    Private Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
    End Sub

    ''' <summary>
    ''' Walks the object tree depth-first: each ObjectSet reimports its data under its parent for
    ''' the given language, and then all children are visited the same way.
    ''' </summary>
    Private Sub AutoLoadObjectSet(ByVal o As Obj, ByVal lang As Integer)
        If o.ClassId = CUClass.ObjectSet Then
            Utility.ImportData(o.Parent, o.Id, lang, True)
        End If
        Dim objData As Objects = o.GetChildObjects()
        For Each childObj As Obj In objData
            AutoLoadObjectSet(childObj, lang)
        Next
    End Sub

    ''' <summary>
    ''' Removes one leading slash after trimming; a single "/" or an empty value comes back
    ''' unchanged apart from trimming.
    ''' </summary>
    Private Function RemoveBeginSlash(ByVal path As String) As String
        If String.IsNullOrEmpty(path) = False Then
            path = path.Trim()
            If path.Length > 1 Then
                If (path.Chars(0) = "/"c) Then
                    path = path.Substring(1)
                End If
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Same rule for one trailing slash; for example, " img/ " becomes "img", while "/" stays "/".
    ''' </summary>
    Private Function RemoveEndSlash(ByVal path As String) As String
        If String.IsNullOrEmpty(path) = False Then
            path = path.Trim()
            If path.Length > 1 Then
                If (path.Chars(path.Length - 1) = "/"c) Then
                    Return path.Substring(0, path.Length - 1)
                End If
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Adds the normal and large sizes to a comma-separated "WxH" history. A side given without its
    ''' partner becomes 0, and a size already contained in the text is not added. Example: sizes
    ''' "100x50" with width "200" and the other three empty gives "200x0" for the first pair and
    ''' nothing for the second, so the result is "100x50,200x0". With empty sizes, only the new
    ''' entries are returned.
    ''' </summary>
    Private Function AddSizeHistory(ByVal sizes As String, ByVal width As String, ByVal height As String, ByVal lWidth As String, ByVal lHeight As String) As String
        Dim result = String.Empty
        If Not String.IsNullOrEmpty(width) Or Not String.IsNullOrEmpty(height) Then
            If String.IsNullOrEmpty(width) Then width = "0"
            If String.IsNullOrEmpty(height) Then height = "0"
            If sizes.IndexOf(width & "x" & height) < 0 Then
                result = width & "x" & height
            End If
        End If
        If Not String.IsNullOrEmpty(lWidth) Or Not String.IsNullOrEmpty(lHeight) Then
            If String.IsNullOrEmpty(lWidth) Then lWidth = "0"
            If String.IsNullOrEmpty(lHeight) Then lHeight = "0"
            If sizes.IndexOf(lWidth & "x" & lHeight) < 0 Then
                If Not String.IsNullOrEmpty(result) Then
                    result = result & "," & lWidth & "x" & lHeight
                Else
                    result = lWidth & "x" & lHeight
                End If
            End If
        End If
        If Not String.IsNullOrEmpty(sizes) Then result = If(String.IsNullOrEmpty(result), sizes, sizes & "," & result)
        Return result
    End Function

    ''' <summary>
    ''' Brings the image registry in line with the Image object's file. Without a rename (referName
    ''' empty), it acts only when the normalised path or name changed and the file exists, updating
    ''' an existing record or inserting one and making resized copies. After a rename, it looks the
    ''' record up by the original name, then by refer name, and updates it or inserts a new one. The
    ''' status under the old path and name is recomputed in every case.
    ''' </summary>
    Private Sub UpdateCubImages(ByVal oldFileName As String, ByVal oldTempPath As String, ByVal referName As String)
        ' '' get information from page
        Dim fileName As String = Me.Obj.Properties("Filename").Value
        Dim filePath As String = Me.Obj.Properties("templatePath").Value
        Dim parentPath As String = Me.Obj.Properties("Path").Value
        Dim width As String = Me.Obj.Properties("Width").Value.Trim()
        Dim height As String = Me.Obj.Properties("Height").Value.Trim()
        Dim lWidth As String = Me.Obj.Properties("L-Width").Value.Trim()
        Dim lHeight As String = Me.Obj.Properties("L-Height").Value.Trim()

        ' '' update image
        If Not String.IsNullOrEmpty(filePath) AndAlso Not String.IsNullOrEmpty(fileName) Then
            ' Both paths lose one leading and one trailing slash, so "/img/" and "img" compare as
            ' equal.
            Dim tempPath = Me.RemoveEndSlash(Me.RemoveBeginSlash(filePath))
            Dim tempOldPath = Me.RemoveEndSlash(Me.RemoveBeginSlash(oldTempPath))

            If String.IsNullOrEmpty(referName) Then
                If Not (tempPath.Equals(tempOldPath, StringComparison.OrdinalIgnoreCase) And fileName.Equals(oldFileName, StringComparison.OrdinalIgnoreCase)) Then
                    ' The path is mapped from the site root, so "img" resolves to the physical
                    ' folder for "/img/".
                    Dim path = Server.MapPath("/" & tempPath & "/")
                    Dim fileInfo As New IO.FileInfo(path & fileName)
                    If IO.File.Exists(path & fileName) Then
                        Dim img As New CubImage
                        img.LoadByFilePath(filePath, fileName)
                        If img.ImageID > 0 Then
                            Upd_CubImage(img, Nothing, Nothing, parentPath, fileInfo.Length)
                        Else
                            Me.Ins_CubImage(img, fileName, Nothing, filePath, parentPath, fileInfo.Length, fileInfo.Extension)
                            Me.CreateCopiesImage(fileName)
                        End If
                    End If
                End If
            Else
                Dim path = Server.MapPath("/" & tempPath & "/")
                Dim fileInfo As New IO.FileInfo(path & fileName)
                If IO.File.Exists(path & fileName) Then
                    Dim img As New CubImage()
                    ' '' search by oridinal filepath
                    img.LoadByFilePath(tempPath, referName)
                    ' The record still under the original name is renamed to the new file name,
                    ' and object properties pointing at the old name are switched to the new one.
                    If img.ImageID > 0 Then
                        Me.Upd_CubImage(img, fileName, referName, parentPath, fileInfo.Length)
                        UtilCommon.UpdateObj_Prop_Value_FileName(tempPath, fileName, referName, CUClass.Image)
                    Else
                        ' Otherwise, a record whose refer name is the original name is updated;
                        ' failing both lookups, a new record is inserted with that refer name.
                        img.LoadByReferFilePath(tempPath, referName)
                        If img.ImageID > 0 Then
                            Upd_CubImage(img, Nothing, Nothing, parentPath, fileInfo.Length)
                        Else
                            Ins_CubImage(img, fileName, referName, filePath, parentPath, fileInfo.Length, fileInfo.Extension)
                        End If
                    End If
                End If
            End If
        End If

        ' Recomputes the in-use and disabled state for the old location with the current sizes, so
        ' a file this object no longer uses can drop to unused.
        UpdateImageStatus(oldTempPath, oldFileName, width, height, lWidth, lHeight, False)
    End Sub

    ''' <summary>
    ''' Loads the image record for a path and name and, when it exists, derives its flags from
    ''' Obj.CheckStatus: Disable means in use and disabled, Enable means in use and enabled, and
    ''' anything else means unused. Hide is always reset and the last user stamped; the size history
    ''' is extended unless the call comes from deletion.
    ''' </summary>
    Private Sub UpdateImageStatus(ByVal tempPath As String, ByVal fileName As String, ByVal width As String, _
                                  ByVal height As String, ByVal lWidth As String, ByVal lHeight As String, ByVal isDelete As Boolean)
        Dim cubImg As New CubImage()
        cubImg.LoadByFilePath(tempPath, fileName)
        If cubImg.ImageID > 0 Then
            Dim imgStatus As Status = Me.Obj.CheckStatus(tempPath, fileName)
            If imgStatus = Status.Disable Then
                cubImg.Inused = True
                cubImg.Disabled = True
            ElseIf imgStatus = Status.Enable Then
                cubImg.Inused = True
                cubImg.Disabled = False
            Else
                cubImg.Inused = False
                cubImg.Disabled = False
            End If
            cubImg.Hide = False
            If Not isDelete Then cubImg.SizeHistory = AddSizeHistory(cubImg.SizeHistory, width, height, lWidth, lHeight)
            cubImg.LastUser = Utility.UserID(Request)
            cubImg.Update()
        End If
    End Sub

    ''' <summary>
    ''' Does for files what UpdateCubImages does for images, plus a move between storage kinds. When
    ''' the file store changed, the content is copied into the new store under the old path and name
    ''' if those are unchanged, or the new ones otherwise. The registry record is then updated,
    ''' inserted or copied from the document store; the object link is inserted or removed, and the
    ''' usage counts of the new and old files are refreshed, with the old file's status recomputed
    ''' last.
    ''' </summary>
    Private Sub UpdateCubFiles(ByVal oldFileName As String, ByVal oldTempPath As String, ByVal referName As String, ByVal oldFileStore As FileStoreStatus)
        ' '' get information from page
        Dim fileName As String = Me.Obj.Properties("Filename").Value
        Dim filePath As String = Me.Obj.Properties("templatePath").Value
        Dim parentPath As String = Me.Obj.Properties("Path").Value
        Dim newFileStore As FileStoreStatus = Me.Obj.FileStore
        If Not oldFileStore = newFileStore Then
            If newFileStore = FileStoreStatus.FileSystem Then
                ' The comparison ignores surrounding slashes and case; for example, "/docs/" with
                ' "a.pdf" and "docs" with "A.PDF" both give "docs/a.pdf" and count as unchanged.
                If (oldTempPath.Trim("/".ToCharArray()) & "/" & oldFileName).Equals(filePath.Trim("/".ToCharArray()) & "/" & fileName, StringComparison.OrdinalIgnoreCase) Then
                    Me.CopyDatabaseToFileSystem(oldTempPath, oldFileName, oldFileStore, newFileStore)
                Else
                    Me.CopyDatabaseToFileSystem(filePath, fileName, oldFileStore, newFileStore)
                End If
            Else
                If (oldTempPath.Trim("/".ToCharArray()) & "/" & oldFileName).Equals(filePath.Trim("/".ToCharArray()) & "/" & fileName, StringComparison.OrdinalIgnoreCase) Then
                    Me.CopyFileSystemToDatabase(oldTempPath, oldFileName, oldFileStore, newFileStore)
                Else
                    Me.CopyFileSystemToDatabase(filePath, fileName, oldFileStore, newFileStore)
                End If
            End If
        End If

        ' '' update file

        If Not String.IsNullOrEmpty(filePath) AndAlso Not String.IsNullOrEmpty(fileName) Then

            Dim tempPath = Me.RemoveEndSlash(Me.RemoveBeginSlash(filePath))
            Dim tempOldPath = Me.RemoveEndSlash(Me.RemoveBeginSlash(oldTempPath))

            If String.IsNullOrEmpty(referName) Then
                If Not (tempPath.Equals(tempOldPath, StringComparison.OrdinalIgnoreCase) And fileName.Equals(oldFileName, StringComparison.OrdinalIgnoreCase)) Then
                    Dim cubFi As CubFile
                    ' File-system files need the physical file to exist; database-stored files are
                    ' copied from the document store into the registry when no record exists yet.
                    If Me.Obj.FileStore = FileStoreStatus.FileSystem Then
                        Dim path = Server.MapPath("/" & tempPath & "/")
                        Dim fileInfo As New IO.FileInfo(path & fileName)
                        If IO.File.Exists(path & fileName) Then
                            Dim curFile As New CubFile
                            curFile.LoadByFilePath(filePath, fileName, Me.Obj.FileStore)
                            If curFile.FileID > 0 Then
                                Upd_CubFile(curFile, Nothing, Nothing, parentPath, fileInfo.Length, fileInfo.Extension)
                            Else
                                Me.Ins_CubFile(curFile, fileName, Nothing, filePath, parentPath, fileInfo.Length, fileInfo.Extension)
                            End If
                        End If
                    Else
                        Dim curFile As New CubFile()
                        curFile.LoadByFilePath(filePath, fileName, Me.Obj.FileStore)
                        If curFile.FileID <= 0 Then
                            curFile.CopyFromDocumentStoreToCubFiles(filePath, fileName, Nothing, Me.Obj.Properties("Path").Value)
                        End If
                    End If
                    cubFi = New CubFile()
                    cubFi.LoadByFilePath(filePath, fileName, Me.Obj.FileStore)
                    ' A record found under the new path links this object to it and refreshes its
                    ' usage; with no record, every link of this object is removed.
                    If cubFi.FileID > 0 Then
                        Dim cubFiobj As New CubFileObject()
                        cubFiobj.Insert(cubFi.FileID, Me.Obj.Id, Me.Obj.LanguageCode, Me.Obj.Web.ClassId, Me.Obj.Web.Id, cubFi.LastUser)
                        cubFi.UpdateUsageCount()
                    Else
                        Dim cubFiobj As New CubFileObject()
                        cubFiobj.DeleteByObjId(Me.Obj.Id)
                    End If

                    ' update usage count for the old file
                    cubFi = New CubFile()
                    ' The old file's usage count is refreshed too, since this object may no longer
                    ' use it.
                    cubFi.LoadByFilePath(oldTempPath, oldFileName, oldFileStore)
                    cubFi.UpdateUsageCount()
                End If
            Else
                Dim resultFile As CubFile
                If Me.Obj.FileStore = FileStoreStatus.FileSystem Then
                    Dim path = Server.MapPath("/" & tempPath & "/")
                    Dim fileInfo As New IO.FileInfo(path & fileName)
                    If IO.File.Exists(path & fileName) Then
                        Dim cubFi As New CubFile()
                        cubFi.LoadByFilePath(tempPath, referName, Me.Obj.FileStore)
                        If cubFi.FileID > 0 Then
                            Upd_CubFile(cubFi, fileName, referName, parentPath, fileInfo.Length, fileInfo.Extension)
                            UtilCommon.UpdateObj_Prop_Value_FileName(tempPath, fileName, referName, CUClass.File)
                        Else
                            ' When no record exists under the original name, one whose refer name
                            ' matches is updated; otherwise a new record is inserted.
                            cubFi.LoadByReferFilePath(tempPath, referName, Me.Obj.FileStore)
                            If cubFi.FileID > 0 Then
                                Upd_CubFile(cubFi, Nothing, Nothing, parentPath, fileInfo.Length, fileInfo.Extension)
                            Else
                                Me.Ins_CubFile(cubFi, fileName, referName, filePath, parentPath, fileInfo.Length, fileInfo.Extension)
                            End If
                        End If
                    End If
                Else
                    ' For database storage, the document store entry under the original name is
                    ' renamed, copied into the registry under the new name, and object properties
                    ' pointing at the old name are updated.
                    Dim docStoreId As Integer = CubFile.GetDocumentStoreID(tempPath, referName)
                    If docStoreId > 0 Then
                        Dim ObjDBFile As New DBFile()
                        ObjDBFile.ID = docStoreId
                        ObjDBFile.Load()
                        ObjDBFile.ChangeFilename(fileName)

                        Dim cubFi As New CubFile()
                        cubFi.CopyFromDocumentStoreToCubFiles(tempPath, fileName, referName, Me.Obj.Properties("Path").Value)

                        UtilCommon.UpdateObj_Prop_Value_FileName(tempPath, fileName, referName, CUClass.File)
                    End If
                End If

                ' Same link-and-count step as in the branch without a rename, looked up by the
                ' full template path.
                resultFile = New CubFile()
                resultFile.LoadByFilePath(filePath, fileName, Me.Obj.FileStore)
                If resultFile.FileID > 0 Then
                    Dim cubFileObj As New CubFileObject()
                    cubFileObj.Insert(resultFile.FileID, Me.Obj.Id, Me.Obj.LanguageCode, Me.Obj.Web.ClassId, Me.Obj.Web.Id, resultFile.LastUser)
                    resultFile.UpdateUsageCount()
                Else
                    Dim cubFileObj As New CubFileObject()
                    cubFileObj.DeleteByObjId(Me.Obj.Id)
                End If

                resultFile = New CubFile()
                resultFile.LoadByFilePath(oldTempPath, oldFileName, oldFileStore)
                resultFile.UpdateUsageCount()
            End If
        End If

        ' The record for the old location is loaded with the old file store and passed to the
        ' overload taking a CubFile, which returns early when it is Nothing.
        UpdateFileStatus(New CubFile().LoadByFilePath(oldTempPath, oldFileName, oldFileStore), oldFileStore)
    End Sub

    ''' <summary>
    ''' Recomputes the flags of a file record by path and name through Me.Obj.CheckFileStatus, with
    ''' the same mapping as UpdateImageStatus.
    ''' </summary>
    Private Sub UpdateFileStatus(ByVal tempPath As String, ByVal fileName As String)
        Dim cubFi As New CubFile()
        cubFi.LoadByFilePath(tempPath, fileName)
        If cubFi.FileID > 0 Then
            Dim fileStatus As Status = Me.Obj.CheckFileStatus(tempPath, fileName)
            If fileStatus = Status.Disable Then
                cubFi.Inused = True
                cubFi.Disabled = True
            ElseIf fileStatus = Status.Enable Then
                cubFi.Inused = True
                cubFi.Disabled = False
            Else
                cubFi.Inused = False
                cubFi.Disabled = False
            End If
            cubFi.Hide = False
            cubFi.LastUser = Utility.UserID(Request)
            cubFi.Update()
        End If
    End Sub

    ''' <summary>
    ''' This overload checks the status through a new Obj for the given store and sets only
    ''' Disabled, leaving Inused as stored.
    ''' </summary>
    Private Sub UpdateFileStatus(ByVal cubFi As CubFile, ByVal fileStore As FileStoreStatus)
        If cubFi Is Nothing Then Return
        If (cubFi.FileID > 0) Then
            Dim fileStatus As Status = (New Obj().CheckFileStatus(cubFi.TemplatePath, cubFi.FileName, fileStore))
            If fileStatus = Status.Disable Then
                cubFi.Disabled = True
            ElseIf fileStatus = Status.Enable Then
                cubFi.Disabled = False
            Else
                cubFi.Disabled = False
            End If
            cubFi.Hide = False
            cubFi.LastUser = Utility.UserID(HttpContext.Current.Request)
            cubFi.Update()
        End If
    End Sub

    ''' <summary>
    ''' Renames the physical file of an Image or File whose name contains non-ASCII characters and
    ''' stores the new name in the Filename property. The new name is taken from an existing record
    ''' that already refers to this file, or else made valid and unique by UtilCommon. Returns the
    ''' original name when a rename happened and an empty string otherwise; callers use it as
    ''' referName.
    ''' </summary>
    Private Function RenameFileName() As String
        Dim result = String.Empty
        If (Me.Obj.ClassId = CUClass.Image Or Me.Obj.ClassId = CUClass.File) Then
            Dim fileName = Me.Obj.Properties("Filename").Value
            ' The end slash is removed first and then the begin slash; for example, "/img/" gives
            ' "img".
            Dim tempPath = Me.RemoveBeginSlash(Me.RemoveEndSlash(Me.Obj.Properties("templatePath").Value))

            If UtilCommon.HaveNonASCIIChar(fileName) Then
                Dim path = Server.MapPath("/" & tempPath & "/")
                ' Nothing happens when the file is not on disk, so a file held only in the
                ' database keeps its name.
                If IO.File.Exists(path & fileName) Then
                    result = fileName
                    Dim newFileName = fileName
                    If (Me.Obj.ClassId = CUClass.File) Then
                        Dim existingFile As New CubFile()
                        If (existingFile.IsExistedReferFile(tempPath, fileName, Me.Obj.FileStore)) Then
                            newFileName = existingFile.FileName
                        Else
                            newFileName = UtilCommon.MakeNewFileName(path, UtilCommon.GetValidFilename(fileName, "file", True))
                        End If
                        ' Database-stored files keep their bytes where they are; only file-system
                        ' files are copied to the new name and the old file deleted.
                        If (Me.Obj.FileStore = FileStoreStatus.FileSystem) Then
                            Dim fileDelete = New IO.FileInfo(path & fileName)
                            fileDelete.CopyTo(path & newFileName, True)
                            fileDelete.Delete()
                        End If
                    ElseIf (Me.Obj.ClassId = CUClass.Image) Then
                        Dim cubImg As New CubImage()
                        If (cubImg.IsExistedReferFile(tempPath, fileName)) Then
                            newFileName = cubImg.FileName
                        Else
                            newFileName = UtilCommon.MakeNewFileName(path, UtilCommon.GetValidFilename(fileName, "img", True))
                        End If

                        ' Images are always copied on disk and given their resized copies under
                        ' the new name, and only then is the original deleted.
                        Dim fileDelete = New IO.FileInfo(path & fileName)
                        fileDelete.CopyTo(path & newFileName, True)
                        CreateCopiesImage(newFileName)
                        fileDelete.Delete()

                    End If
                    Me.Obj.Properties("Filename").Value = newFileName
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Creates resized copies of an image for the normal, large, image3 and image4 sizes, plus a
    ''' fixed 90x70 copy. A size is used only when both sides parse as positive integers; TryParse
    ''' leaves 0 for blank or non-numeric input, so Width "300" with Height "" makes no copy.
    ''' </summary>
    Private Sub CreateCopiesImage(ByVal fileName As String)
        Dim width = 0
        Dim height = 0
        Dim lWidth = 0
        Dim lHeight = 0
        Dim width3 = 0
        Dim height3 = 0
        Dim width4 = 0
        Dim height4 = 0
        ' '' get information from page
        Integer.TryParse(Me.Obj.Properties("Width").Value.Trim(), width)
        Integer.TryParse(Me.Obj.Properties("Height").Value.Trim(), height)
        Integer.TryParse(Me.Obj.Properties("L-Width").Value.Trim(), lWidth)
        Integer.TryParse(Me.Obj.Properties("L-Height").Value.Trim(), lHeight)
        ' The Image object is loaded by the current object id, so the copies belong to that
        ' object.
        Dim img = New Image()
        img.Load(Me.Obj.Id)

        If width > 0 AndAlso height > 0 Then
            img.ProcessImage(fileName, width, height)
        End If

        If lWidth > 0 AndAlso lHeight > 0 Then
            img.ProcessImage(fileName, lWidth, lHeight)
        End If

        Integer.TryParse(Me.Obj.Properties("image3-Width").Value.Trim(), width3)
        Integer.TryParse(Me.Obj.Properties("image3-Height").Value.Trim(), height3)

        If width3 > 0 AndAlso height3 > 0 Then
            img.ProcessImage(fileName, width3, height3)
        End If

        Integer.TryParse(Me.Obj.Properties("image4-Width").Value.Trim(), width4)
        Integer.TryParse(Me.Obj.Properties("image4-Height").Value.Trim(), height4)

        If width4 > 0 AndAlso height4 > 0 Then
            img.ProcessImage(fileName, width4, height4)
        End If

        ' '' create a copy with index 90x70 
        img.ProcessImage(fileName, 90, 70)
    End Sub

    ''' <summary>
    ''' Updates an existing image record from the current object: path, size, in-use and hidden
    ''' flags, the disabled flag from the "Disabled" property, and the size history. The name
    ''' changes only when a refer name is given, which means after a rename.
    ''' </summary>
    Private Sub Upd_CubImage(ByVal cubImg As CubImage, ByVal newFileName As String, ByVal referFileName As String, ByVal path As String, ByVal size As Integer)
        ' '' get information from page
        Dim width As String = Me.Obj.Properties("Width").Value.Trim()
        Dim height As String = Me.Obj.Properties("Height").Value.Trim()
        Dim lWidth As String = Me.Obj.Properties("L-Width").Value.Trim()
        Dim lHeight As String = Me.Obj.Properties("L-Height").Value.Trim()
        cubImg.Path = path.Trim()
        ' Size in bytes divided by 1000; for example, 25,000 bytes gives 25.
        cubImg.FileSize = size / 1000
        cubImg.Inused = True
        cubImg.Hide = False
        If Me.Obj.Properties("Disabled").Value = "1" Then
            cubImg.Disabled = True
        Else
            cubImg.Disabled = False
        End If
        cubImg.SizeHistory = Me.AddSizeHistory(cubImg.SizeHistory, width, height, lWidth, lHeight)
        If Not String.IsNullOrEmpty(referFileName) Then
            cubImg.FileName = newFileName
            cubImg.ReferFileName = referFileName
        End If
        cubImg.Update()
    End Sub

    ''' <summary>
    ''' Fills and inserts a new image record; its size history starts with the object's sizes plus
    ''' 90x70, matching the copy CreateCopiesImage always makes.
    ''' </summary>
    Private Sub Ins_CubImage(ByVal cubImg As CubImage, ByVal newFileName As String, ByVal referFileName As String, ByVal newTemplatePath As String, ByVal path As String, ByVal size As Integer, ByVal extension As String)
        ' '' get information from page
        Dim width As String = Me.Obj.Properties("Width").Value.Trim()
        Dim height As String = Me.Obj.Properties("Height").Value.Trim()
        Dim lWidth As String = Me.Obj.Properties("L-Width").Value.Trim()
        Dim lHeight As String = Me.Obj.Properties("L-Height").Value.Trim()

        cubImg.FileName = newFileName
        cubImg.TemplatePath = newTemplatePath
        cubImg.Path = path.Trim()
        cubImg.FileSize = size / 1000
        ' The extension without its dot; for example, ".jpg" becomes "jpg".
        cubImg.FileType = extension.Replace(".", "")
        cubImg.Inused = True
        cubImg.Hide = False
        If Me.Obj.Properties("Disabled").Value = "1" Then
            cubImg.Disabled = True
        Else
            cubImg.Disabled = False
        End If
        cubImg.LastUser = Utility.UserID(Request)
        cubImg.Created = DateTime.Now
        cubImg.Modified = cubImg.Created
        Dim sizeHist As String = String.Empty
        sizeHist = Me.AddSizeHistory(sizeHist, width, height, lWidth, lHeight)
        sizeHist = Me.AddSizeHistory(sizeHist, 90, 70, "", "")
        cubImg.SizeHistory = sizeHist
        cubImg.ReferFileName = referFileName
        cubImg.Insert()
    End Sub

    ''' <summary>
    ''' File counterpart of Upd_CubImage; it also refreshes the file type, and changes the name only
    ''' when a refer name is given.
    ''' </summary>
    Private Sub Upd_CubFile(ByVal cubFi As CubFile, ByVal newFileName As String, ByVal referFileName As String, ByVal path As String, ByVal size As Integer, ByVal extension As String)
        cubFi.Path = path
        cubFi.FileSize = size / 1000
        cubFi.FileType = extension.Replace(".", "")
        cubFi.Inused = True
        cubFi.Hide = False
        If Me.Obj.Properties("Disabled").Value = "1" Then
            cubFi.Disabled = True
        Else
            cubFi.Disabled = False
        End If
        If Not String.IsNullOrEmpty(referFileName) Then
            cubFi.FileName = newFileName
            cubFi.ReferFileName = referFileName
        End If
        cubFi.Update()
    End Sub

    ''' <summary>
    ''' Fills and inserts a new file record with timestamps, the current user and the disabled flag;
    ''' referFileName is Nothing when no rename took place.
    ''' </summary>
    Private Sub Ins_CubFile(ByVal cubFi As CubFile, ByVal newFileName As String, ByVal referFileName As String, ByVal newTemplatePath As String, ByVal path As String, ByVal size As Integer, ByVal extension As String)
        cubFi.FileName = newFileName
        cubFi.TemplatePath = newTemplatePath
        cubFi.Path = path.Trim()
        cubFi.FileSize = size / 1000
        cubFi.FileType = extension.Replace(".", "")
        cubFi.Inused = True
        cubFi.Hide = False
        cubFi.LastUser = Utility.UserID(Request)
        cubFi.Created = DateTime.Now
        cubFi.Modified = cubFi.Created
        If Me.Obj.Properties("Disabled").Value = "1" Then
            cubFi.Disabled = True
        Else
            cubFi.Disabled = False
        End If
        cubFi.ReferFileName = referFileName
        cubFi.Insert()
    End Sub

    ''' <summary>
    ''' Returns True only when the class id of obj_id's parent equals 7. ExecuteScalar takes the
    ''' first row, so with several parents only one is checked; no row converts to 0, and a null or
    ''' any exception leaves False, while the connection is closed in Finally.
    ''' </summary>
    Private Function IsParentContenerSet(ByVal obj_id As Integer) As Boolean
        Dim Conn As SqlConnection = Nothing
        Dim result As Boolean = False
        Try
            Conn = New SqlConnection(Utility.ConnString)
            Conn.Open()
            Dim sql As String = "select obj_class_id from OBJ_RELATIONS inner join OBJ on obj.obj_id =  OBJ_RELATIONS.parent_obj_id where child_obj_id = @child_obj_id"
            Dim Cmd As New SqlCommand(sql, Conn)
            Cmd.Parameters.AddWithValue("@child_obj_id", obj_id)
            Dim classIdValue As Object = Cmd.ExecuteScalar()
            If Not Convert.IsDBNull(classIdValue) Then
                result = Convert.ToInt32(classIdValue) = 7
            End If
        Catch ex As Exception
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Runs the allocation stored procedure with the object id and state; SqlHelper assigns the two
    ''' values to the procedure's parameters in order, and any exception is ignored.
    ''' </summary>
    Private Sub UpdateEntryIndividualContentSelection(ByVal obj_id As String, ByVal state_id As String)
        Try
            SqlHelper.ExecuteNonQuery(Utility.ConnString, "udsp_Update_Obj_Allocation_Status", obj_id, state_id)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves a file-system file into the database store: it reads the physical file under the
    ''' "webpath" setting and saves it as a DBFile. It then makes sure a registry record exists for
    ''' the new store, links this object to it, and refreshes the usage counts of the new and old
    ''' records. Nothing happens for an empty name or a record without a file type.
    ''' </summary>
    Private Sub CopyFileSystemToDatabase(ByVal templatePath As String, ByVal filename As String, ByVal oldFileStore As FileStoreStatus, ByVal newFileStore As FileStoreStatus)
        If String.IsNullOrEmpty(filename) Then Return
        Dim curFile As New CubFile()
        curFile.LoadByFilePath(templatePath, filename, oldFileStore)
        If Not curFile.FileType.Trim() = "" Then
            ''copy physicall file to the database
            Dim physicalFileName As String = Utility.RemoveEndSlash(Utility.GetSettingValue("webpath")) & "/" & Utility.RemoveBeginSlash(Utility.RemoveEndSlash(curFile.TemplatePath)) & "/" & curFile.FileName
            Dim docObj As New DBFile()
            docObj.Filename = curFile.FileName
            docObj.Path = curFile.TemplatePath
            If (System.IO.File.Exists(physicalFileName)) Then
                Dim fs As IO.FileStream = New IO.FileStream(physicalFileName, IO.FileMode.Open, IO.FileAccess.Read)
                Dim lenght As Integer = CInt(fs.Length)
                ' The buffer has exactly the file's length and is filled in a single Read call.
                Dim bytes(lenght - 1) As [Byte]
                fs.Read(bytes, 0, lenght)
                fs.Flush()
                fs.Close()
                fs = Nothing

                docObj.Filetype = curFile.FileType
                docObj.Size = lenght
                docObj.Counter = 0
                ' For example, type "pdf" gives the content type "application/pdf".
                docObj.ContentType = String.Format("application/{0}", curFile.FileType)
                docObj.CreationDate = DateTime.Now
                docObj.File = bytes
                docObj.Save()
            End If
            ' Search runs whether or not a physical file was saved; the remaining steps depend
            ' only on it finding an ID.
            docObj.Search()
            If docObj.ID > 0 Then
                curFile = New CubFile()
                curFile.LoadByFilePath(templatePath, filename, newFileStore)
                If curFile.FileID <= 0 Then
                    curFile.CopyFromDocumentStoreToCubFiles(templatePath, filename, Nothing, Me.Obj.Properties("Path").Value)
                    curFile.LoadByFilePath(templatePath, filename, newFileStore)
                End If

                Dim objFileObj = New CubFileObject()
                objFileObj.Insert(curFile.FileID, Me.Obj.Id, Me.Obj.LanguageCode, Me.Obj.Web.ClassId, Me.Obj.Web.Id, curFile.LastUser)
                curFile.UpdateUsageCount()

                curFile = New CubFile()
                curFile.LoadByFilePath(templatePath, filename, oldFileStore)
                curFile.UpdateUsageCount()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse move: finds the DBFile by name and path and, when no file of that name exists,
    ''' writes its bytes under the "webpath" setting, creating the folder if needed. It then makes
    ''' sure a registry record exists for the new store and updates the links and usage counts as
    ''' CopyFileSystemToDatabase does.
    ''' </summary>
    Private Sub CopyDatabaseToFileSystem(ByVal templatePath As String, ByVal filename As String, ByVal oldFileStore As FileStoreStatus, ByVal newFileStore As FileStoreStatus)
        If String.IsNullOrEmpty(filename) Then Return
        Dim objDBFile = New DBFile()
        objDBFile.Filename = filename
        objDBFile.Path = templatePath
        objDBFile.Search()
        If objDBFile.ID > 0 Then
            Dim Path As String = Utility.RemoveEndSlash(Utility.GetSettingValue("webpath")) & "/" & Utility.RemoveBeginSlash(Utility.RemoveEndSlash(objDBFile.Path))
            If (Not IO.Directory.Exists(Path)) Then
                IO.Directory.CreateDirectory(Path)
            End If
            Dim fullFileName As String = Path & "/" & objDBFile.Filename
            If (Not IO.File.Exists(fullFileName)) Then
                ' CreateNew would fail on an existing file, which the Exists check above prevents;
                ' an existing file is left as it is.
                Using fs = New IO.FileStream(fullFileName, IO.FileMode.CreateNew)
                fs.Write(objDBFile.File, 0, objDBFile.File.Length)
                fs.Flush()
                End Using
            End If

            Dim objCubFile As Object = New CubFile()
            objCubFile.LoadByFilePath(templatePath, filename, newFileStore)
            ' The record is inserted with the database length and type, then reloaded so that
            ' FileID is set for the link below.
            If objCubFile.FileID <= 0 Then
                Me.Ins_CubFile(objCubFile, filename, Nothing, templatePath, Me.Obj.Properties("Path").Value, objDBFile.File.Length, objDBFile.Filetype)
                objCubFile.LoadByFilePath(templatePath, filename, newFileStore)
            End If

            Dim objCubFileObj As New CubFileObject()
            objCubFileObj.Insert(objCubFile.FileID, Me.Obj.Id, Me.Obj.LanguageCode, Me.Obj.Web.ClassId, Me.Obj.Web.Id, objCubFile.LastUser)
            objCubFile.UpdateUsageCount()

            objCubFile = New CubFile()
            objCubFile.LoadByFilePath(templatePath, filename, oldFileStore)
            objCubFile.UpdateUsageCount()


        End If
    End Sub

    ''' <summary>
    ''' Returns the "PreviewLoadingText" label Base64-encoded, using its own Labelling instance
    ''' built from the UI language id instead of the CULabelling field.
    ''' </summary>
    Public Function GetTextLoading() As String
        Dim MaskLanguageInt As Integer = Identity.UILanguageId
        Dim CULabel As New Labelling.Labelling(MaskLanguageInt)
        Return Utility.Base64Encode(CULabel.getString("PreviewLoadingText"))
    End Function

    ''' <summary>
    ''' Marks whether a property value actually changes: IsCreateProperty is True when the trimmed
    ''' old and new values differ, ignoring case. Nothing and empty both count as "", so "" to
    ''' Nothing and " Foo " to "foo" are no change, while "a" to "b" is a change. It must run before
    ''' Value is assigned.
    ''' </summary>
    Private Sub CheckCreateProperty(ByVal prop As CUProperty, ByVal newValue As String)
        Dim currentValue As String = ""
        If Not String.IsNullOrEmpty(prop.Value) Then
            currentValue = prop.Value.Trim()
        End If
        If String.IsNullOrEmpty(newValue) Then
            newValue = ""
        End If
        prop.IsCreateProperty = Not currentValue.Equals(newValue.Trim(), StringComparison.OrdinalIgnoreCase)
    End Sub

End Class
