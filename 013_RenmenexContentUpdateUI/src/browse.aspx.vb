Imports Renmenex.ContentUpdate
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web.HttpServerUtility
Imports Renmenex.Labelling


''' <summary>
''' Builds a browser listing of one web folder's subfolders and files as HTML link strings, which
''' the page markup reads from the public fields. Page_Load loads the object named by the "obj_id"
''' query value and gets its web. It resolves the folder from the "folder" query value or the web's
''' Templatepath property, and keeps the mapped physical folder in Path. Folder links re-enter this
''' page with the query values carried along, while picked names go to the client function
''' fillvalue. The new-folder and new-template handlers run after Page_Load on the same postback and
''' rely on Path already being set.
''' </summary>
Public Class browse
    Inherits System.Web.UI.Page

    Dim CuObj As Obj
    Dim CuWeb As Obj
    Dim closeLabel, pathLabel As System.Web.UI.HtmlControls.HtmlContainerControl
    Public strList As String
    Public strBar As String
    Public strFolder As String
    Public formField As String
    Dim strFileType As String
    Public strObjID As String
    Dim Path As String
    Dim MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling

#Region " Vom Web Form Designer generierter Code "

    'Hinweis: Die folgende Prozedur ist für den Web Form Designer erforderlich.
    'Sie kann mit dem Web Form Designer geändert werden.  
    'Verwenden Sie nicht den Code-Editor zur Bearbeitung.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents BrowseLabel As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents CloseLinkButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents CloseLink As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents NewFolder As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents NewTemplate As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents NewPageTextBox As System.Web.UI.WebControls.TextBox

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Diese Methode ist für den Web Form Designer erforderlich.
        'Verwenden Sie nicht den Code-Editor zur Bearbeitung.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults to "0" so that labelling still gets a language id when reading
        ' Identity.UILanguageId throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch

        End Try

        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        CuObj = New Obj
        ' CInt throws if "obj_id" is not an integer.
        CuObj.Load(CInt(Request.QueryString("obj_id")))

        strObjID = CStr(CuObj.Id)
        CuWeb = CuObj.Web()
        ' Captions and default names are set only on the first request; on postbacks the controls
        ' keep them through view state.
        If Not IsPostBack Then
            Call Labelling()
            NewFolderDiv.Visible = False
            NewTemplateDiv.Visible = False
        End If
        formField = Request.QueryString("field")
        strFolder = Request.QueryString("folder")
        Dim origType As String = Request.QueryString("type")
        ' Folders longer than four characters get a trailing slash, and doubled slashes are
        ' collapsed: "/tpl/x" and "/tpl/x/" both become "/tpl/x/". A shorter or missing value
        ' falls back to Templatepath.
        If Len(strFolder) > 4 Then
            strFolder = strFolder & "/"
            strFolder = Replace(strFolder, "//", "/")
        Else
            strFolder = CuWeb.Properties()("Templatepath").Value
        End If
        pathLabel = CType(Page.FindControl("BrowsePathLegend"), System.Web.UI.HtmlControls.HtmlContainerControl)
        pathLabel.InnerText = strFolder
        ' Kept in a field because ResolveInBrowsePath needs it when a button click is handled.
        Path = Server.MapPath(strFolder)
        Dim di As New IO.DirectoryInfo(Path)
        ' These path types list only folders, and the name is passed to fillvalue with a trailing
        ' slash.
        If UCase(origType) = "TEMPLATEPATH" Or UCase(origType) = "OUTPUTSWFPATH" Or UCase(origType) = "FILETEMPLATEPATH" Then
            For Each dra As IO.DirectoryInfo In di.GetDirectories()
                strList = strList & "<a  href=""JavaScript:fillvalue('" & dra.Name & "/')"" class='actionbarlink'><img align='bottom' src='img/class/class2.gif'  border=0 >" & dra.Name & "</a><br>" & Chr(13)
            Next
        Else
            ' The create form appears only when the query asks for it and the matching form value
            ' is still empty.
            If Request.QueryString("new") = "folder" And Request.Form("newfolder") = "" Then NewFolderDiv.Visible = True
            If Request.QueryString("new") = "template" And Request.Form("newtemplate") = "" Then NewTemplateDiv.Visible = True
            For Each dra As IO.DirectoryInfo In di.GetDirectories()
                strList = strList & "<a href='browse.aspx?field=" & QueryValue(formField) & "&obj_id=" & CStr(CuObj.Id()) & "&type=" & QueryValue(origType) & "&folder=" & QueryValue(strFolder & dra.Name) & "' class='actionbarlink'><img align='bottom' src='img/class/class2.gif'  border=0 >" & dra.Name & "</a><br>" & Chr(13)
            Next
            If UCase(origType) = "TEMPLATE" Or UCase(origType) = "PLAINTEXTTEMPLATE" Then
                strFileType = ".as"
                ' Searching back from Len-1 skips the trailing slash. For "/tpl/a/b/", the slash
                ' found is at position 7, so the up link targets "/tpl/a/".
                strBar = strBar & "<a href='browse.aspx?field=" & QueryValue(formField) & "&obj_id=" & CStr(CuObj.Id()) & "&type=" & QueryValue(origType) & "&folder=" & QueryValue(Left(strFolder, InStrRev(strFolder, "/", Len(strFolder) - 1))) & "' > <img src='img/up.gif' border=0 alt='Eine Ebene nach oben'></a> "
                strBar = strBar & "<a href='browse.aspx?field=" & QueryValue(formField) & "&obj_id=" & CStr(CuObj.Id()) & "&type=" & QueryValue(origType) & "&folder=" & QueryValue(strFolder) & "&new=folder' ><img src='img/new_folder.gif' border=0 alt='Neuer Folder'></a> "
                strBar = strBar & "<a href='browse.aspx?field=" & QueryValue(formField) & "&obj_id=" & CStr(CuObj.Id()) & "&type=" & QueryValue(origType) & "&folder=" & QueryValue(strFolder) & "&new=template' ><img src='img/new_template.gif' border=0 alt='Neues Template'> </a>"
            End If
            ' This check is case-sensitive, unlike the UCase checks above. For other types
            ' strFileType stays Nothing, so InStr returns 1 and every file is listed.
            If origType = "CSS" Then strFileType = ".css"
            For Each dra As IO.FileInfo In di.GetFiles()
                ' InStr matches anywhere in the name, so ".as" also matches "page.aspx".
                If InStr(dra.Name, strFileType) <> 0 Then strList = strList & "<a  href=""JavaScript:fillvalue('" & dra.Name & "')""  class='actionbarlink'><img align='bottom' src='img/class/class3.gif'  border=0 >" & dra.Name & "</a><br>" & Chr(13)
            Next
        End If
    End Sub

    Private Sub Labelling()
        TabLiteral.Text = CULabelling.getString("BrowseLabel")
        ContainerInfoPanel.InnerText = CStr(Date.Now)
        NewFolderButton.Text() = CULabelling.getString("OKButton")
        NewFolderTextBox.Text() = "New_Folder"
        NewTemplateButton.Text() = CULabelling.getString("OKButton")
        NewTemplateTextBox.Text() = "New_Template.aspx"
    End Sub

    Private Sub NewFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewFolderButton.Click
        Dim target As String = ResolveInBrowsePath(NewFolderTextBox.Text)
        If target IsNot Nothing Then IO.Directory.CreateDirectory(target)
        Response.Redirect(Replace(Request.Url.AbsoluteUri.ToString(), "&new=folder", ""))
    End Sub

    Private Sub NewTemplateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewTemplateButton.Click
        Dim target As String = ResolveInBrowsePath(NewTemplateTextBox.Text)
        ' File.Create returns an open stream, and closing it right away leaves an empty file.
        If target IsNot Nothing Then IO.File.Create(target).Close()
        ' Removing "&new=template" hides the form after the redirect, whether or not a file was
        ' created.
        Response.Redirect(Replace(Request.Url.AbsoluteUri.ToString(), "&new=template", ""))
    End Sub

    ''' <summary>
    ''' Returns the full path of name inside Path, or Nothing if it resolves elsewhere. baseDir ends
    ''' with exactly one separator, so a sibling such as "C:\w\tplOther" does not pass as inside
    ''' "C:\w\tpl". A name of "..\x" resolves into the parent and yields Nothing, and so does an
    ''' empty name, because it resolves to the folder itself without a trailing separator.
    ''' </summary>
    Private Function ResolveInBrowsePath(ByVal name As String) As String
        Dim baseDir As String = IO.Path.GetFullPath(Path).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim target As String = IO.Path.GetFullPath(Path & "\" & name)
        If target.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then Return target
        Return Nothing
    End Function

    Private Function QueryValue(ByVal value As String) As String
        ' The hrefs are single-quoted, so an apostrophe is replaced with %27 after encoding, which
        ' keeps it from ending the attribute.
        Return Replace(Server.UrlEncode(value), "'", "%27")
    End Function

End Class
