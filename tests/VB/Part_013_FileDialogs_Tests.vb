Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the Ändern tab of the file dialog (fileupload.aspx) and of the image dialog (ImageDialog.aspx) with the
''' administrator's login: a file's description and, in the database store, its name; new tags and categories (CU
''' settings FileCategories and ImageCategories: 1 tags, 2 mandatory categories beside them, set through CUSettings.aspx
''' and turned off again); an image disabled and enabled again in the disable list. Each object has its own folder of
''' the CU application; the database is the started stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_FileDialogs_Tests

    Private Shared Function P(name As String, value As Object) As SqlParameter
        Return New SqlParameter(name, value)
    End Function

    ''' <summary>A new object of the class on the start page (3) with its own template path /ContentUpdate/fd_[tag]/
    ''' (the folder made), in the database store where store is "1"; returns (object id, template path, tag).</summary>
    Private Shared Function NewObject(classId As Integer, Optional store As String = "") As Tuple(Of Integer, String, String)
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", P("@n", "fd" & tag), P("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @o, 1, 1, 1)", P("@o", id))
        Dim templatePath = "/ContentUpdate/fd_" & tag & "/"
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 25, 0, @t), (@o, 4, 0, @t)", P("@o", id), P("@t", templatePath))
        If store <> "" Then Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 336, 0, @s)", P("@o", id), P("@s", store))
        Dim webpath = CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")).TrimEnd("/"c)
        IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetDirectoryName(webpath), "ContentUpdate", "fd_" & tag))
        Return Tuple.Create(id, templatePath, tag)
    End Function

    ''' <summary>The multipart postback of the page's form with a file in the file input fileField.</summary>
    Private Shared Function Upload(client As HttpClient, page As String, fields As Dictionary(Of String, String), fileField As String, fileName As String, content As Byte()) As String
        Dim body As New MultipartFormDataContent
        For Each f In fields
            body.Add(New StringContent(f.Value), f.Key)
        Next
        body.Add(New ByteArrayContent(content), fileField, fileName)
        Return Html(client.PostAsync(Tool & page, body).Result)
    End Function

    Private Shared Function Png() As Byte()
        Using bitmap As New Drawing.Bitmap(40, 30), stream As New IO.MemoryStream
            bitmap.Save(stream, Drawing.Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>An image object whose dialog has uploaded photo.png; returns (object id, template path, tag, dialog url).</summary>
    Private Shared Function NewImage(client As HttpClient) As Tuple(Of Integer, String, String, String)
        Dim image = NewObject(6)
        Dim url = "ImageDialog.aspx?image_id=" & image.Item1 & "&lang=0&webid=2"
        Upload(client, url, Form(Html(Send(client, url)), "EventBox", "upload", "HiddenUploadButton", "x"), "FileUpload", "photo.png", Png())
        Return Tuple.Create(image.Item1, image.Item2, image.Item3, url)
    End Function

    Private Shared Function Prop(objId As Integer, name As String) As String
        Return CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id WHERE v.obj_id = @o AND f.propertyname = @n",
                           P("@o", objId), P("@n", name)))
    End Function

    ''' <summary>The CU setting, stored through CUSettings.aspx, which renews the back end's cached settings.</summary>
    Private Shared Sub Setting(key As String, value As String)
        Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = @k", P("@k", key))
        Dim client = Admin()
        Dim settings = Html(Send(client, "CUSettings.aspx", Form(Html(Send(client, "CUSettings.aspx")), "btnInsertEntry", "x")))
        Send(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", key, "txtInsValue", value, "btnSave", "x"))
    End Sub

    ''' <summary>The repeater item (its name prefix) whose label shows the text.</summary>
    Private Shared Function Item(page As String, repeater As String, text As String) As String
        Return Regex.Match(page, "<span id=""(" & repeater & "_ctl\d+)_CatLabel[^""]*"">" & text & "</span>").Groups(1).Value.Replace("_", "$")
    End Function

    ''' <summary>In the database store the Ändern tab renames the file (store, file row and object), after refusing the
    ''' name of another file of its folder; the description is saved with it, by "Save & close", whose script hands the
    ''' name to the opener through the dialog's refreshOpener and closes; the saved message shows only then.</summary>
    <Fact>
    Public Sub The_change_tab_saves_the_description_and_in_the_database_store_a_name_no_other_file_has()
        Dim client = Admin()
        Dim file = NewObject(9, "1")
        Dim url = "fileupload.aspx?image_id=" & file.Item1
        For Each name In {"other.pdf", "doc.pdf"}
            Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", name, Text.Encoding.UTF8.GetBytes("%PDF " & name))
        Next
        Dim page = Html(Send(client, url, Form(Html(Send(client, url)), "__EVENTTARGET", "ChangeTabLink")))

        page = Html(Send(client, url, Form(page, "FilenameBox", "other", "Legend", "Prospekt", "SaveButton", "x")))
        Assert.Contains("besteht schon", Regex.Match(page, "<span id=""message"">[^<]*").Value)
        Assert.Equal("doc.pdf", Prop(file.Item1, "Filename"))
        Assert.DoesNotContain("id=""MessageText""", page)
        Assert.DoesNotContain("id=""DeleteOKButton""", page)

        Dim saved = Html(Send(client, url, Form(page, "FilenameBox", "renamed", "Legend", "Prospekt", "btnSaveClose", "x")))
        Assert.Matches("(?s)function refreshOpener\(.*refreshOpener\('renamed\.pdf'\); self\.close\(\);", saved)
        Assert.Contains("<span id=""Validation""><span id=""MessageText"">", saved)
        Assert.Equal("renamed.pdf", Prop(file.Item1, "Filename"))
        Assert.Equal("Prospekt", Prop(file.Item1, "Legend"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM documentstore WHERE path = @t AND filename = 'renamed.pdf'", P("@t", file.Item2))))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE templatepath = @t AND filename = 'renamed.pdf' AND fk_DocumentStore_id > 0", P("@t", file.Item2))))
    End Sub

    ''' <summary>With the CU setting PDFBrowser 1 a PDF's browser box, once ticked, offers download and print: all three are
    ''' stored and shown ticked again; a file that is no PDF gets no boxes, nor does any file without the setting.</summary>
    <Fact>
    Public Sub With_PDFBrowser_1_the_PDF_options_are_stored_and_shown_again()
        Dim client = Admin()
        Dim file = NewObject(9)
        Dim url = "fileupload.aspx?image_id=" & file.Item1
        Dim boxes = Function(page As String) String.Join(",", Regex.Matches(page, "<input id=""cbkPDF(\w+)""([^>]*)>").Cast(Of Match)().
                        Select(Function(m) m.Groups(1).Value & If(m.Groups(2).Value.Contains("checked=""checked"""), " checked", "")))
        Setting("PDFBrowser", "1")
        Try
            Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", "liste.txt", Text.Encoding.UTF8.GetBytes("keine PDF"))
            Assert.Equal("", boxes(Html(Send(client, url))))
            Dim page = Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", "plan.pdf", Text.Encoding.UTF8.GetBytes("%PDF plan"))
            Assert.Equal("Browser", boxes(page))
            page = Html(Send(client, url, Form(page, "__EVENTTARGET", "cbkPDFBrowser", "cbkPDFBrowser", "on")))
            Assert.Equal("Browser checked,Download,Print", boxes(page))
            Html(Send(client, url, Form(page, "cbkPDFBrowser", "on", "cbkPDFDownload", "on", "cbkPDFPrint", "on", "SaveButton", "x")))
            Assert.Equal("true|1|1", Prop(file.Item1, "UsePDFBrowser") & "|" & Prop(file.Item1, "PDFAllowDownload") & "|" & Prop(file.Item1, "PDFAllowPrint"))
            Assert.Equal("Browser checked,Download checked,Print checked", boxes(Html(Send(client, url))))
        Finally
            Setting("PDFBrowser", "0")
        End Try
        Assert.Equal("", boxes(Html(Send(client, url))))
    End Sub

    ''' <summary>Opened from a wysiwyg field (link_file) whose file list already holds a file, the file dialog shows
    ''' that file's name box on its first load, with no file name given.</summary>
    <Fact>
    Public Sub From_a_wysiwyg_with_a_linked_file_the_dialog_opens_on_its_first_load()
        Dim client = Admin()
        Dim ids = {5, 7, 4, 9}.Select(Function(c) NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('link', @c, 'link')", P("@c", c))).ToArray()
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @w, 1, 1, 1), (@w, @l, 1, 1, 1), (@l, @e, 1, 1, 1), (@e, @f, 1, 1, 1)",
               P("@w", ids(0)), P("@l", ids(1)), P("@e", ids(2)), P("@f", ids(3)))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@f, 20, 0, 'link.pdf'), (@f, 25, 0, '/ContentUpdate/')", P("@f", ids(3)))
        Dim page = Html(Send(client, "fileupload.aspx?image_id=" & ids(0) & "&link_file=1"))
        Assert.Contains("id=""FilenameBox""", page)
    End Sub

    ''' <summary>With FileCategories 1 the Ändern tab offers the tags beside the mandatory categories: a new one is
    ''' linked to the file and shown ticked.</summary>
    <Fact>
    Public Sub With_FileCategories_1_a_new_tag_is_linked_to_the_file_and_shown_ticked()
        Dim client = Admin()
        Dim file = NewObject(9)
        Dim url = "fileupload.aspx?image_id=" & file.Item1
        Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", "tags.pdf", Text.Encoding.UTF8.GetBytes("%PDF tags"))
        Scalar("INSERT INTO _CUB_FILES_CATEGORIES (category_name, status, type, Mandatory) VALUES (@n, 1, 1, 1)", P("@n", "m" & file.Item3))
        Setting("FileCategories", "1")
        Try
            Dim page = Html(Send(client, url, Form(Html(Send(client, url)), "__EVENTTARGET", "ChangeTabLink")))
            page = Html(Send(client, url, Form(page, "NewTagBox", "t" & file.Item3, "NewTagButton", "OK")))
            Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_FILES_FILES_CATEGORIES l JOIN _CUB_FILES f ON f._CUB_FILES_Id = l.fk_CUB_FILES_Id " &
                                        "JOIN _CUB_FILES_CATEGORIES c ON c._CUB_FILES_CATEGORIES_Id = l.fk_CUB_FILES_CATEGORIES_Id " &
                                        "WHERE f.templatepath = @t AND c.category_name = @n AND c.Mandatory = 0", P("@t", file.Item2), P("@n", "t" & file.Item3))))
            Assert.Matches(">t" & file.Item3 & "</span><input [^>]*checked=""checked""", page)
        Finally
            Setting("FileCategories", "0")
        End Try
    End Sub

    ''' <summary>With FileCategories 2 a ticked mandatory category is stored; the file's last one is not taken off.</summary>
    <Fact>
    Public Sub With_FileCategories_2_a_ticked_category_is_stored_and_the_last_one_stays()
        Dim client = Admin()
        Dim file = NewObject(9)
        Dim url = "fileupload.aspx?image_id=" & file.Item1
        Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", "muss.pdf", Text.Encoding.UTF8.GetBytes("%PDF muss"))
        Dim category = NewId("INSERT INTO _CUB_FILES_CATEGORIES (category_name, status, type, Mandatory) VALUES (@n, 1, 1, 1)", P("@n", "m" & file.Item3))
        Dim links = Function() CInt(Scalar("SELECT COUNT(*) FROM _CUB_FILES_FILES_CATEGORIES l JOIN _CUB_FILES f ON f._CUB_FILES_Id = l.fk_CUB_FILES_Id " &
                                           "WHERE f.templatepath = @t AND l.fk_CUB_FILES_CATEGORIES_Id = @c", P("@t", file.Item2), P("@c", category)))
        Setting("FileCategories", "2")
        Try
            Dim page = Html(Send(client, url, Form(Html(Send(client, url)), "__EVENTTARGET", "ChangeTabLink")))
            Dim box = Item(page, "MussRepeater", "m" & file.Item3) & "$CatBox"
            page = Html(Send(client, url, Form(page, "__EVENTTARGET", box, box, "on")))
            Assert.Equal(1, links())
            Assert.DoesNotContain("id=""LastTagOKButton""", page)

            Dim untick = Form(page, "__EVENTTARGET", box)
            untick.Remove(box)
            page = Html(Send(client, url, untick))
            Assert.Equal(1, links())
            Assert.Contains("id=""LastTagRemovedPopUp""", page)
        Finally
            Setting("FileCategories", "0")
        End Try
    End Sub

    ''' <summary>With ImageCategories 1 the image dialog opens on its Ändern tab with the image tags; a new one is linked
    ''' to the image and shown ticked. "Save & close" stores the description; its script, which updates the opener's
    ''' image where the opener's language is the image's, closes the dialog.</summary>
    <Fact>
    Public Sub With_ImageCategories_1_the_image_dialog_opens_and_a_new_tag_is_linked_to_the_image_and_shown_ticked()
        Dim client = Admin()
        Dim image = NewImage(client)
        Setting("ImageCategories", "1")
        Try
            Dim page = Html(Send(client, image.Item4))
            page = Html(Send(client, image.Item4, Form(page, "NewTagBox", "t" & image.Item3, "NewTagButton", "OK")))
            Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_IMAGES_IMAGES_CATEGORIES l JOIN _CUB_IMAGES i ON i._CUB_IMAGES_Id = l.fk_CUB_IMAGES_Id " &
                                        "JOIN _CUB_IMAGES_CATEGORIES c ON c._CUB_IMAGES_CATEGORIES_Id = l.fk_CUB_IMAGES_CATEGORIES_Id " &
                                        "WHERE i.templatepath = @t AND c.category_name = @n AND c.Mandatory = 0", P("@t", image.Item2), P("@n", "t" & image.Item3))))
            Assert.Matches(">t" & image.Item3 & "</span><input [^>]*checked=""checked""", page)
            Dim saved = Html(Send(client, image.Item4, Form(page, "DescriptionBox", "Foto" & image.Item3, "btnSaveClose", "x")))
            Assert.Equal("Foto" & image.Item3, Prop(image.Item1, "Legend"))
            Assert.Matches("(?s)function getQueryStringLang\(.*if \(getQueryStringLang\(opener\.document\.location\.href\) == '0'\).*self\.close\(\);", saved)
        Finally
            Setting("ImageCategories", "0")
        End Try
    End Sub

    ''' <summary>With ImageCategories 2 the image dialog lists the mandatory categories; a ticked one is stored.</summary>
    <Fact>
    Public Sub With_ImageCategories_2_a_ticked_category_is_stored_for_the_image()
        Dim client = Admin()
        Dim image = NewImage(client)
        Dim category = NewId("INSERT INTO _CUB_IMAGES_CATEGORIES (category_name, status, type, Mandatory) VALUES (@n, 1, 1, 1)", P("@n", "m" & image.Item3))
        Setting("ImageCategories", "2")
        Try
            Dim page = Html(Send(client, image.Item4))
            Dim box = Item(page, "MussRepeater", "m" & image.Item3) & "$CatBox"
            Send(client, image.Item4, Form(page, "__EVENTTARGET", box, box, "on"))
            Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_IMAGES_IMAGES_CATEGORIES l JOIN _CUB_IMAGES i ON i._CUB_IMAGES_Id = l.fk_CUB_IMAGES_Id " &
                                        "WHERE i.templatepath = @t AND l.fk_CUB_IMAGES_CATEGORIES_Id = @c", P("@t", image.Item2), P("@c", category))))
        Finally
            Setting("ImageCategories", "0")
        End Try
    End Sub

    ''' <summary>The Delete tab of the image dialog lists by name the image its object left, not the one it shows; its preview
    ''' asks, and OK deletes the image.</summary>
    <Fact>
    Public Sub The_delete_tab_lists_an_unused_image_by_name_and_deletes_it()
        Dim client = Admin()
        Dim image = NewImage(client)
        Upload(client, image.Item4, Form(Html(Send(client, image.Item4)), "EventBox", "upload", "HiddenUploadButton", "x"), "FileUpload", "neu.png", Png())
        Dim page = Html(Send(client, image.Item4, Form(Html(Send(client, image.Item4)), "__EVENTTARGET", "DeleteTabLink")))
        Assert.Equal({"photo.png"}, Regex.Matches(page, "<td id=""DeleteableImageRepeater_ctl\d+_tdImgDelCol[^>]*>([^ <]*)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
        Dim button = Regex.Match(page, "name=""(DeleteableImageRepeater\$ctl\d+\$SelectButton)""").Groups(1).Value
        page = Html(Send(client, image.Item4, Form(page, button & ".x", "5", button & ".y", "5")))
        Assert.Matches("id=""MyDeleteConfirmQuestion"">[^<]+</span>\s*<img id=""DeletePreviewImg""[^>]*>\s*photo\.png", page)
        Html(Send(client, image.Item4, Form(page, "__EVENTTARGET", "DeleteConfirmed")))
        Dim webpath = CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")).TrimEnd("/"c)
        Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(webpath), "ContentUpdate", "fd_" & image.Item3)
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "photo.png")))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "neu.png")))
        Assert.True(CBool(Scalar("SELECT Hide FROM _CUB_IMAGES WHERE templatepath = @t AND filename = 'photo.png'", P("@t", image.Item2))))
    End Sub

    ''' <summary>The administrator's right to disable images (pictureDisable), given or taken in EditCUContact.</summary>
    Private Shared Sub PictureDisable(client As HttpClient, allowed As Boolean)
        Dim url = "EditCUContact.aspx?ContactID=1&tab=2"
        Dim page = Html(Send(client, url))
        Dim box = Regex.Match(page, "name=""(repPermission\$ctl\d+\$chkPermission)"" [^>]*value=""pictureDisable""").Groups(1).Value
        Dim fields = Form(page, "chkActive", "on", box, "pictureDisable", "btnUpdate", "x")
        If Not allowed Then fields.Remove(box)
        Html(Send(client, url, fields))
    End Sub

    ''' <summary>The image dialog offers its disable list only to a user with the right; there it disables the image (after
    ''' its question) and enables it again.</summary>
    <Fact>
    Public Sub An_image_is_disabled_in_the_disable_list_and_enabled_again()
        Dim client = Admin()
        Dim image = NewImage(client)
        Dim disabled = Function() CBool(Scalar("SELECT disabled FROM _CUB_IMAGES WHERE templatepath = @t AND filename = 'photo.png'", P("@t", image.Item2)))
        Assert.DoesNotContain("DisableTabLink", Html(Send(client, image.Item4)))
        PictureDisable(client, True)
        Try
            Dim page = Html(Send(client, image.Item4, Form(Html(Send(client, image.Item4)), "__EVENTTARGET", "DisableTabLink")))
            For Each expected In {True, False}
                Dim link = Regex.Match(page, "__doPostBack\(&#39;(repDisableImage\$ctl\d+\$lnkEnableDisable)&#39;").Groups(1).Value
                Assert.DoesNotContain("id=""btnDisableConfirmed""", page)
                page = Html(Send(client, image.Item4, Form(page, "__EVENTTARGET", link)))
                Assert.Contains("photo.png", Regex.Match(page, "id=""DisablePreviewPopupPanel"".*", RegexOptions.Singleline).Value)
                page = Html(Send(client, image.Item4, Form(page, "btnDisableConfirmed", "x")))
                Assert.Equal(expected, disabled())
            Next
        Finally
            PictureDisable(client, False)
        End Try
    End Sub
End Class
