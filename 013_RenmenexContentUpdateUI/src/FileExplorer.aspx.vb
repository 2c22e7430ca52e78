Imports System.Data.SqlClient
Imports System.IO
Imports Renmenex.Contact
Imports Renmenex.Labelling

Partial Class FileExplorer
    Inherits System.Web.UI.Page
#Region "Fields"

    Public strList As String = String.Empty
    Public strBar As String = String.Empty
    Public strFolder As String = String.Empty
    Public formField As String = String.Empty
    Public EncryptPath As String = String.Empty
    ''' <summary>
    ''' Physical folder resolved by Page_Load on every request, including postbacks;
    ''' NewFolderButton_Click reads it, which works because ASP.NET runs Load before postback click
    ''' handlers.
    ''' </summary>
    Private Path As String = String.Empty
    Private MaskLanguage As String = String.Empty
    Private CULabelling As Renmenex.Labelling.Labelling
    Private pathLabel As HtmlControls.HtmlContainerControl
    Private seleted As String = String.Empty

#End Region


    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Falls back to "0" so the Labelling object still gets a language id if reading
        ' Identity.UILanguageId throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

        ' Setting the defaults only on the first request keeps a folder name the user typed across
        ' the postback.
        If Not IsPostBack Then
            Labelling()
            NewFolderDiv.Visible = False
        End If


        ' A missing parameter gives Nothing, and the = Nothing comparison also matches an empty
        ' string, so each value ends up as "" in either case.
        Dim Root As String = IIf(Request.QueryString("root") = Nothing, "", Request.QueryString("root"))
        formField = IIf(Request.QueryString("field") = Nothing, "", Request.QueryString("field"))
        strFolder = IIf(Request.QueryString("folder") = Nothing, "", Request.QueryString("folder"))
        Dim strAction As String = IIf(Request.QueryString("action") = Nothing, "", Request.QueryString("action"))

        ' The back-link calculation and the child links (strFolder & d.Name) both rely on
        ' strFolder starting and ending with "/".
        strFolder = AddLastSlash(AddFirstSlash(strFolder))

        Dim rootLabel As String
        Dim basePath As String
        If Root.ToLower = "publicpath" Then
            ' basePath is the root of the chosen area, with forward slashes turned into
            ' backslashes to match Windows paths.
            basePath = (GetSettingValue("CUPublicPath") & "/").Replace("/", "\")
            Path = (GetSettingValue("CUPublicPath") & strFolder).Replace("/", "\")
            rootLabel = "{PublicRoot} "
        ElseIf Root.ToLower = "toolpath" Then
            basePath = (GetSettingValue("ToolPath") & "/").Replace("/", "\")
            Path = (GetSettingValue("ToolPath") & strFolder).Replace("/", "\")
            rootLabel = "{ToolRoot} "
        Else
            basePath = Server.MapPath("~/")
            Path = Server.MapPath("~" & strFolder)
            rootLabel = "{WebRoot} "
        End If
        ' If the folder parameter leads outside the chosen root (for example "/../other/"), the
        ' page shows the root instead.
        If Not IsInsideFolder(basePath, Path) Then
            strFolder = "/"
            Path = basePath
        End If
        pathLabel = Page.FindControl("BrowsePathLegend")
        pathLabel.InnerText = rootLabel & strFolder

        If strAction = "addnew" Then
            If Request.QueryString("new") = "folder" And Request.Form("newfolder") = "" Then
                NewFolderDiv.Visible = True
            End If
        End If

        Dim di As DirectoryInfo
        Dim backFolder As String = String.Empty
        ' For strFolder "/a/b/" (length 5), InStrRev searches from position 4 and finds "/" at 3,
        ' so Left returns "/a/", the parent folder.
        If strFolder <> "/" Then
            backFolder = Left(strFolder, InStrRev(strFolder, "/", Len(strFolder) - 1))
        End If
        di = New DirectoryInfo(Path)

        strBar += "<a href='FileExplorer.aspx'>Web root</a>&nbsp;"
        If GetSettingValue("CUPublicPath") <> "" Then
            strBar += "|&nbsp;<a href='FileExplorer.aspx?root=publicpath'>Public root</a>&nbsp;"
        End If
        If GetSettingValue("ToolPath") <> "" Then
            strBar += "|&nbsp;<a href='FileExplorer.aspx?root=toolpath'>Tool root</a>"
        End If
        strBar += "<br>"
        ' The Up link keeps the current root and action and moves to backFolder.
        strBar += "<a href='FileExplorer.aspx?root=" & Server.HtmlEncode(Root) & "&action=" & Server.HtmlEncode(strAction) & "&folder=" & Server.HtmlEncode(backFolder) & "'> <img src='img/up.gif' border=0 alt='Eine Ebene nach oben' title='Up'></a> "
        ' Clicking this link reloads the page with action=addnew and new=folder, which makes
        ' Page_Load show NewFolderDiv.
        strBar += "<a href='FileExplorer.aspx?root=" & Server.HtmlEncode(Root) & "&action=addnew&folder=" & Server.HtmlEncode(strFolder) & "&new=folder' ><img src='img/new_folder.gif' border=0 alt='Neuer Folder' title='New folder'></a> "

        For Each d In di.GetDirectories
            strList += "<div style='width:300px; height:30px; line-height:30px; vertical-align:middle;'>"
            ' Each subfolder link keeps the current root and action and appends the subfolder name
            ' to the current folder.
            strList += "<a href='FileExplorer.aspx?root=" & Server.HtmlEncode(Root) & "&action=" & Server.HtmlEncode(strAction) & "&folder=" & Server.HtmlEncode(strFolder & d.Name) & "' class='actionbarlink'>"
            strList += "<img align='bottom' src='img/class/class2.gif' border=0 />" & Server.HtmlEncode(d.Name) & "</a>"
            strList += "</div>" & vbCr

        Next


        ' A non-breaking space is added so the list is not empty when there are no subfolders.
        If di.GetDirectories.Length = 0 Then
            strList += "&nbsp;" 'keine Unterordner vorhanden"
        End If

        EncryptPath = Base64Encode(Path)

    End Sub


    Private Sub NewFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewFolderButton.Click
        Dim newPath As String = Path & "\" & NewFolderTextBox.Text
        ' Creates the folder only if the combined path resolves inside the current folder; in
        ' either case the page redirects.
        If IsInsideFolder(Path, newPath) Then
            Directory.CreateDirectory(newPath)
        End If
        ' Removing "&new=folder" from the URL keeps the reloaded page from reopening the
        ' new-folder panel.
        Response.Redirect(Replace(Request.Url.AbsoluteUri.ToString, "&new=folder", ""))
    End Sub

    ''' <summary>
    ''' Both paths are normalised with GetFullPath and given exactly one trailing separator, so
    ''' "C:\web" does not match "C:\webx\" while "C:\web\sub" does; the comparison ignores case, and
    ''' equal paths count as inside.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Dim fullBase As String = Global.System.IO.Path.GetFullPath(baseFolder).TrimEnd(Global.System.IO.Path.DirectorySeparatorChar) & Global.System.IO.Path.DirectorySeparatorChar
        Dim fullTarget As String = Global.System.IO.Path.GetFullPath(target).TrimEnd(Global.System.IO.Path.DirectorySeparatorChar) & Global.System.IO.Path.DirectorySeparatorChar
        Return fullTarget.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Uses the OKButton label for the button text in the current UI language and pre-fills a
    ''' default folder name.
    ''' </summary>
    Private Sub Labelling()
        NewFolderButton.Text = CULabelling.getString("OKButton")
        NewFolderTextBox.Text = "New_Folder"

    End Sub

End Class
