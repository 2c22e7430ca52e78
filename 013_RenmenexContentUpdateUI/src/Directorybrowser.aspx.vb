Imports System
Imports System.IO
Imports System.IO.Path

Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Hosting

Imports Renmenex.ContentUpdate.Validation

''' <summary>
''' Renders an HTML listing of server folders and files and exposes the markup in public string
''' fields: strBar for the navigation links and strList for the rows or error text. Page_Load only
''' lists anything for internal users. It sets up labelling and file-type icons, decodes the
''' requested folder from the query string, and then lists that folder, the application root, or all
''' ready drives. When the setting OnlyRootFolderWhenRetrieve is "1", a folder is accepted only if
''' it lies inside the application root or, when the isvirtual flag is set, inside an IIS virtual
''' directory of the site. Every generated link points back to this page with a Base64 folder path,
''' the isvirtual flag and the field value, so each step of browsing is a new request.
''' </summary>
Public Class DirectoryBrowser
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Accumulates row HTML across the render methods; error paths replace it rather than append to
    ''' it.
    ''' </summary>
    Public strList As String = String.Empty
    ''' <summary>
    ''' Holds the drive-list and up-one-level links built by RenderAllSubDirectory.
    ''' </summary>
    Public strBar As String = String.Empty
    Public strFolder As String = String.Empty
    ''' <summary>
    ''' Taken from the "field" query parameter and URL-encoded into every generated link, so it
    ''' survives each navigation step.
    ''' </summary>
    Public formField As String = String.Empty
    ''' <summary>
    ''' Set only when the requested folder passes the checks in Page_Load; cleared again if
    ''' rendering throws.
    ''' </summary>
    Public selectedFolder As String = String.Empty
    ''' <summary>
    ''' Kept as text and converted with CInt for the labelling object; stays "0" when the identity
    ''' lookup fails.
    ''' </summary>
    Private MaskLanguage As String = String.Empty
    Public CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Comma-delimited icon file names that start and end with a comma, e.g. ",pdf.gif,zip.gif,",
    ''' so a search for ",name," matches whole names only.
    ''' </summary>
    Private allImageFiles As String = ","
    ''' <summary>
    ''' True only when the isvirtual query value is "true" in any letter case; it is carried into
    ''' the folder links.
    ''' </summary>
    Private isVirtual As Boolean = False

#Region " Web Form Designer Generated Code "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Treeview does not allow selecting the sub node on multiple clicks
        Dim onlyRootPath As Boolean = Utility.GetSettingValue("OnlyRootFolderWhenRetrieve").Equals("1")
        ' The physical application root is both the fallback listing and the boundary used by the
        ' root-only check.
        Dim rootDirectoryPath As String = Server.MapPath("~")
        Dim rootDirectoryInfo As DirectoryInfo = New DirectoryInfo(rootDirectoryPath)

        If Not Request.QueryString("isvirtual") Is Nothing Then
            If Request.QueryString("isvirtual").ToLower() = "true" Then
                isVirtual = True
            End If
        End If

        Dim u As New User
        Dim userid As Integer
        userid = Identity.ContactId
        u.Load(userid)
        ' Non-internal users see only the permission panel, and nothing is rendered for them.
        If Not u.Internal Then
            MainPanel.Visible = False
            PermissionPanel.Visible = True
        Else
            MainPanel.Visible = True
            PermissionPanel.Visible = False

            MaskLanguage = "0"
            Try
                ' If reading the UI language throws, the default "0" is kept.
                MaskLanguage = Identity.UILanguageId
            Catch
            End Try
            CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

            ' Labels are filled only on the first request.
            If Not (IsPostBack) Then
                Call Labelling()
            End If
            ' Must run before any rendering so GetImageTypeFilename sees the full icon list.
            Call LoadAllFileType()

            formField = Request.QueryString("field")
            ' A missing folder parameter becomes empty, which leads to the root or drive listing;
            ' links built with Utility.Base64Encode are decoded here.
            strFolder = IIf(Request.QueryString("folder") = Nothing, "", Request.QueryString("folder"))
            strFolder = Utility.Base64Decode2(strFolder)
            Try
                If Not String.IsNullOrEmpty(strFolder) Then
                    Dim d0 As New DirectoryInfo(strFolder)
                    ' Reading CreationTime probes access to the folder; if it throws, the message
                    ' is shown and the page stops without a listing.
                    Try
                        Dim s = d0.CreationTime.ToString
                    Catch ex As Exception
                        strList = "<span>" + ex.Message + "</span>"
                        Exit Sub
                    End Try

                    ' Example: with root C:\site and root-only on, C:\site\img is listed, while
                    ' C:\other is listed only if isvirtual is true and it lies under a virtual
                    ' directory; otherwise the root is listed.
                    If (d0.Exists AndAlso (Not onlyRootPath OrElse IsInsideFolder(d0.FullName, rootDirectoryPath) OrElse (isVirtual AndAlso IsInsideVirtualDirectory(d0.FullName)))) Then
                        selectedFolder = strFolder
                        Call RenderAllSubDirectory(d0)
                    Else
                        'Treeview does not allow selecting the sub node on multiple clicks
                        If onlyRootPath Then
                            Call RenderAllSubDirectory(rootDirectoryInfo)
                        Else
                            Call RenderAllDrives()
                        End If
                    End If
                Else
                    'Treeview does not allow selecting the sub node on multiple clicks
                    If onlyRootPath Then
                        Call RenderAllSubDirectory(rootDirectoryInfo)
                    Else
                        Call RenderAllDrives()
                    End If
                End If
            Catch ex As Exception
                'Treeview does not allow selecting the sub node on multiple clicks
                If onlyRootPath Then
                    Call RenderAllSubDirectory(rootDirectoryInfo)
                    Exit Sub
                Else
                    Call RenderAllDrives()
                    strList = ex.Message
                    DevLog.Write("RetrieveFileExtended.aspx", "DirectoryBrowser.aspx.vb", "PageLoad", ex.ToString)
                End If
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Both paths are normalized and stripped of a trailing separator, then matched as equal or as
    ''' a prefix followed by a separator, so C:\site\a is inside C:\site but C:\site2 is not.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal folderPath As String, ByVal baseFolder As String) As Boolean
        Dim fullPath As String = System.IO.Path.GetFullPath(folderPath).TrimEnd(System.IO.Path.DirectorySeparatorChar)
        Dim basePath As String = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar)
        Return fullPath.Equals(basePath, StringComparison.OrdinalIgnoreCase) OrElse
            fullPath.StartsWith(basePath & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The first segment of the request URL path names the application for the virtual-directory
    ''' lookup; it is empty when the path has no segments.
    ''' </summary>
    Private Function IsInsideVirtualDirectory(ByVal folderPath As String) As Boolean
        Dim aPath As String() = Request.Url.AbsolutePath.Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        Dim dirName As String = ""
        If aPath.Length > 0 Then
            dirName = aPath(0)
        End If
        For Each vDir As DirectoryVO In GetVirtualDirectories(dirName)
            ' Entries with an empty DirectoryPath are skipped.
            If Not String.IsNullOrEmpty(vDir.DirectoryPath) AndAlso IsInsideFolder(folderPath, vDir.DirectoryPath) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("DirectoryBrowserLabel")
        ' The info panel shows the server's current time as text.
        ContainerInfoPanel.InnerText = DateTime.Now
    End Sub

    ''' <summary>
    ''' Lists virtual directories first, then physical subfolders, then files, all sharing one row
    ''' counter.
    ''' </summary>
    Private Sub RenderAllSubDirectory(ByVal parentDirectory As DirectoryInfo)
        'Treeview does not allow selecting the sub node on multiple clicks
        Dim onlyRootPath As Boolean = Utility.GetSettingValue("OnlyRootFolderWhenRetrieve").Equals("1")
        Dim parentpath As String = ""

        If (parentDirectory.Parent Is Nothing) Then
            parentpath = ""
        Else
            parentpath = parentDirectory.Parent.FullName
        End If
        Dim isDefault As Boolean = Request.Params("isDefault") Is Nothing

        ' The link back to the drive list appears only when browsing is unrestricted.
        If (Not onlyRootPath) Then
            strBar += "<a href='DirectoryBrowser.aspx?folder=&field=" + HttpUtility.UrlEncode(formField) + "' >&nbsp;<img src='img/class/class1.gif' border='0' alt='Driver list' title='Driver list'></a>&nbsp;"
        End If

        ' When unrestricted, an up link appears whenever a parent exists; when restricted, it is
        ' left out at the application root itself, so navigation cannot climb above it.
        If (Not onlyRootPath AndAlso parentpath <> "") Then
            strBar += "<a href='DirectoryBrowser.aspx?folder=" + Utility.Base64Encode(parentpath) + "&isvirtual=" + isVirtual.ToString() + "&field=" + HttpUtility.UrlEncode(formField) + "' >&nbsp;<img src='img/file-up.gif' border='0' alt='Eine Ebene nach oben' title='Up'></a>"
        ElseIf (onlyRootPath AndAlso Not Server.MapPath("~").Equals(parentDirectory.FullName, StringComparison.OrdinalIgnoreCase) AndAlso parentpath <> "") Then
            strBar += "<a href='DirectoryBrowser.aspx?folder=" + Utility.Base64Encode(parentpath) + "&isvirtual=" + isVirtual.ToString() + "&field=" + HttpUtility.UrlEncode(formField) + "' >&nbsp;<img src='img/file-up.gif' border='0' alt='Eine Ebene nach oben' title='Up'></a>"
        End If

        ' Shared by all three loops, so shading alternates across them and a final zero means
        ' nothing was listed.
        Dim rowCount As Integer = 0
        Dim normalColor As String
        Try
            ' A failure in the virtual-directory lookup appends its message, and the physical
            ' listing still runs.
            Try
                Dim k As Integer = 1 ''Display Virtual Directories Heading only Once...

                Dim aPath As String() = Request.Url.AbsolutePath.Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                Dim dirName As String = ""
                For Each row In aPath
                    dirName = row
                    Exit For
                Next
                Dim vDirs As New List(Of DirectoryVO)
                vDirs = GetVirtualDirectories(dirName)

                For Each vDir As DirectoryVO In vDirs

                    ' Even rows get the grey background.
                    If (rowCount Mod 2 = 0) Then
                        normalColor = "background-color:#EFEFEF"
                    Else
                        normalColor = ""
                    End If

                    If k = 1 Then
                        strList += "<span>----- " & CULabelling.getString("VirtualDirectoryMessage") + " ------------</span>"
                        k = k + 1
                    End If

                    strList += "<div style='width:400px; height:30px; line-height:30px; vertical-align:middle;" + normalColor + "'>"
                    strList += "<div style='width:390px; float:left'>"
                    ' Virtual-directory links always send isvirtual=true so the target passes the
                    ' virtual-directory check in Page_Load.
                    strList += "<a href='DirectoryBrowser.aspx?folder=" + Utility.Base64Encode(vDir.DirectoryPath) + "&isvirtual=" + "true" + "&field=" + HttpUtility.UrlEncode(formField) + "' class='actionbarlink'>"
                    strList += "<img align='bottom' src='img/class/class2.gif' border=0 />" + vDir.DirectoryName + "</a>"
                    strList += "</div>"
                    strList += "</div>" + vbCr
                    rowCount += 1
                Next
            Catch Exp As Exception
                strList += Exp.Message
            End Try

            ' The physical heading is written only when the folder has entries.
            If (parentDirectory.GetDirectories().Length > 0 Or parentDirectory.GetFiles().Length > 0) Then
                strList += "<span>----- " & CULabelling.getString("PhysicalDirectoryMessage") + " ------------</span>"
            End If

            'render sub-directory
            For Each dir As DirectoryInfo In parentDirectory.GetDirectories()
                If (rowCount Mod 2 = 0) Then
                    normalColor = "background-color:#EFEFEF"
                Else
                    normalColor = ""
                End If

                strList += "<div style='width:400px; height:30px; line-height:30px; vertical-align:middle;" + normalColor + "'>"
                strList += "<div style='width:390px; float:left'>"
                ' Subfolder links carry the current isVirtual flag, so browsing below a virtual
                ' directory keeps passing the check.
                strList += "<a href='DirectoryBrowser.aspx?folder=" + Utility.Base64Encode(dir.FullName) + "&isvirtual=" + isVirtual.ToString() + "&field=" + HttpUtility.UrlEncode(formField) + "' class='actionbarlink'>"
                strList += "<img align='bottom' src='img/class/class2.gif' border=0 />" + HttpUtility.HtmlEncode(dir.Name) + "</a>"
                strList += "</div>"
                strList += "</div>" + vbCr
                rowCount += 1
            Next
            'render files
            For Each file As FileInfo In parentDirectory.GetFiles()
                If (rowCount Mod 2 = 0) Then
                    normalColor = "background-color:#EFEFEF"
                Else
                    normalColor = ""
                End If
                strList += "<div style='width:400px; height:30px; line-height:30px; vertical-align:middle;" + normalColor + "'>"
                strList += "<div style='width:390px; float:left;'>"
                ' Files are shown as plain text with an icon, not as links.
                strList += "<span class='actionbarlink'><img align='bottom' src='img/filetype/" + GetImageTypeFilename(file.Extension) + "' border='0' >&nbsp;" + HttpUtility.HtmlEncode(file.Name) + "</span>"
                strList += "</div>"
                strList += "</div>" + vbCr
                rowCount += 1
            Next
            ' With no rows at all, the listing is replaced by this text.
            If rowCount = 0 Then
                strList = "Empty directory."
            End If
        Catch ex As Exception
            selectedFolder = String.Empty
            strList = ex.ToString()
            DevLog.Write("RetrieveFileExtended.aspx", "DirectoryBrowser.aspx.vb", "RenderAllSubDirectory", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' NoInlining keeps this method as its own stack frame rather than letting the JIT inline it.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function GetVirtualDirectories(ByVal dirName As String) As List(Of DirectoryVO)
        ' The IIS site id of the running application and the machine name identify where the
        ' virtual directories are read from.
        Dim SiteId As String = HostingEnvironment.ApplicationHost.GetSiteID()
        Return UtilDirectory.GetIISStructure(Environment.MachineName, SiteId, dirName)
    End Function

    Private Sub RenderAllDrives()
        Try
            Dim rowCount As Integer = 0
            Dim normalColor As String
            For Each drive As DriveInfo In DriveInfo.GetDrives()
                ' Drives that are not ready are skipped without using up a row, so shading stays
                ' continuous.
                If Not drive.IsReady Then
                    Continue For
                End If

                If (rowCount Mod 2 = 0) Then
                    normalColor = "background-color:#EFEFEF"
                Else
                    normalColor = ""
                End If
                strList += "<div style='width:400px; height:30px; line-height:30px; vertical-align:middle;" + normalColor + "'>"
                strList += "<div style='width:390px; float:left'>"
                ' Drive links carry no isvirtual parameter, so the target page treats them as not
                ' virtual.
                strList += "<a href='DirectoryBrowser.aspx?folder=" + Utility.Base64Encode(drive.RootDirectory.FullName) + "&field=" + HttpUtility.UrlEncode(formField) + "' class='actionbarlink'>"
                strList += "<img align='bottom' src='img/class/class1.gif' border=0 />&nbsp;" + drive.Name + "</a>"
                strList += "</div>"
                strList += "</div>" + vbCr
                rowCount += 1
            Next
            If rowCount = 0 Then
                strList = "No driver."
            End If
        Catch ex As Exception
            selectedFolder = String.Empty
            strList = ex.Message
            DevLog.Write("RetrieveFileExtended.aspx", "DirectoryBrowser.aspx.vb", "RenderAllDrives", ex.Message)
        End Try
    End Sub

    Private Sub LoadAllFileType()
        ' Strips the page name from the app-relative path and maps the rest, so icons come from
        ' img\filetype beside this page.
        Dim imageFilePhysicalFolder As String = Server.MapPath(Request.AppRelativeCurrentExecutionFilePath.Replace("DirectoryBrowser.aspx", "")) + "\img\filetype"
        If Directory.Exists(imageFilePhysicalFolder) Then
            Dim imageDir As New DirectoryInfo(imageFilePhysicalFolder)
            For Each fileInfo As FileInfo In imageDir.GetFiles()
                allImageFiles += fileInfo.Name + ","
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes every dot and looks for ",ext.gif," in allImageFiles, a case-sensitive match; ".pdf"
    ''' gives "pdf.gif" if that icon exists, and ".xyz" gives "else.gif".
    ''' </summary>
    Private Function GetImageTypeFilename(ByVal [extension] As String) As String
        '  gif
        '  html
        '  htm
        '  xml
        '  jpg
        '  tif
        '  doc
        '  avi
        '  pdf
        '  zip
        [extension] = [extension].Replace(".", "")
        If allImageFiles.IndexOf("," + [extension] + ".gif,") >= 0 Then
            Return [extension] + ".gif"
        Else
            Return "else.gif"
        End If
    End Function

End Class
