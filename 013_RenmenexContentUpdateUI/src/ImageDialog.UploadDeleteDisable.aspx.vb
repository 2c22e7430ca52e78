Imports Renmenex.ContentUpdate.UI.CUControls
Imports System
Imports System.Data
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Newtonsoft.Json

Imports Renmenex.ContentUpdate
Imports Renmenex.MessageHandler

Imports Renmenex.ContentUpdate.UI.EditorControls.ContainerEditor
Imports System.Drawing

Partial Class ImageDialog
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds a client script that points the opener's image element, the one named after
    ''' imageObj.ObjName, at a new source. When the image is deleted, or has no processed path or
    ''' file name, the script uses the upload placeholder. The script only runs its change when the
    ''' opener URL's language matches imageObj.LanguageCode, so a dialog for one language tab leaves
    ''' the other tabs alone.
    ''' </summary>
    Private Sub RefreshCloseWindow(ByVal isClose As Boolean, ByVal isDeleted As Boolean)
        Dim imgsrc As String = "img/uploadimage_de.gif"
        ' Preview mode and a 90 by 70 size are set on the image object before ProcessedSrc is read
        ' as the new source for the opener.
        If (Not isDeleted) AndAlso (Not imageObj Is Nothing) AndAlso (Not String.IsNullOrEmpty(imageObj.ProcessedPath)) AndAlso (Not String.IsNullOrEmpty(imageObj.FileName)) Then
            imageObj.Preview = True
            imageObj.Width = 90
            imageObj.Height = 70
            imgsrc = imageObj.ProcessedSrc
        End If

        ' Math.floor(Math.random() * 11) gives an integer from 0 to 10. It is appended as the rd
        ' query value, so the URL usually differs and the browser is likely to fetch the image
        ' again instead of reusing its cached copy.
        Dim jscript As String = "var rand = Math.floor(Math.random() * 11);"
        ' getQueryStringLang reads the language from the opener's URL. Comparing it with the
        ' server-side language code keeps a refresh from one language from replacing the picture
        ' shown for another.
        jscript &= "if (getQueryStringLang(opener.document.location.href) == '" & imageObj.LanguageCode & "'){"
        ' If the opener has no image element with this name, the script does nothing at all.
        jscript &= "if (opener.document.images['" & imageObj.ObjName & "'] ){"

        jscript &= "opener.document.images['" & imageObj.ObjName & "'].src = '" & imgsrc & "?rd='+rand;"

        jscript &= "}"
        jscript &= "}"
        ' Every call in this file passes False here, so the dialog stays open after the opener is
        ' refreshed.
        If isClose Then
            jscript &= "self.close();"
        End If
        ' The script is registered under the key "RefreshImageObject" with script tags added.
        ' ASP.NET ignores a second block registered with the same type and key in one request.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "RefreshImageObject", jscript, True)
    End Sub

    ''' <summary>
    ''' Clears the image's file name and legend and removes its Filename property unless that
    ''' property is both inherited and unsaved. It then records the removed file's status through
    ''' UpdateStatus_CubImage. For a non-zero language it reloads the image from storage and
    ''' refreshes the opener.
    ''' </summary>
    Protected Sub DeleteButton_Click(sender As Object, e As EventArgs)

        Dim notNodePropertyValue As Boolean
        Dim newNodePropertyValue As Boolean
        Dim delProp As CUProperty = imageObj.Properties("Filename")

        ' True only for a Filename property that is inherited and whose language type is
        ' CUTypeLanguage.
        notNodePropertyValue = (delProp.InheritanceMode = InheritanceMode.Inherit AndAlso delProp.LangType = LanguageType.CUTypeLanguage)
        newNodePropertyValue = (delProp.Id = 0) 'node has been removed the filename property but the link has not been removed, therefore, the link still can be clicked.

        Dim delImageName As String = imageObj.FileName
        imageObj.FileName = ""
        imageObj.Legend = ""
        ' DeleteProperty is skipped only when both flags hold. Example: Inherit, CUTypeLanguage
        ' and Id 0 keeps the property, while the same property with Id 5 is deleted.
        If (Not notNodePropertyValue OrElse Not newNodePropertyValue) Then
            imageObj.DeleteProperty()
        End If

        ' The name was saved at the start because FileName has already been cleared, so the status
        ' update still knows which file was removed.
        UpdateStatus_CubImage(delImageName)
        IsDeleteImageObject = True

        ' With a language code other than 0, the object is rebuilt from the ids kept on the page:
        ' webid from the query string, language from langLiteral and image id from imgIDLiteral.
        ' The dialog then shows whatever is stored after the delete.
        If imageObj.LanguageCode <> 0 Then
            imageObj = Nothing
            imageObj = New Image()
            imageObj.WebId = Request.QueryString("webid")
            imageObj.LanguageCode = Integer.Parse(langLiteral.Text)
            imageObj.Load(Convert.ToInt32(imgIDLiteral.Text))

            ' View 1 is used only for an inherited language property that already had an Id. Every
            ' other case falls back to view 0.
            If notNodePropertyValue AndAlso Not newNodePropertyValue Then
                SetView(1)
            Else
                SetView(0)
            End If

            ' The delete flag set above is cleared again here, because the reloaded object is what
            ' the dialog now works with.
            IsDeleteImageObject = False

            ' isDeleted is False, so the opener shows the reloaded image if it has a processed
            ' path and file name, and the placeholder otherwise.
            RefreshCloseWindow(False, False)
        Else
            ' With language 0 there is no reload and no opener refresh. IsDeleteImageObject stays
            ' True and the tab link is disabled.
            SetView(0)
            ChangeTabLink.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Sets Status to Deleted on the image's own relations and on the relations of every parent of
    ''' type Link or Multilinks. Nothing in this method saves those objects.
    ''' </summary>
    Private Sub ChangeRelations()

        For Each rel As Relation In imageObj.Relations
            ' Relations that are already Deleted are left untouched, so each relation ends up
            ' Deleted either way.
            If rel.Status <> RelationStatus.Deleted Then
                rel.Status = RelationStatus.Deleted
            End If
        Next

        For Each parentObj As Obj In imageObj.GetParentObjects(ObjType.Link)
            For Each rel As Relation In parentObj.Relations
                If rel.Status <> RelationStatus.Deleted Then
                    rel.Status = RelationStatus.Deleted
                End If
            Next
        Next

        For Each parentObj As Obj In imageObj.GetParentObjects(ObjType.Multilinks)
            For Each rel As Relation In parentObj.Relations
                If rel.Status <> RelationStatus.Deleted Then
                    rel.Status = RelationStatus.Deleted
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Creates an active, non-mandatory category named after the trimmed text box value, assigns it
    ''' to the current cub image and rebinds the category list. An empty box does nothing.
    ''' </summary>
    Protected Sub NewTagButton_Click(sender As Object, e As EventArgs)

        If NewTagBox.Text.Length > 0 Then

            Dim newCat As New CubImageCategory

            newCat.CategoryName = NewTagBox.Text.Trim()
            newCat.Status = True
            newCat.Mandatory = False
            newCat.Insert()
            ' ImageCategoryID is read only after Insert, so the new id must be known by then for
            ' the assignment to point at the new row.
            newCat.SetCategory(CurrentCubImageID, newCat.ImageCategoryID)

            NewTagBox.Text = ""
            BindMinorCategory()
        End If
    End Sub

    ''' <summary>
    ''' Handles the three upload modes chosen by EventBox: "upload", "overwrite", and any other
    ''' value, which stores the file under a new numbered name. Each mode writes the file through
    ''' SaveFile, records it with Insert_CubImage or Override_CubImage and marks the previous file
    ''' through UpdateStatus_CubImage. Tags are applied and view 1 is shown only when nothing
    ''' throws.
    ''' </summary>
    Protected Sub HiddenUploadButton_Click(sender As Object, e As EventArgs)
        If Not FileUpload.PostedFile Is Nothing Then
            Dim postedFile As HttpPostedFile = FileUpload.PostedFile
            ' 1024000 bytes is the default limit. A numeric MaxImageSizeInBytes setting replaces
            ' it, and a non-numeric setting restores the default, because TryParse leaves 0 in
            ' maxSize when it fails.
            Dim maxSize As Integer = 1024000
            If Utility.GetSettingValue("MaxImageSizeInBytes") <> "" Then
                If Integer.TryParse(Utility.GetSettingValue("MaxImageSizeInBytes"), maxSize) = False Then
                    maxSize = 1024000
                End If
            End If

            ' Example: with no setting, a 1,500,000 byte file is rejected. With the setting at
            ' 2048000, the same file passes.
            If postedFile.ContentLength > maxSize Then
                ErrorMessage.Text = CULabelling.getString("ImageTooBig")
                ' This exit, like the empty template path exit below, returns before
                ' RefreshCloseWindow, so the opener is not refreshed.
                Exit Sub
            End If

            If Not String.IsNullOrEmpty(postedFile.FileName) Then
                Try

                    ' Read before SaveFile overwrites imageObj.FileName, so the previous file can
                    ' still be marked afterwards.
                    Dim oldFileName As String = imageObj.Properties("filename").Value

                    Dim templatePath As String = imageObj.Properties("templatepath").Value
                    ' The file is written under Server.MapPath of this template path, so a blank
                    ' path stops the upload and leaves its message in ErrorMessage.
                    If templatePath.Trim = String.Empty Then
                        ErrorMessage.Text = (CULabelling.getString("TemplatePathIsEmpty"))
                        Exit Sub
                    Else
                        ErrorMessage.Text = String.Empty
                    End If

                    Dim fileNameOnly As String = Path.GetFileName(postedFile.FileName)
                    Dim fileNameOnlyNoneUnicode As String = Utility.ReplaceCharacter(fileNameOnly)

                    Dim filesize = postedFile.ContentLength
                    ' VB's / is floating division, so the size keeps its decimals: 153,600 bytes
                    ' gives 153.6.
                    Dim fileSizeValue As Decimal = filesize / 1000

                    Dim filetype As String
                    ' The extension is kept without its dot, so "photo.JPG" yields "JPG".
                    filetype = Path.GetExtension(postedFile.FileName)
                    If Not String.IsNullOrEmpty(filetype) Then
                        filetype = filetype.Replace(".", "")
                    End If

                    If EventBox.Value = "upload" OrElse EventBox.Value = "overwrite" Then
                        If EventBox.Value = "upload" Then
                            ' In upload mode the file goes in under a valid name. The reference
                            ' name is the character-replaced original name, and the previous file
                            ' is always marked, even when the name did not change.
                            fileNameOnlyNoneUnicode = SaveFile(UtilCommon.GetValidFilename(fileNameOnlyNoneUnicode, "img", True))

                            Insert_CubImage(fileNameOnlyNoneUnicode, Utility.ReplaceCharacter(fileNameOnly), filetype, fileSizeValue)
                            UpdateStatus_CubImage(oldFileName)
                        Else
                            'no ref filename
                            Dim refFileName As String = String.Empty
                            Dim isOverride As Boolean
                            ' Only names with non-ASCII characters go through this lookup, and an
                            ' ASCII name keeps an empty reference name. If an image with the same
                            ' reference name already exists under the template path, its stored
                            ' file name and reference name are reused, so the overwrite lands on
                            ' that file. Otherwise a new valid name is built.
                            If UtilCommon.HaveNonASCIIChar(fileNameOnlyNoneUnicode) Then

                                Dim cubImg As New CubImage
                                cubImg.LoadByReferFilePath(templatePath, fileNameOnlyNoneUnicode)
                                If Not String.IsNullOrEmpty(cubImg.FileName) Then
                                    fileNameOnlyNoneUnicode = cubImg.FileName
                                    refFileName = cubImg.ReferFileName
                                Else
                                    'get valid filename
                                    refFileName = Utility.ReplaceCharacter(fileNameOnly)
                                    fileNameOnlyNoneUnicode = UtilCommon.GetValidFilename(fileNameOnlyNoneUnicode, "file", True)
                                End If

                            End If


                            fileNameOnlyNoneUnicode = SaveFile(fileNameOnlyNoneUnicode)
                            ' Override_CubImage returns False when it updates nothing, and in that
                            ' case a new record is inserted instead.
                            isOverride = Override_CubImage(fileNameOnlyNoneUnicode, refFileName, fileSizeValue)

                            If Not isOverride Then
                                Insert_CubImage(fileNameOnlyNoneUnicode, refFileName, filetype, fileSizeValue)
                            End If

                            ' The comparison ignores case, so replacing "Logo.png" with "logo.png"
                            ' does not mark the old file.
                            If Not oldFileName.Equals(fileNameOnlyNoneUnicode, StringComparison.OrdinalIgnoreCase) Then
                                UpdateStatus_CubImage(oldFileName)
                            End If
                        End If

                    Else
                        'new file name
                        fileNameOnlyNoneUnicode = UtilCommon.GetValidFilename(fileNameOnlyNoneUnicode, "img", True)
                        ' The numbering loop always runs at least once, so even a free name gets a
                        ' number. Example: "photo.jpg" becomes "photo1.jpg", then "photo2.jpg"
                        ' while that exists in the folder. A name without a dot becomes "photo1".
                        ' Replace acts on every dot, so "a.b.jpg" becomes "a1.b1.jpg".
                        Dim tmpFileName As String = fileNameOnlyNoneUnicode
                        Dim physicalPath As String = Server.MapPath(templatePath)
                        Dim cnt As Integer = 1
                        Do
                            tmpFileName = If(fileNameOnlyNoneUnicode.Contains("."), fileNameOnlyNoneUnicode.Replace(".", cnt & "."), fileNameOnlyNoneUnicode & cnt)
                            cnt = cnt + 1
                        Loop While System.IO.File.Exists(physicalPath & tmpFileName)

                        tmpFileName = SaveFile(tmpFileName)

                        Dim newRefFile As String = String.Empty
                        ' A non-ASCII original gets a numbered reference name, using the same
                        ' scheme, until IsExistedReferFile reports it free. That check uses the
                        ' page's templatePath member, not the local value read from the image
                        ' properties.
                        If UtilCommon.HaveNonASCIIChar(fileNameOnly) Then
                            Dim strTmp = Utility.ReplaceCharacter(fileNameOnly)
                            'new file
                            Dim cubImg As New CubImage
                            cnt = 1
                            Do
                                newRefFile = If(strTmp.Contains("."), strTmp.Replace(".", cnt & "."), strTmp & cnt)
                                cnt = cnt + 1
                            Loop While cubImg.IsExistedReferFile(Me.templatePath, newRefFile)

                        Else
                            ' For an ASCII original, the reference name is the saved file name
                            ' itself.
                            newRefFile = tmpFileName
                        End If

                        Insert_CubImage(tmpFileName, newRefFile, filetype, fileSizeValue)
                        UpdateStatus_CubImage(oldFileName)
                    End If

                    ' SetUserTag relies on the FileName that SaveFile has just set on imageObj.
                    SetUserTag()
                    SetView(1)

                Catch ex As Exception
                    ' "PhysicalFileError" is the message SaveFile throws for a disallowed
                    ' extension or a failed image check, and it opens the upload error popup. Any
                    ' other message is added to ErrorMessage.
                    If ex.Message.Equals("PhysicalFileError", StringComparison.OrdinalIgnoreCase) Then
                        UploadErrorPopupPanel.Visible = True
                        UploadErrorPopup.Update()
                    Else
                        ErrorMessage.Text += ex.Message
                    End If
                End Try

            End If
            ' Runs after success, after a caught error, and also when the posted file has no name.
            RefreshCloseWindow(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Hides the upload error popup. Update is called so the update panel re-renders during a
    ''' partial postback.
    ''' </summary>
    Protected Sub btnUploadError_Click(sender As Object, e As EventArgs)
        UploadErrorPopupPanel.Visible = False
        UploadErrorPopup.Update()
    End Sub

    ''' <summary>
    ''' Only for users authenticated as "CUContact". For each of the contact's topics, a file
    ''' category with the same name and an ID above 0 gets the new image's path, which is the
    ''' template path plus file name. Topics without such a category are skipped.
    ''' </summary>
    Sub SetUserTag()
        If Identity.AuthenticationType = "CUContact" Then
            Dim con As Renmenex.Contact.Contact = New Renmenex.Contact.Contact(Identity.ContactId.ToString)

            Dim newImage As String = imageObj.Properties("templatepath").Value & imageObj.FileName
            Dim cat As FileCategory
            For Each topic As Renmenex.Contact.Topic In con.Topics

                cat = New FileCategory()
                cat.LoadByName(topic.Name)

                If cat.ID > 0 Then
                    'SetCategory: check permission
                    cat.SetCategory(newImage)
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Validates and writes the posted file under the given name in the mapped template folder,
    ''' then updates the image object from it and returns the name unchanged. The extension test
    ''' uses the uploaded file's own name, not the name passed in. Both failures throw a
    ''' FileNotFoundException with the message "PhysicalFileError", which the upload handler looks
    ''' for.
    ''' </summary>
    Private Function SaveFile(ByVal filename As String) As String

        Dim postedFile As HttpPostedFile = FileUpload.PostedFile
        Dim dir As String = Server.MapPath(imageObj.Properties("templatepath").Value)

        Dim contentType As String = postedFile.ContentType
        Dim fileType As String = Path.GetExtension(postedFile.FileName)
        Dim fileSizeValue = postedFile.ContentLength
        If FileTypeTest(fileType) = True Then
            postedFile.SaveAs(dir & filename)
            If CheckImage(dir & filename) Then

                ' The DTO is built from imageObj before its size, type, file name and legend are
                ' overwritten. It is passed at the end, together with the language code.
                Dim phyDto As New PhysicalFileDto(imageObj)

                ' CInt rounds halves to even: 153,600 bytes is 154 kb, 1,500 is 2 and 2,500 is 2.
                imageObj.Properties("size").Value = CInt(fileSizeValue / 1000)
                imageObj.Properties("filetype").Value = fileType.Replace(".", "")

                imageObj.FileName = filename

                imageObj.Properties("Legend").Value = DescriptionBox.Text

                ' Copies are created first, then a 90 by 70 processed version, and only after that
                ' are the statuses changed.
                CreateCopiesImage(filename)
                imageObj.ProcessImage(filename, 90, 70)

                ChangeAllStatus(imageObj)

                UtilCommon.ChangePublishedImagesToDeleteStatus(phyDto, imageObj.LanguageCode)

            Else
                ' A file that fails CheckImage is removed again before the error is thrown. A
                ' failure while deleting it is ignored, so the thrown error is still the marker
                ' one.
                Try
                    System.IO.File.Delete(dir & filename)
                Catch
                End Try

                Throw New IO.FileNotFoundException("PhysicalFileError")
            End If
        Else
            ' For a disallowed extension nothing is written to disk.
            Throw New IO.FileNotFoundException("PhysicalFileError")
        End If

        Return filename
    End Function

    ''' <summary>
    ''' Compares the extension, including its dot, against the five allowed image types, ignoring
    ''' its case. ".PNG" passes, while "png" without a dot and "" do not.
    ''' </summary>
    Public Function FileTypeTest(ByVal fileType As String) As Boolean
        FileTypeTest = False
        If fileType <> "" Then
            Dim i As Integer
            Dim strTypes As String = ".jpg,.jpeg,.gif,.bmp,.png"
            Dim arrTypes() As String = strTypes.Split(",".ToCharArray())
            Dim maxCount As Integer = UBound(arrTypes)
            For i = 0 To maxCount
                If arrTypes(i) = fileType.ToLower Then
                    FileTypeTest = True
                    Exit For
                End If
            Next
        End If
        Return FileTypeTest
    End Function


    ''' <summary>
    ''' Closes the last-tag-removed popup. The image close button below does the same.
    ''' </summary>
    Protected Sub LastTagOKButton_Click(sender As Object, e As EventArgs)

        LastTagRemovedPopUp.Visible = False
        LastTagRemovedPanel.Update()


    End Sub

    Protected Sub LastTagCloseImage_Click(sender As Object, e As ImageClickEventArgs)

        LastTagRemovedPopUp.Visible = False
        LastTagRemovedPanel.Update()

    End Sub

    ''' <summary>
    ''' Returns option elements for every language in Obj.Languages. The one whose Id equals
    ''' langLiteral.Text gets the selected attribute. Example: with langLiteral "2" and languages 1
    ''' and 2, only the second option is selected.
    ''' </summary>
    Function Lang() As String
        Dim result As String = ""
        Dim selected As String
        Dim LanguageObj As Obj = New Obj()

        For Each langItem As Language In LanguageObj.Languages
            selected = "" ' init, the language tab for which results are loaded

            If langLiteral.Text = CStr(langItem.Id) Then
                selected = "selected"
            End If
            result += "<option value=" & langItem.Id & " " & selected & " >" & langItem.Name & "</option>"
        Next
        Return result
    End Function


    Protected Sub DeleteableImageRepeater_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)

        ' Fills each data row with the file name, including any display reference name, the
        ' modified time and the size with two decimals. It also sets up a select command and the
        ' tooltip attributes the page reads from the cell.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim img As CubImage = DirectCast(e.Item.DataItem, CubImage)
            Dim imageNameLiteral As Literal = DirectCast(e.Item.FindControl("ImagenameLiteral"), Literal)
            Dim dateLiteral As Literal = DirectCast(e.Item.FindControl("DateLiteral"), Literal)
            Dim sizeLiteral As Literal = DirectCast(e.Item.FindControl("SizeLiteral"), Literal)

            Dim imageName As String = img.FileName
            Dim referFileName = UtilCommon.DisplayReferFilename(imageName, img.ReferFileName)
            imageNameLiteral.Text = imageName + referFileName
            dateLiteral.Text = img.Modified.ToString("dd.MM.yyyy HH:mm:ss")
            sizeLiteral.Text = img.FileSize.ToString("N2") + " kb"

            Dim selectButton As ImageButton = DirectCast(e.Item.FindControl("SelectButton"), ImageButton)

            ' Layout: name|page|sort field|sort direction|reference name. String fields are Base64
            ' encoded, so a pipe inside them cannot break the split. DeleteConfirmed_Click reads
            ' the same layout.
            selectButton.CommandArgument = String.Format("{0}|{1}|{2}|{3}|{4}", Utility.Base64Encode(imageName), pagDelete._CurrentPage, Utility.Base64Encode(pagDelete._SortField), Utility.Base64Encode(pagDelete._SortDirection), Utility.Base64Encode(referFileName))

            Dim imagerow As HtmlTableRow = DirectCast(e.Item.FindControl("imagerow"), HtmlTableRow)
            ' Clicking anywhere in the row posts back as if the select button had been pressed.
            imagerow.Attributes.Add("onclick", ClientScript.GetPostBackClientHyperlink(selectButton, "click"))


            Dim tdImgDelCol As HtmlTableCell = DirectCast(e.Item.FindControl("tdImgDelCol"), HtmlTableCell)
            Dim returnResolution As String
            ' Resolution and dpi are added only when the file can be opened as a bitmap. Any error
            ' leaves those attributes out without stopping the binding.
            If IO.File.Exists(filepath & imageName) Then
                Try
                    Dim myBitmap As Bitmap = New Bitmap(filepath + imageName)
                    tdImgDelCol.Attributes.Add("tresolution", myBitmap.Size.Width & " x " & myBitmap.Size.Height)
                    tdImgDelCol.Attributes.Add("tdpi", myBitmap.HorizontalResolution.ToString & " dpi")
                    myBitmap.Dispose()

                Catch ex As Exception

                End Try
            End If
            ' The tooltip source is produced at the tooltip size even when the file is missing
            ' from disk.
            returnResolution = imageObj.ProcessImage(imageName, TooltipImageWidth, TooltipImageHeight)

            tdImgDelCol.Attributes.Add("tsrc", returnResolution)
            tdImgDelCol.Attributes.Add("tname", imageName + referFileName)
            tdImgDelCol.Attributes.Add("tsize", sizeLiteral.Text)

        End If

        ' The header's sort links get their field names and label keys, and they keep the pager's
        ' current page, field and direction.
        If e.Item.ItemType = ListItemType.Header Then
            Dim pagRepSort As LinkButton
            Dim _CurrentPage As Integer = pagDelete._CurrentPage
            Dim _SortField As String = pagDelete._SortField
            Dim _SortDirection As String = pagDelete._SortDirection

            pagRepSort = DirectCast(e.Item.FindControl("ImagenameHeader"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "filename", _SortField, _SortDirection, "DocumentLabel")
            pagRepSort = DirectCast(e.Item.FindControl("DateHeader"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "modified", _SortField, _SortDirection, "DateLabel")
            pagRepSort = DirectCast(e.Item.FindControl("SizeHeader"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "filesize", _SortField, _SortDirection, "SizeLabel")

        End If

    End Sub

    Protected Sub SortDeleteRepeater_Click(sender As Object, e As EventArgs)
        Dim sortLinkButton As LinkButton = DirectCast(sender, LinkButton)
        DeleteViewRepeaterItemCommand(sortLinkButton)

    End Sub

    ''' <summary>
    ''' Binds rows like the delete list, and adds an enable/disable link and a details link for each
    ''' row. The header also gets a sort on "disabled" and a details caption.
    ''' </summary>
    Protected Sub repDisableImage_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)

        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim img As CubImage = DirectCast(e.Item.DataItem, CubImage)
            Dim imageNameLiteral As Literal = DirectCast(e.Item.FindControl("ltrDisableFileName"), Literal)
            Dim dateLiteral As Literal = DirectCast(e.Item.FindControl("ltrDisableDate"), Literal)
            Dim sizeLiteral As Literal = DirectCast(e.Item.FindControl("ltrDisableSize"), Literal)
            Dim enableDisableLink As LinkButton = DirectCast(e.Item.FindControl("lnkEnableDisable"), LinkButton)
            Dim detailAnchor As HtmlControls.HtmlAnchor = DirectCast(e.Item.FindControl("lnkDetail"), HtmlControls.HtmlAnchor)

            Dim imageName As String = img.FileName
            Dim referFileName = UtilCommon.DisplayReferFilename(imageName, img.ReferFileName)
            imageNameLiteral.Text = imageName + referFileName
            dateLiteral.Text = img.Modified.ToString("dd.MM.yyyy HH:mm:ss")
            sizeLiteral.Text = img.FileSize.ToString("N2") + " kb"

            ' The command name records the current state: "Disabled" for a disabled image and
            ' "Enable" for an enabled one. The confirm handlers use it to apply the opposite
            ' state.
            If img.Disabled Then
                enableDisableLink.CommandName = "Disabled"
                enableDisableLink.Text = CULabelling.getString("Disabled")
            Else
                enableDisableLink.CommandName = "Enable"
                enableDisableLink.Text = CULabelling.getString("EnabledLabel")
            End If

            ' Same five-field layout as the delete list, but with the disable pager's state.
            ' repDisableImage_ItemCommand copies it to the confirm button unchanged.
            enableDisableLink.CommandArgument = String.Format("{0}|{1}|{2}|{3}|{4}", Utility.Base64Encode(imageName), pagDisable._CurrentPage, Utility.Base64Encode(pagDisable._SortField), Utility.Base64Encode(pagDisable._SortDirection), Utility.Base64Encode(referFileName))

            detailAnchor.InnerText = CULabelling.getString("DetailsLabel")
            detailAnchor.HRef = "#"

            ' The href is "#" so the anchor does not navigate. showImageDetail gets the language
            ' and the Base64 encoded template path, file name and reference name.
            detailAnchor.Attributes.Add("onclick", String.Format("javascript:showImageDetail('{0}', '{1}', '{2}', '{3}');", langLiteral.Text, Utility.Base64Encode(img.TemplatePath), Utility.Base64Encode(imageName), Utility.Base64Encode(referFileName)))


            'set toolTip for resolution, dpi

            Dim tdImgDisCol As HtmlTableCell = DirectCast(e.Item.FindControl("tdImgDisCol"), HtmlTableCell)
            Dim returnResolution As String
            If IO.File.Exists(filepath & imageName) Then
                Try
                    Dim myBitmap As Bitmap = New Bitmap(filepath + imageName)
                    tdImgDisCol.Attributes.Add("tresolution", myBitmap.Size.Width & " x " & myBitmap.Size.Height)
                    tdImgDisCol.Attributes.Add("tdpi", myBitmap.HorizontalResolution.ToString & " dpi")
                    myBitmap.Dispose()
                    myBitmap = Nothing
                Catch ex As Exception

                End Try
            End If
            returnResolution = imageObj.ProcessImage(imageName, TooltipImageWidth, TooltipImageHeight)

            tdImgDisCol.Attributes.Add("tsrc", returnResolution)
            tdImgDisCol.Attributes.Add("tname", imageName + referFileName)
            tdImgDisCol.Attributes.Add("tsize", sizeLiteral.Text)

        End If

        If e.Item.ItemType = ListItemType.Header Then
            Dim pagRepSort As LinkButton
            Dim _CurrentPage As Integer = pagDisable._CurrentPage
            Dim _SortField As String = pagDisable._SortField
            Dim _SortDirection As String = pagDisable._SortDirection

            pagRepSort = DirectCast(e.Item.FindControl("lnkDisableImagenameHeader"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "filename", _SortField, _SortDirection, "DocumentLabel")

            pagRepSort = DirectCast(e.Item.FindControl("lnkDisableDateHeader"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "modified", _SortField, _SortDirection, "DateLabel")

            pagRepSort = DirectCast(e.Item.FindControl("lnkDisableSizeHeader"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "filesize", _SortField, _SortDirection, "SizeLabel")

            pagRepSort = DirectCast(e.Item.FindControl("lnkDisableStatus"), LinkButton)
            MakeSortItem(pagRepSort, _CurrentPage, "disabled", _SortField, _SortDirection, "Status")

            DirectCast(e.Item.FindControl("ltrDisableDetail"), Literal).Text = CULabelling.getString("DetailsLabel")
        End If

    End Sub

    ''' <summary>
    ''' A search restarts at page 0, sorted by filename ascending, and keeps the current page size.
    ''' </summary>
    Protected Sub btnDisSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InitDisableView(pagDisable._PageSize, 0, "filename", "ASC")
    End Sub

    Protected Sub SortDisableRepeater_Click(sender As Object, e As EventArgs)

        Dim sortLinkButton As LinkButton = DirectCast(sender, LinkButton)
        DisableViewRepeaterItemCommand(sortLinkButton)

    End Sub

    ''' <summary>
    ''' Removes an image the user confirmed. It archives the file, drops its categories and deletes
    ''' it from disk. It then marks any database record as unused, enabled and hidden, deletes the
    ''' resized copies and rebinds the list at the same page and sort.
    ''' </summary>
    Protected Sub DeleteConfirmed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cmArgs() As String = DeleteConfirmed.CommandArgument.Split("|"c)
        Dim imageName As String = Utility.Base64Decode2(cmArgs(0))
        Dim _CurrentPage As Integer = 0
        ' An unreadable page number leaves 0, so the list comes back on its first page.
        Integer.TryParse(cmArgs(1), _CurrentPage)

        Dim _SortField As String = Utility.Base64Decode2(cmArgs(2))
        Dim _SortDirection As String = Utility.Base64Decode2(cmArgs(3))
        Dim templatePath As String = imageObj.Properties("templatePath").Value

        ' The decoded name comes from a posted argument, so a name that resolves outside the
        ' folder, such as "..\x.jpg", only closes the popup.
        If Not IsFileInFolder(Me.filepath, imageName) Then
            MyPreviewPopuppanel.Visible = False
            Exit Sub
        End If

        Dim cubImg As New CubImage()
        cubImg.LoadByFilePath(templatePath, imageName)

        ' The FileInfo is created before the delete. Its Name is still used afterwards for the
        ' category key and the copies.
        Dim imageFile As IO.FileInfo = New IO.FileInfo(filepath & imageName)
        Dim archivePath As String = Utility.AddLastSlash(Me.filepath) & imageName

        ' ArchiveImage runs while the file still exists, and the delete comes after it.
        UtilCommon.ArchiveImage(archivePath, imageName)

        ' The categories are keyed by the template path plus file name, which is the same key
        ' SetUserTag assigns.
        FileCategory.RemoveCategories(imageObj.Properties("templatepath").Value & imageFile.Name)
        imageFile.Delete()

        ' The record is updated only when LoadByFilePath produced a positive ImageID. The copies
        ' are deleted either way.
        If cubImg.ImageID > 0 Then
            cubImg.Inused = False
            cubImg.Disabled = False
            cubImg.Hide = True
            cubImg.Update()
        End If


        'change the status of all copies images to D
        DeleteCopyImages(cubImg.SizeHistory, imageFile.Name)

        ' Rebinds with the page and sort that were carried in the command argument.
        BindDeleteView(pagDelete._PageSize, _CurrentPage, _SortField, _SortDirection)

        ViewPanel.Update()
        MyPreviewPopuppanel.Visible = False
    End Sub

    ''' <summary>
    ''' Both paths are normalised with GetFullPath, and the target must be strictly longer than the
    ''' folder and start with it, ignoring case. Example: "C:\img\" and "a.png" give true, while
    ''' "..\web.config" resolves to "C:\web.config" and gives false. Because the file name is
    ''' appended directly, a folderPath without a trailing slash gives "C:\imga.png" and false.
    ''' </summary>
    Private Function IsFileInFolder(ByVal folderPath As String, ByVal fileName As String) As Boolean
        If String.IsNullOrEmpty(folderPath) OrElse String.IsNullOrEmpty(fileName) Then
            Return False
        End If
        Dim baseDir As String = Path.GetFullPath(Utility.AddLastSlash(folderPath))
        Dim target As String = Path.GetFullPath(folderPath & fileName)
        Return target.Length > baseDir.Length AndAlso target.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function

    'delete all the copies images
    Private Sub DeleteCopyImages(sizeHistory As String, fileName As String)
        Dim copyDir As String = Me.filepath
        ' A backslash is inserted only when filepath lacks one: "D:\site\img" and "D:\site\img\"
        ' both lead to "D:\site\img\cuimgpath\".
        If Me.filepath(Me.filepath.Length - 1) <> "\"c Then

            copyDir &= "\cuimgpath\"

        Else
            copyDir &= "cuimgpath\"
        End If

        UtilCommon.DeleteCopiesImage(copyDir, sizeHistory, fileName)
    End Sub

    ''' <summary>
    ''' Makes the confirm button visible again, reloads the confirm and cancel captions and the
    ''' question text, then hides the preview popup.
    ''' </summary>
    Protected Sub btnDeleteCancel_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DeleteConfirmed.Visible = True

        DeleteConfirmed.Text = CULabelling.getString("DeleteButton")
        btnDeleteCancel.Text = CULabelling.getString("CancelButton")
        MyDeleteConfirmQuestion.InnerText = CULabelling.getString("ImageDeleteMessage")

        MyPreviewPopuppanel.Visible = False
    End Sub

    Protected Sub CloseMyPreviewPanel_Click(ByVal sender As Object, ByVal e As EventArgs)
        MyPreviewPopuppanel.Visible = False
    End Sub


    Protected Sub btnDisableClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DisablePreviewPopupPanel.Visible = False
    End Sub

    'enable and disable images
    Private Sub repDisableImage_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles repDisableImage.ItemCommand
        ' For "Enable" or "Disabled", fills the preview popup with the image, its size, resolution
        ' and dpi. It then hands the command name and argument to the confirm button, so that
        ' button acts on this row.
        Dim commandString As String = e.CommandName
        Dim argumentString As String = e.CommandArgument
        Dim imagepath As String
        If commandString.Equals("Enable") Or commandString.Equals("Disabled") Then

            Dim cmArgs() As String = argumentString.Split("|"c)
            Dim imageName As String = Utility.Base64Decode2(cmArgs(0))
            Dim referFileName As String = String.Empty
            ' An argument with only four fields leaves the reference name empty.
            If cmArgs.Length > 4 Then
                referFileName = Utility.Base64Decode2(cmArgs(4))
            End If
            imagepath = filepath & imageName

            If IO.File.Exists(imagepath) Then
                Try
                    'Get the size of the image
                    Dim myBitmap As Bitmap = New Bitmap(imagepath)
                    Dim imageFile As IO.FileInfo = New IO.FileInfo(imagepath)
                    diabledPreviewImg.ImageUrl = imageObj.ProcessImage(imageName, TooltipImageWidth, TooltipImageHeight)
                    ' This size is not formatted: 153,600 bytes shows as "153.6 kb".
                    ltrDisableSize.Text = (imageFile.Length / 1000).ToString() + " kb"
                    ltrDisableResolution.Text = myBitmap.Size.Width & " x " & myBitmap.Size.Height
                    ltrDisablePreviewDPI.Text = myBitmap.HorizontalResolution.ToString & " dpi"
                    myBitmap.Dispose()

                Catch ex As Exception

                End Try
            End If

            ltrDisableFileName.Text = imageName & referFileName

            btnDisableConfirmed.CommandName = commandString
            btnDisableConfirmed.CommandArgument = argumentString

            ' "Enable" means the image is currently enabled, so the question offers to disable it,
            ' and the reverse for "Disabled".
            If commandString.Equals("Enable") Then
                DisabledConfirmQuestion.InnerText = CULabelling.getString("ConfirmDisableImage")
                btnDisableConfirmed.Text = CULabelling.getString("Disable")
            Else
                DisabledConfirmQuestion.InnerText = CULabelling.getString("ConfirmEnableImage")
                btnDisableConfirmed.Text = CULabelling.getString("Enable")
            End If


            DisablePreviewPopupPanel.Visible = True

        End If
    End Sub

    Protected Sub lnkDisableViewPager_Click(sender As Object, e As EventArgs)
        Dim lnkViewPager As LinkButton = DirectCast(sender, LinkButton)
        DisableViewRepeaterItemCommand(lnkViewPager)
    End Sub


    ''' <summary>
    ''' Applies the toggle prepared by the item command. "Enable" stores folder status "1" and sets
    ''' Disabled to True, while "Disabled" stores "0" and sets Disabled to False. LastUser is set on
    ''' every load, but it is saved only through Update when a record with a positive ImageID
    ''' exists.
    ''' </summary>
    Protected Sub btnDisableConfirmed_Click(sender As Object, e As EventArgs)

        Dim commandString As String = btnDisableConfirmed.CommandName

        Dim cmArgs() As String = btnDisableConfirmed.CommandArgument.Split("|"c)
        Dim imageName As String = Utility.Base64Decode2(cmArgs(0))
        Dim _CurrentPage As Integer = 0
        Integer.TryParse(cmArgs(1), _CurrentPage)
        Dim _SortField As String = Utility.Base64Decode2(cmArgs(2))
        Dim _SortDirection As String = Utility.Base64Decode2(cmArgs(3))

        Dim statusObj As New Obj()
        Dim templatePath As String = imageObj.Properties("templatePath").Value

        Dim cubImg As New CubImage()
        cubImg.LoadByFilePath(templatePath, imageName)

        'update the status in cub_image_folder
        cubImg.LastUser = Utility.UserID(Request)

        If commandString.Equals("Enable") Then
            statusObj.UpdateImageStatus(folder.Name, imageName, "1")
            'update disable in cub_image table
            If cubImg.ImageID > 0 Then
                cubImg.Disabled = True
                cubImg.Update()
            End If
        ElseIf commandString.Equals("Disabled") Then
            statusObj.UpdateImageStatus(folder.Name, imageName, "0")
            'update disable in cub_image table
            If cubImg.ImageID > 0 Then
                cubImg.Disabled = False
                cubImg.Update()
            End If
        End If

        ' The disable list is rebuilt at the page and sort carried in the argument, so the user
        ' stays where they were.
        InitDisableView(pagDisable._PageSize, _CurrentPage, _SortField, _SortDirection)

        ViewPanel.Update()
        DisablePreviewPopupPanel.Visible = False

    End Sub

    Protected Sub btnDisableCancel_Click(sender As Object, e As EventArgs)
        DisablePreviewPopupPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Shows DisableTab only when the current contact's pictureDisable value converts to True. A
    ''' contact id of 0 or less, no row, a NULL value or any exception leaves the tab hidden,
    ''' because the exception is swallowed.
    ''' </summary>
    Private Sub CheckDisablePermission()
        Dim userId As Int32 = 0
        Dim isImageAccessable As Boolean = False
        userId = Identity.ContactId

        Dim connection As New SqlClient.SqlConnection
        If userId > 0 Then

            connection = New SqlClient.SqlConnection(Utility.ConnString)
            Try
                connection.Open()
                Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand("Select pictureDisable from CU_CONTACT where contact_id = @contactId", connection)
                cmd.Parameters.AddWithValue("@contactId", userId)
                Dim result As Object = cmd.ExecuteScalar()

                ' ExecuteScalar returns Nothing when there is no row and DBNull for a NULL column,
                ' and both keep the default False.
                If (Not Convert.IsDBNull(result)) And (Not result Is Nothing) Then
                    isImageAccessable = Convert.ToBoolean(result)
                End If

            Catch ex As Exception
            Finally
                ' The connection is closed only if Open succeeded, and the reference is dropped
                ' after that.
                If connection IsNot Nothing And connection.State = ConnectionState.Open Then
                    connection.Close()
                End If
                connection = Nothing
            End Try
        End If

        DisableTab.Visible = isImageAccessable

    End Sub

End Class
