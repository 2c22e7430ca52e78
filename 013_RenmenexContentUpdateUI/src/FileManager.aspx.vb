Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.IO
Imports Renmenex.Contact
Imports System.Web.UI
Imports Renmenex.WebAssets
Imports Renmenex.Utility
Imports Renmenex.Labelling
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports System.Drawing
Imports Ionic.Zip
Imports CFileInfo.ImageInfo
Imports Renmenex.ContentUpdate 


''' <summary>
''' Lets internal users browse and manage files under one of three roots: the web application
''' folder, or one of two folders read from settings. Page_Load checks the user, resolves the root
''' and the folder query value into the physical directory held in Path, and builds the toolbar HTML
''' in strBar and the listing HTML in strList for the markup to write out. The button handlers run
''' after Page_Load on a postback, so they depend on Path, strFolder, formField and seleted as
''' Page_Load left them. They act on posted checkbox values of the form "folder:name" or
''' "file:name", and most of them redirect back to the current URL so the listing is rebuilt.
''' </summary>
Public Class FileManager
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' HTML rows for every subfolder and file of the current folder, built up in Page_Load and
    ''' public so the page markup can emit it.
    ''' </summary>
    Public strList As String = String.Empty
	Public strBar As String = String.Empty
	Public strFolder As String = String.Empty
    Public formField As String = String.Empty

    Dim pathLabel As HtmlContainerControl
    ''' <summary>
    ''' Physical directory being shown; every handler joins the posted item names onto it.
    ''' </summary>
    Dim Path As String = String.Empty
    Dim MaskLanguage As String = String.Empty
    Public CULabelling As Labelling.Labelling

    ''' <summary>
    ''' All posted Selected values as one comma-joined string, always ending in a comma when not
    ''' empty, used to re-check boxes and to decide whether Zip, UnZip and Move have anything to do.
    ''' </summary>
    Dim seleted As String = String.Empty
    ''' <summary>
    ''' Comma-delimited names of the available type icons, starting and ending with a comma so
    ''' GetImageTypeFilename can search for ",ext.gif," without matching part of a name.
    ''' </summary>
    Dim allImageFiles As String = ","

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim CurUser As New User
        Dim UserID As Integer

        UserID = Identity.ContactId
        CurUser.Load(UserID)

        ' Users who are not internal get only the permission panel, and the rest of the load,
        ' including the listing, is skipped.
        If CurUser.Internal = False Then
            MainPanel.Visible = False
            PermissionPanel.Visible = True
            Exit Sub
        Else
            MainPanel.Visible = True
            PermissionPanel.Visible = False
        End If

        ' The icon folder sits beside this page; for example, icons "pdf.gif" and "zip.gif" turn
        ' the list into ",pdf.gif,zip.gif,".
        Dim imagePath As String = Server.MapPath(Request.AppRelativeCurrentExecutionFilePath.Replace("FileManager.aspx", "")) & "\img\filetype"
        If System.IO.Directory.Exists(imagePath) = True Then
            Dim dirImage As New System.IO.DirectoryInfo(imagePath)
            For Each imageFile As System.IO.FileInfo In dirImage.GetFiles()
                allImageFiles &= imageFile.Name & ","
            Next

        End If

        ' "0" stays the language when reading the user's UI language throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Labelling.Labelling(MaskLanguage)

        ' Labels and the hidden new-item inputs are set only on the first request; view state
        ' carries them over postbacks.
        If Not IsPostBack Then
            Labelling()

            NewFolderDiv.Visible = False
            NewFileDiv.Visible = False
        End If

        ' Checkboxes sharing the name Selected arrive joined by commas, e.g.
        ' "folder:img,file:a.txt"; the trailing comma added here lets the listing test for
        ' ":name," against the last entry too.
        seleted = IIf(Request.Form("Selected") = Nothing, "", Request.Form("Selected"))
        If seleted <> "" Then
            If seleted.EndsWith(",") = False Then seleted &= ","
        End If

        Dim rootdir As String = IIf(Request.QueryString("root") = Nothing, "", Request.QueryString("root"))
        Dim action As String = IIf(Request.QueryString("action") = Nothing, "", Request.QueryString("action"))
        formField = IIf(Request.QueryString("field") = Nothing, "", Request.QueryString("field"))

        strFolder = CStr(IIf(Request.QueryString("folder") = Nothing, "", Request.QueryString("folder")))

        Dim infoPath As String

        ' The folder is forced to start and end with a slash, e.g. "docs" becomes "/docs/", and
        ' any ".." segment resets it to the root so the listing cannot climb above the chosen
        ' root.
        strFolder = Utility.AddLastSlash(Utility.AddFirstSlash(strFolder))
        If Array.IndexOf(strFolder.Replace("\", "/").Split("/"c), "..") >= 0 Then strFolder = "/"

        ' Settings roots are concatenated with the folder and slashes flipped to backslashes; any
        ' other root value maps the folder under the web application. infoPath is the prefix shown
        ' in the path legend.
        If rootdir.ToLower = "publicpath" Then
            Path = (Utility.GetSettingValue("CUPublicPath") + strFolder).Replace("/", "\")
            infoPath = "{PublicRoot} "
        ElseIf rootdir.ToLower = "toolpath" Then
            Path = (Utility.GetSettingValue("ToolPath") + strFolder).Replace("/", "\")
            infoPath = "{ToolRoot} "
        Else
            Path = Server.MapPath("~" + strFolder)
            infoPath = "{WebRoot} "
        End If

        pathLabel = DirectCast(Page.FindControl("BrowsePathLegend"), HtmlContainerControl)
        pathLabel.InnerText = infoPath + strFolder


        ' The name input for a new folder or file appears only while no name for it has been
        ' posted yet.
        If action = "addnew" Then
            'New Folder
            If Request.QueryString("new") = "folder" And Request.Form("newfolder") = "" Then
                NewFolderDiv.Visible = True
            End If
            'New File
            If Request.QueryString("new") = "file" And Request.Form("newfile") = "" Then
                NewFileDiv.Visible = True
            End If
        End If
        Dim upLink As String = String.Empty
        ' The parent folder is cut after the second-to-last slash: for "/docs/img/" (length 10)
        ' the search from position 9 finds the slash at 6, giving "/docs/". At the root upLink
        ' stays empty.
        If strFolder <> "/" Then
            upLink = Left(strFolder, InStrRev(strFolder, "/", Len(strFolder) - 1)) 'InstrRev returns the position of the last occurance of a chr.
        End If


        strBar &= "<a href='FileManager.aspx'>Web root</a>&nbsp;"
        ' The public and tool root links appear only when their setting is not empty.
        If Utility.GetSettingValue("CUPublicPath") <> "" Then
            strBar &= "|&nbsp;<a href='FileManager.aspx?root=publicpath'>Public root</a>&nbsp;"
        End If
        If Utility.GetSettingValue("ToolPath") <> "" Then
            strBar &= "|&nbsp;<a href='FileManager.aspx?root=toolpath'>Tool root</a>"
        End If

        strBar &= "<br>"
        ' Query values are URL-encoded and then HTML-encoded because they sit inside single-quoted
        ' href attributes.
        strBar &= "<a href='FileManager.aspx?root=" & EncodeQueryValue(rootdir) & "&action=" & EncodeQueryValue(action) & "&folder=" & EncodeQueryValue(upLink) & "' > <img src='img/file-up.gif' border='0' alt='Eine Ebene nach oben' title='Up'></a> "
        strBar &= "<a href='FileManager.aspx?root=" & EncodeQueryValue(rootdir) & "&action=addnew&folder=" & EncodeQueryValue(strFolder) & "&new=folder' ><img src='img/file-newfolder.gif' border='0' alt='Neuer Folder' title='New folder'></a> "
        strBar &= "<a href='FileManager.aspx?root=" & EncodeQueryValue(rootdir) & "&action=addnew&folder=" & EncodeQueryValue(strFolder) & "&new=file' ><img src='img/file-newfile.gif' border='0' alt='Neues File' title='New file'> </a>"

        Dim oFolder As New DirectoryInfo(Path)
        ' One counter runs across both the folder and file loops, so the row shading keeps
        ' alternating from the last folder into the first file.
        Dim odd As Integer = 0
        Dim backgroundColor As String
        For Each oFile1 As DirectoryInfo In oFolder.GetDirectories()
            If odd Mod 2 = 0 Then
                backgroundColor = "background-color:#EFEFEF"
            Else
                backgroundColor = ""
            End If

            Dim strChecked As String = ""
            ' A folder row is checked when the posted selection contains ":name,"; the test
            ' ignores the folder or file prefix.
            If seleted.IndexOf(":" & oFile1.Name & ",") >= 0 Then
                strChecked = " checked='checked' "
            End If

            strList &= "<div style='width:700px; height:30px; line-height:30px; vertical-align:middle;" & backgroundColor & "'>"
                strList &= "<div style='width:350px; float:left'>"
                    strList &= "<input type='checkbox' name='Selected' value='folder:" & HtmlText(oFile1.Name) & "'" & strChecked & "/>"
                    strList &= "<a href='FileManager.aspx?root=" & EncodeQueryValue(rootdir) & "&action=" & EncodeQueryValue(action) & "&folder=" & EncodeQueryValue(strFolder & oFile1.Name) & "' class='actionbarlink'>"
                    strList &= "<img align='bottom' src='img/class/class2.gif' border=0 />" & HtmlText(oFile1.Name) & "</a>"
                strList &= "</div>"

                strList &= "<div style='width:100px; float:left; vertical-align:middle; text-align:right'>"
                    ' Counts only the immediate subfolders and files, not their contents.
                    strList &= oFile1.GetDirectories().Length + oFile1.GetFiles().Length & " objects"
                strList &= "</div>"

                strList &= "<div style='width:150px; float:left; vertical-align:middle; text-align:right'>"
                    strList &= oFile1.LastWriteTime.ToString("dd.MM.yyyy - HH:mm:ss")
                strList &= "</div>"

                strList &= "<div style='width:50px; float:left; text-align:right;'>"
                    strList &= "&nbsp;"
                strList &= "</div>"
                strList &= "<div style='width:50px; float:left; text-align:right;'>"
                    strList &= "&nbsp;"
                strList &= "</div>"
            strList &= "</div>" & vbCr
            odd += 1
        Next

        ' Both labels are looked up once and reused in every file row.
        Dim strEdit As String = CULabelling.getString("EditButton")
        Dim strDownload As String = CULabelling.getString("DownloadLabel")
        For Each oFile2 As FileInfo In oFolder.GetFiles()
            If odd Mod 2 = 0 Then
                backgroundColor = "background-color:#EFEFEF"
            Else
                backgroundColor = ""
            End If

            Dim strChecked As String = ""
            If seleted.IndexOf(":" & oFile2.Name & ",") >= 0 Then
                strChecked = " checked='checked' "
            End If

            strList &= "<div style='width:700px; height:30px; line-height:30px; vertical-align:middle;" & backgroundColor & "'>"
                strList &= "<div style='width:350px; float:left; height:30px; line-height:30px;'>"
                    strList &= "<input type='checkbox' name='Selected' value='file:" & HtmlText(oFile2.Name) & "'" & strChecked & "/>"
                    ' Folder rows link into the folder, while file rows are plain text with an
                    ' icon chosen by extension.
                    strList &= "<span class='actionbarlink'><img align='bottom' src='img/filetype/" & GetImageTypeFilename(oFile2.Extension) & "' border='0' >" & HtmlText(oFile2.Name) & "</span>"
                strList &= "</div>"

                strList &= "<div style='width:100px; float:left; text-align:right;'>"
                    ' Size is shown in KB rounded to two places, e.g. 1536 bytes gives 1.5 and
                    ' prints "1.50 KB".
                    strList &= String.Format("{0:##,###,##0.00} KB", Math.Round(oFile2.Length / 1024.0, 2))
                strList &= "</div>"

                strList &= "<div style='width:150px; float:left; text-align:right;'>"
                    strList &= oFile2.LastWriteTime.ToString("dd.MM.yyyy - HH:mm:ss")
                strList &= "</div>"

                strList &= "<div style='width:50px; float:left; text-align:right;'>"
                    ' The editor and download links carry the full physical path Base64-encoded;
                    ' the download value is also URL-encoded because Base64 output can contain
                    ' "+", "/" and "=".
                    strList &= "<a href='editor.aspx?path=" & Utility.Base64Encode(oFile2.FullName) & "' target='blank'><img align='bottom' src='img/file-edit.gif' border=0 alt='" & strEdit & "' title='" & strEdit & "'/></a>"
                strList &= "</div>"

                strList &= "<div style='width:50px; float:left; text-align:right;'>"
                    strList &= "<a href='DownloadFile.aspx?encode=1&filename=" & Server.UrlEncode(Utility.Base64Encode(oFile2.FullName)) & "'><img align='bottom' src='img/file-download.gif' border=0 alt='" & strDownload & "' title='" & strDownload & "'/></a>"
                strList &= "</div>"
            strList &= "</div>" & vbCr
            odd += 1
        Next

        ' An empty folder still yields a non-empty listing string.
        If oFolder.GetDirectories().Length = 0 And oFolder.GetFiles().Length = 0 Then
            strList &= "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' Fills the control texts from the labelling service in the user's language; Page_Load calls
    ''' it only on the first request.
    ''' </summary>
    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("FileManagerLabel")
        TabLiteral.Text = CULabelling.getString("BrowseLabel")
        ' Shows the current server time.
        ContainerInfoPanel.InnerText = Date.Now

        NewFolderButton.Text = CULabelling.getString("OKButton")
        ' Suggested default names for the new-folder and new-file inputs.
        NewFolderTextBox.Text = "New_Folder"

        NewFileButton.Text = CULabelling.getString("OKButton")
        NewFileTextBox.Text = "New_File.html"

        DeleteLiteral.Text = CULabelling.getString("ConfirmDeleteLabel")
        DeleteButton.Text = CULabelling.getString("DeleteButton")
        UploadButton.Text = CULabelling.getString("UploadButton")
        UploadLiteral.Text = CULabelling.getString("SelectFilesLabel")
        ExistedFilenameLiteral.Text = CULabelling.getString("ExistingFileNameLabel")
        ZipCaptionLiteral.Text = CULabelling.getString("ZipCaption")
        ZipButton.Text = CULabelling.getString("ZipButton")
        ZipCancelButton.Text = CULabelling.getString("CancelButton")
        UnZipCaptionLiteral.Text = CULabelling.getString("UnZipCaption")
        UnZipButton.Text = CULabelling.getString("UnZipButton")
        UnZipOverwriteLiteral.Text = CULabelling.getString("ExistedFileQuestion")

        MoveOverwriteLiteral.Text = CULabelling.getString("ExistedFileQuestion")
        MoveCaptionLiteral.Text = CULabelling.getString("MoveFileCaption")
        MoveButton.Text = CULabelling.getString("MoveFileButton")
    End Sub

    ''' <summary>
    ''' The redirect keeps root, folder and field but drops action, so the page comes back with the
    ''' new-folder input hidden again.
    ''' </summary>
    Private Sub NewFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFolderButton.Click
        Directory.CreateDirectory(Path & "\" & NewFolderTextBox.Text)
        Response.Redirect("FileManager.aspx?root=" & Server.UrlEncode(Request.QueryString("root")) & "&folder=" & Server.UrlEncode(strFolder) & "&field=" & Server.UrlEncode(formField))
    End Sub

    ''' <summary>
    ''' A name with directory parts, ".", or ".." is rejected by IsPlainName and the handler then
    ''' ends with no redirect; File.Create truncates an existing file of the same name.
    ''' </summary>
    Private Sub NewFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFileButton.Click
        Dim oFile As FileStream
        If Not IsPlainName(NewFileTextBox.Text) Then Exit Sub
        oFile = System.IO.File.Create(Path & "\" & NewFileTextBox.Text)
        oFile.Close()
        Response.Redirect("FileManager.aspx?root=" & Server.UrlEncode(Request.QueryString("root")) & "&folder=" & Server.UrlEncode(strFolder) & "&field=" & Server.UrlEncode(formField))
    End Sub

    ''' <summary>
    ''' Each entry is split on ":" into its kind and name; folders are deleted with all their
    ''' contents, and names that IsPlainName rejects are skipped.
    ''' </summary>
    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Dim seleteds As String() = GetSelectedItems()
        For Each s As String In seleteds
            Dim items As String() = s.Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            If Not IsPlainName(items(1)) Then Continue For
            If items(0) = "folder" Then
                Directory.Delete(Utility.AddLastSlash(Path) & items(1), True)
            ElseIf items(0) = "file" Then
                System.IO.File.Delete(Utility.AddLastSlash(Path) & items(1))
            End If
        Next

        Response.Redirect(Request.Url.AbsoluteUri.ToString)
    End Sub

    ''' <summary>
    ''' With no new name and the overwrite option (or none), the client's file name is used, reduced
    ''' by FileInfo.Name to its last part because some browsers send a full path; any other option
    ''' with an empty new name saves nothing. SaveAs replaces an existing file of that name.
    ''' </summary>
    Protected Sub UploadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UploadButton.Click
        If FileUpload.PostedFile IsNot Nothing Then
            Dim myFile As System.Web.HttpPostedFile = FileUpload.PostedFile
            Dim newName As String = IIf(Request.Form("NewName") = Nothing, "", Request.Form("NewName")).ToString
            Dim uploadOption As String = IIf(Request.Form("UploadOption") = Nothing, "", Request.Form("UploadOption")).ToString

            If newName = "" And (uploadOption.ToLower = "overwrite" Or uploadOption.ToLower = "") Then
                newName = myFile.FileName
                Dim fi As New FileInfo(newName)
                newName = fi.Name
            End If
            If Not newName = "" AndAlso IsPlainName(newName) Then
                myFile.SaveAs(Utility.AddLastSlash(Path) + newName)
                Response.Redirect(Request.Url.AbsoluteUri.ToString)
            End If
        End If
	End Sub
#Region "Zip"
    ''' <summary>
    ''' Shows the zip panel with the total size of the selection, where folders are summed
    ''' recursively by GetDirSize; with nothing selected the panel stays hidden.
    ''' </summary>
    Protected Sub ShowZip_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ShowZip.Click
        If seleted <> "" Then
            Me.ZipPanel.Visible = True
            Dim zipSize As Long = 0
            Dim seleteds As String() = GetSelectedItems()
            For Each s As String In seleteds
                Dim items As String() = s.Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                If items(0) = "folder" Then
                    zipSize += GetDirSize(Utility.AddLastSlash(Path) & items(1))
                ElseIf items(0) = "file" Then
                    Dim fi As New System.IO.FileInfo(Utility.AddLastSlash(Path) & items(1))
                    zipSize += fi.Length
                End If
            Next
            ZipInfoLiteral.Text = CULabelling.getString("ZipFileSizeLabel") + " " + String.Format("{0:##,###,##0.00} KB", Math.Round(zipSize / 1024.0, 2))
        End If
    End Sub

    Protected Sub ZipCancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ZipCancelButton.Click
        ZipPanel.Visible = False
        Me.ZipInfoLiteral.Text = ""
    End Sub

    ''' <summary>
    ''' The archive gets a plain name posted from the form and is written into the current folder;
    ''' success ends in a redirect, otherwise the zip panel is hidden and cleared.
    ''' </summary>
    Protected Sub ZipButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ZipButton.Click
        Dim zipFileName As String = CStr(IIf(Request.Form("ZipFileName") = Nothing, "", Request.Form("ZipFileName")))
        If seleted <> "" And zipFileName <> "" AndAlso IsPlainName(zipFileName) Then
            Dim SerParentPath As String = IIf(Path.EndsWith("\"), Path, Path + "\")
            ' Folders go in under their own name as an archive folder, files at the archive root;
            ' Save writes through the stream opened on SerParentPath plus the chosen name.
            Using zip1 As ZipFile = New ZipFile(zipFileName)
                Dim seleteds As String() = GetSelectedItems()
                For Each s As String In seleteds
                    Dim items As String() = s.Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                    If items(0) = "folder" Then
                        zip1.AddDirectory(SerParentPath + items(1), items(1))
                    ElseIf items(0) = "file" Then
                        zip1.AddFile(SerParentPath + items(1), "")
                    End If
                Next
                Using fs1 As Stream = System.IO.File.Create(SerParentPath + zipFileName)
                    zip1.Save(fs1)
                End Using
            End Using

            Response.Redirect(Request.Url.AbsoluteUri.ToString)
        End If
        ZipPanel.Visible = False
        Me.ZipInfoLiteral.Text = ""
    End Sub

    ''' <summary>
    ''' Only entries marked as files are opened as archives and extracted into the current folder.
    ''' UnZipOption "1" overwrites existing files silently; any other value, "2" by default, leaves
    ''' them in place.
    ''' </summary>
    Protected Sub UnZipButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UnZipButton.Click
        If seleted <> "" Then
            Dim SerParentPath As String = IIf(Path.EndsWith("\"), Path, Path + "\")
            Dim seleteds As String() = GetSelectedItems()
            Dim overWriteOption As String = IIf(Request.Form("UnZipOption") = Nothing, "2", Request.Form("UnZipOption")).ToString
            For Each s As String In seleteds
                Dim items As String() = s.Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                If items(0) = "file" Then
                    ' An exception from one archive is swallowed, so a file that is not a readable
                    ' zip does not stop the rest of the selection.
                    Try
                        Using zip1 As ZipFile = ZipFile.Read(SerParentPath & items(1))
                            zip1.ExtractAll(SerParentPath, IIf(overWriteOption = "1", ExtractExistingFileAction.OverwriteSilently, ExtractExistingFileAction.DoNotOverwrite))
                        End Using
                    Catch ex As Exception
                    End Try
                End If
            Next
            Response.Redirect(Request.Url.AbsoluteUri.ToString)
        End If
    End Sub
#End Region

#Region "Move"
    ''' <summary>
    ''' The destination arrives Base64-encoded and gets a trailing backslash. Each target path must
    ''' pass DownloadFile.IsInFolder against the web, public and tool roots or the item is skipped.
    ''' </summary>
    Protected Sub MoveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MoveButton.Click
        Dim moveDestination As String = CStr(IIf(Request.Form("MoveDestination") = Nothing, "", Request.Form("MoveDestination")))
        moveDestination = Utility.Base64Decode2(moveDestination)
        moveDestination = IIf(moveDestination = "" OrElse moveDestination.EndsWith("\"), moveDestination, moveDestination + "\")
        If seleted <> "" And moveDestination <> "" Then
            Dim SerParentPath As String = IIf(Path.EndsWith("\"), Path, Path + "\")
            Dim seleteds As String() = GetSelectedItems()
            Dim overWriteOption As String = IIf(Request.Form("MoveOption") = Nothing, "2", Request.Form("MoveOption")).ToString
            For Each s As String In seleteds
                Dim items As String() = s.Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                If Not DownloadFile.IsInFolder(moveDestination + items(1), Server.MapPath("~/"), Utility.GetSettingValue("CUPublicPath"), Utility.GetSettingValue("ToolPath")) Then Continue For
                If items(0) = "folder" Then
                    ' With MoveOption "1" an existing target is deleted and then replaced;
                    ' otherwise an existing target is left alone and the item stays where it was.
                    If System.IO.Directory.Exists(moveDestination + items(1)) And overWriteOption = "1" Then
                        System.IO.Directory.Delete(moveDestination + items(1), True)
                        System.IO.Directory.Move(Utility.AddLastSlash(Path) & items(1), moveDestination + items(1))
                    ElseIf Not System.IO.Directory.Exists(moveDestination + items(1)) Then
                        System.IO.Directory.Move(Utility.AddLastSlash(Path) & items(1), moveDestination + items(1))
                    End If
                ElseIf items(0) = "file" Then
                    If System.IO.File.Exists(moveDestination + items(1)) And overWriteOption = "1" Then
                        System.IO.File.Delete(moveDestination + items(1))
                        System.IO.File.Move(Utility.AddLastSlash(Path) & items(1), moveDestination + items(1))
                    ElseIf Not System.IO.File.Exists(moveDestination + items(1)) Then
                        System.IO.File.Move(Utility.AddLastSlash(Path) & items(1), moveDestination + items(1))
                    End If
                End If
            Next
            Response.Redirect(Request.Url.AbsoluteUri.ToString)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sums file lengths recursively through every subfolder, e.g. a folder with a 100-byte file
    ''' and a subfolder holding a 50-byte file gives 150.
    ''' </summary>
    Public Shared Function GetDirSize(ByVal d As DirectoryInfo) As Long
        Dim Size As Long = 0
        Dim fis() As FileInfo = d.GetFiles()
        Dim fi As FileInfo
        For Each fi In fis
            Size += fi.Length
        Next

        Dim dis() As DirectoryInfo = d.GetDirectories()
        Dim di As DirectoryInfo
        For Each di In dis
            Size += GetDirSize(di)
        Next
        Return (Size)
    End Function

    ''' <summary>
    ''' Overload taking a path, used when sizing a selected folder by name.
    ''' </summary>
    Public Shared Function GetDirSize(ByVal dPath As String) As Long
        Return GetDirSize(New IO.DirectoryInfo(dPath))
    End Function

    ''' <summary>
    ''' ".pdf" becomes "pdf" and matches ",pdf.gif," in allImageFiles; without a match, or if the
    ''' case differs, the generic "else.gif" is used.
    ''' </summary>
    Private Function GetImageTypeFilename(ByVal extension As String) As String
        extension = extension.Replace(".", "")
        If allImageFiles.IndexOf("," & extension & ".gif,") >= 0 Then
            Return extension & ".gif"
        Else
            Return "else.gif"
        End If
    End Function

    ''' <summary>
    ''' Adds encoding of the apostrophe to HtmlEncode because the generated attributes use single
    ''' quotes.
    ''' </summary>
    Private Function HtmlText(ByVal value As String) As String
        Return Server.HtmlEncode(value).Replace("'", "&#39;")
    End Function

    Private Function EncodeQueryValue(ByVal value As String) As String
        Return HtmlText(Server.UrlEncode(value))
    End Function

    ''' <summary>
    ''' GetValues returns each checked box as its own entry; when none is checked it returns
    ''' Nothing, turned here into an empty array so callers' loops run zero times.
    ''' </summary>
    Private Function GetSelectedItems() As String()
        Dim values As String() = Request.Form.GetValues("Selected")
        If values Is Nothing Then Return New String() {}
        Return values
    End Function

    ''' <summary>
    ''' A name passes only if GetFileName leaves it unchanged, so "a\b.txt" (reduced to "b.txt")
    ''' fails; "." and ".." are refused on their own.
    ''' </summary>
    Private Function IsPlainName(ByVal name As String) As Boolean
        Return name = IO.Path.GetFileName(name) AndAlso name <> "." AndAlso name <> ".."
    End Function
End Class
