Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the file screens of the CU back end (/ContentUpdate/tool/) over HTTP with the cookie of a real login: the file
''' manager on a folder of the CU application (the host maps no path of another application), the download page and
''' handler, the thumbnail page, the document trash and the file category admin; the database is the started
''' stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_FileManager_Tests

    ''' <summary>The CU application's folder: the public site's folder (CU setting webpath) lies beside it.</summary>
    Private Shared ReadOnly AppFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")).TrimEnd("/"c)), "ContentUpdate")

    ''' <summary>The multipart postback of the page's form with a file in the file input fileField, as a browser sends it.</summary>
    Private Shared Function Upload(client As HttpClient, page As String, fields As Dictionary(Of String, String), fileField As String, fileName As String, content As Byte()) As HttpResponseMessage
        ' Each entry of fields becomes a plain text part named by its key. Hidden fields and the
        ' button that triggers the postback therefore travel beside the file, as they do in a
        ' browser's multipart post.
        Dim body As New MultipartFormDataContent
        For Each f In fields
            body.Add(New StringContent(f.Value), f.Key)
        Next
        ' The file part is sent as application/octet-stream whatever its extension, so the page
        ' sees only the file name passed in fileName, never a sniffed type.
        Dim file As New ByteArrayContent(content)
        file.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/octet-stream")
        body.Add(file, fileField, fileName)
        ' Blocks on .Result and returns the raw response without following or checking it; callers
        ' that care assert on the status code themselves.
        Return client.PostAsync(Tool & page, body).Result
    End Function

    ''' <summary>A new folder of the CU application made with the file manager's "new folder" button; returns its name.</summary>
    Private Shared Function NewFolder(client As HttpClient, parent As String) As String
        ' Guid format "N" gives 32 hex digits with no dashes; the first 8 make a short name unique
        ' enough that reruns against the same folder don't collide.
        Dim name = "fm013_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' parent goes into the query string unencoded, so it must be a path the URL already
        ' allows, such as "/" or "/fm013_1a2b3c4d".
        Dim url = "FileManager.aspx?action=addnew&folder=" & parent & "&new=folder"
        ' Two requests are made: a GET to load the form, then a postback of that form with the
        ' name filled in. The file manager answers a successful creation with a redirect, which is
        ' the only thing asserted here; the folder itself is checked by callers.
        Assert.Equal(HttpStatusCode.Redirect, Send(client, url, Form(Html(Send(client, url)), "NewFolderTextBox", name, "NewFolderButton", "OK")).StatusCode)
        Return name
    End Function

    ''' <summary>The postback of form with each file of Selected (comma-separated here) as a field of its own, as a browser
    ''' posts the list's checked boxes.</summary>
    Private Shared Function PostSelected(client As HttpClient, page As String, form As Dictionary(Of String, String)) As HttpResponseMessage
        ' A Dictionary can hold the key Selected only once, so callers pack all chosen items into
        ' one comma-separated value. Here every field except Selected is kept as is.
        Dim fields = form.Where(Function(f) f.Key <> "Selected").ToList()
        ' Selected is split on commas and re-added as repeated pairs, e.g. "file:a.txt,file:b.bin"
        ' becomes Selected=file:a.txt&Selected=file:b.bin. An item whose own name holds a comma
        ' can't be sent this way.
        fields.AddRange(form("Selected").Split(","c).Select(Function(v) New KeyValuePair(Of String, String)("Selected", v)))
        Return client.PostAsync(Tool & page, New FormUrlEncodedContent(fields)).Result
    End Function

    ''' <summary>The index of the data row of the grid (client id grid) that holds text.</summary>
    Private Shared Function Row(page As String, grid As String, text As String) As Integer
        ' The search starts at the grid's id attribute, and the lazy Singleline pattern matches
        ' each row across line breaks. Skip(1) drops the header row, so 0 is the first data row,
        ' the index the grid's Select$ argument expects. Without a match the result is -1, and if
        ' the grid id is absent IndexOf gives -1 and Substring throws.
        Return Regex.Matches(page.Substring(page.IndexOf("id=""" & grid & """")), "<tr[^>]*>.*?</tr>", RegexOptions.Singleline).Cast(Of Match).Skip(1).ToList().FindIndex(Function(m) m.Value.Contains(text))
    End Function

    ''' <summary>
    ''' One folder goes through the whole life cycle: upload, zip, delete, unzip, move inside and
    ''' outside the roots, then download. Each step reads the fresh page first, because every
    ''' postback needs the page's current form state.
    ''' </summary>
    <Fact>
    Public Sub FileManager_uploads_lists_zips_unzips_moves_and_deletes_and_DownloadFile_sends_the_bytes()
        Dim client = Admin()
        Dim name = NewFolder(client, "/")
        Dim folder = IO.Path.Combine(AppFolder, name)
        Assert.True(IO.Directory.Exists(folder))
        Dim url = "FileManager.aspx?folder=/" & name
        ' "the first file" is 14 bytes in UTF-8; with the 3000 random bytes of b.bin the pair
        ' weighs 3014 bytes.
        Dim first = Text.Encoding.UTF8.GetBytes("the first file")
        Dim second = New Byte(2999) {}
        ' A fixed seed keeps b.bin's bytes the same on every run, so a byte-for-byte comparison
        ' after unzip and download is repeatable.
        Call New Random(14).NextBytes(second)
        ' Only the first upload's redirect is asserted; the second is checked through the listing
        ' on the next lines.
        Assert.Equal(HttpStatusCode.Redirect, Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "x"), "FileUpload", "a.txt", first).StatusCode)
        Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "x"), "FileUpload", "b.bin", second)
        Dim page = Html(Send(client, url))
        Assert.Contains("a.txt</span>", page)
        Assert.Contains("b.bin</span>", page)

        ' the zip icon shows the size of the chosen files, the zip button packs them
        page = Html(PostSelected(client, url, Form(page, "Selected", "file:a.txt,file:b.bin", "ShowZip.x", "3", "ShowZip.y", "3")))
        ' 3014 bytes / 1024 = 2.943, shown as 2.94 KB. The class [.,] accepts either decimal
        ' separator, whichever culture the server formats with.
        Assert.Matches("2[.,]94 KB", page)
        PostSelected(client, url, Form(page, "Selected", "file:a.txt,file:b.bin", "ZipFileName", "ab.zip", "ZipButton", "x"))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "ab.zip")))

        ' deleted, then unpacked again from the zip
        page = Html(Send(client, url))
        ' Deleting goes through PostSelected because two files are chosen; a single item, as in
        ' the unzip below, fits in one plain Selected field.
        PostSelected(client, url, Form(page, "Selected", "file:a.txt,file:b.bin", "DeleteButton", "x"))
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "a.txt")))
        Send(client, url, Form(Html(Send(client, url)), "Selected", "file:ab.zip", "UnZipButton", "x"))
        ' b.bin was deleted above, so equal bytes here can only come from unpacking ab.zip.
        Assert.Equal(second, IO.File.ReadAllBytes(IO.Path.Combine(folder, "b.bin")))

        ' moved into a sub folder
        Dim subFolder = IO.Path.Combine(folder, NewFolder(client, "/" & name))
        ' MoveDestination carries the target as Base64 of the UTF-8 absolute path, not as a path
        ' relative to the file manager's folder.
        Send(client, url, Form(Html(Send(client, url)), "Selected", "file:a.txt", "MoveDestination", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(subFolder)), "MoveButton", "x"))
        Assert.Equal(first, IO.File.ReadAllBytes(IO.Path.Combine(subFolder, "a.txt")))
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "a.txt")))
        ' a folder of the public site lies outside the file manager's roots: the file stays
        Dim outside = IO.Directory.CreateDirectory(IO.Path.Combine(CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")), name)).FullName
        Send(client, url, Form(Html(Send(client, url)), "Selected", "file:b.bin", "MoveDestination", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(outside)), "MoveButton", "x"))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "b.bin")))
        Assert.False(IO.File.Exists(IO.Path.Combine(outside, "b.bin")))

        ' the download link of the list sends the file; a file that is not there gets an empty answer
        page = Html(Send(client, url))
        ' Without Singleline the lazy .*? cannot cross a line break, so the link must stand on the
        ' same line as the file name. It takes the first DownloadFile.aspx href after
        ' "b.bin</span>".
        Dim link = Regex.Match(page, "b\.bin</span>.*?href='(DownloadFile\.aspx\?[^']+)'").Groups(1).Value
        Dim download = Send(client, link)
        Assert.Equal(second, download.Content.ReadAsByteArrayAsync().Result)
        ' The Content-Disposition header is what makes a browser save the body under the file's
        ' name; only the presence of the name in it is checked.
        Assert.Contains("b.bin", download.Content.Headers.GetValues("Content-Disposition").First())
        ' filename is an absolute server path, URL-encoded. For a path that doesn't exist the page
        ' answers with an empty body rather than an error status.
        Assert.Empty(Send(client, "DownloadFile.aspx?filename=" & WebUtility.UrlEncode(IO.Path.Combine(folder, "none.bin"))).Content.ReadAsByteArrayAsync().Result)
    End Sub

    ''' <summary>The file manager's editor (editor.aspx?path=) shows and saves a file in its encoding, ISO-8859-1.</summary>
    <Fact>
    Public Sub The_editor_keeps_the_umlauts_of_an_ISO_8859_1_file()
        Dim client = Admin()
        Dim file = IO.Path.Combine(AppFolder, NewFolder(client, "/"), "latin1.txt")
        Dim latin1 = Text.Encoding.GetEncoding("iso-8859-1")
        IO.File.WriteAllBytes(file, latin1.GetBytes("Grüße aus Köln"))
        ' The path is Base64 of the UTF-8 file path, then URL-encoded, because Base64 may hold +,
        ' / and =, which would be misread in a query string.
        Dim url = "editor.aspx?path=" & WebUtility.UrlEncode(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(file)))
        Dim page = Html(Send(client, url))
        ' The page may write the umlauts as HTML entities, so the text is compared after
        ' HtmlDecode.
        Assert.Contains("Grüße aus Köln", WebUtility.HtmlDecode(page))
        Send(client, url, Form(page, "EditorTextBox", "Grüße aus Köln!", "SaveButton", "x"))
        ' "Grüße aus Köln!" is 15 bytes in ISO-8859-1 but 18 in UTF-8 (ü, ß and ö take two bytes
        ' each), so equal bytes prove the file was saved in its own encoding.
        Assert.Equal(latin1.GetBytes("Grüße aus Köln!"), IO.File.ReadAllBytes(file))
    End Sub

    ''' <summary>
    ''' The uploaded PNG is checked through the thumbnail page, the image detail page and
    ''' filedownload.ashx, for both a present and a missing file.
    ''' </summary>
    <Fact>
    Public Sub An_uploaded_image_gets_a_thumbnail_and_its_details_and_filedownload_sends_it_or_fails_on_a_missing_file()
        Dim client = Admin()
        Dim name = NewFolder(client, "/")
        Dim png As Byte()
        ' A blank 80 x 60 bitmap is encoded to PNG in memory; the Using disposes both the bitmap
        ' and the stream once the bytes are copied out.
        Using bitmap As New Drawing.Bitmap(80, 60), stream As New IO.MemoryStream
            bitmap.Save(stream, Drawing.Imaging.ImageFormat.Png)
            png = stream.ToArray()
        End Using
        Dim url = "FileManager.aspx?folder=/" & name
        Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "x"), "FileUpload", "photo.png", png)

        ' the thumbnail page of the field editor's image column
        Dim thumb = Send(client, "img.aspx?filename=/ContentUpdate/" & name & "/photo.png&width=20&height=15")
        ' The thumbnail comes back as JPEG even though the source is PNG.
        Assert.Equal("image/jpeg", thumb.Content.Headers.ContentType.MediaType)
        Using thumbnail = Drawing.Image.FromStream(New IO.MemoryStream(thumb.Content.ReadAsByteArrayAsync().Result))
            ' 20 x 15 keeps the source's 4:3 ratio (80 x 60), so the exact size can be asserted
            ' whether or not the page preserves aspect.
            Assert.Equal(New Drawing.Size(20, 15), thumbnail.Size)
        End Using

        ' an image object of the start page shows it: the detail page tells its size and where it is used
        Dim image = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 6, @n)", New SqlParameter("@n", name))
        ' The image object is hung under object 3 so that the detail page has a place of use to
        ' report.
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @o, 1, 1, 1)", New SqlParameter("@o", image))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 20, 0, 'photo.png'), (@o, 25, 0, @t)",
               New SqlParameter("@o", image), New SqlParameter("@t", "/ContentUpdate/" & name & "/"))
        ' Folder and file of ImageDetail.aspx go in the same Base64-then-URL-encode form as the
        ' editor's path.
        Dim base64 = Function(value As String) WebUtility.UrlEncode(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(value)))
        Dim detail = Html(Send(client, "ImageDetail.aspx?lang=0&folder=" & base64("ContentUpdate/" & name) & "&file=" & base64("photo.png")))
        Assert.Contains("80 x 60", detail)
        ' The image id and the page caption "Startseite" must be adjacent cells of one row, which
        ' ties this object to that page.
        Assert.Matches("<td>" & image & "</td><td>Startseite</td>", detail)

        Dim file = IO.Path.Combine(AppFolder, name, "photo.png")
        ' Unlike DownloadFile.aspx, this handler takes the absolute file path and answers a
        ' missing file with status 500 instead of an empty body.
        Assert.Equal(png, Send(client, "filedownload.ashx?file=" & WebUtility.UrlEncode(file)).Content.ReadAsByteArrayAsync().Result)
        Assert.Equal(HttpStatusCode.InternalServerError, Send(client, "filedownload.ashx?file=" & WebUtility.UrlEncode(file & ".none")).StatusCode)
    End Sub

    ''' <summary>
    ''' Two PDFs of one file object are uploaded and deleted, then looked up in the trash. One is
    ''' restored by selecting its row and the other is purged by emptying the trash.
    ''' </summary>
    <Fact>
    Public Sub A_document_deleted_in_the_file_dialog_goes_to_FileTrash_which_restores_it_or_empties_the_trash()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' a file object of the start page kept in the database store (FileStore 1); two documents uploaded and deleted in its dialog
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 9, @n)", New SqlParameter("@n", "trash" & tag))
        ' The FileStore value is attached via a lookup by property name, so the test doesn't
        ' depend on that field's id. The value '1' stores the documents in the database.
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @o, 1, 1, 1)", New SqlParameter("@o", id))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, '1' FROM OBJ_PROP_FIELD WHERE propertyname = 'FileStore'", New SqlParameter("@o", id))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 4, 0, '/files/'), (@o, 25, 0, '/ContentUpdate/files/')", New SqlParameter("@o", id))
        ' The tag is in both names, so the documentstore rows can be found by exact filename and
        ' don't clash with other runs.
        For Each name In {"r" & tag & ".pdf", "d" & tag & ".pdf"}
            ' url is declared with an initializer inside the loop, so it starts over each
            ' iteration and the &imgName suffix added below never piles up.
            Dim url = "fileupload.aspx?image_id=" & id
            Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", name, Text.Encoding.UTF8.GetBytes("%PDF " & name))
            url &= "&imgName=" & name & "&delete=true"
            ' Deleting takes the delete URL's page and its confirmation button; the document is
            ' then flagged deleted rather than removed.
            Send(client, url, Form(Html(Send(client, url)), "DeleteOKButton", "OK"))
        Next
        ' Returns the deleted flag of the document with that prefix; when the row no longer exists
        ' the result is Nothing, which the purge assertion relies on.
        Dim document = Function(name As String) Scalar("SELECT deleted FROM documentstore WHERE filename = @f", New SqlParameter("@f", name & tag & ".pdf"))
        Assert.True(CBool(document("r")))

        Dim page = Html(Send(client, "FileTrash.aspx"))
        Assert.Contains("d" & tag & ".pdf", page)
        ' The grid is driven the way its Select link would post it: __EVENTTARGET names the grid
        ' and __EVENTARGUMENT is Select$ plus the row index Row works out.
        page = Html(Send(client, "FileTrash.aspx", Form(page, "__EVENTTARGET", "DocumentGrid", "__EVENTARGUMENT", "Select$" & Row(page, "DocumentGrid", "r" & tag))))
        ' Selecting a row in the trash restores it: the flag is cleared and the row leaves the
        ' listing.
        Assert.False(CBool(document("r")))
        Assert.DoesNotContain("r" & tag & ".pdf", page)

        page = Html(Send(client, "FileTrash.aspx", Form(page, "ClearButton", "x")))
        ' Emptying takes two steps: ClearButton shows a confirmation, and OKButton on that page
        ' does the purge.
        Send(client, "FileTrash.aspx", Form(page, "OKButton", "x"))
        Assert.Null(document("d"))
        ' Only flagged rows are purged; the restored document keeps its row with deleted false.
        Assert.False(CBool(document("r")))
    End Sub

    ''' <summary>
    ''' A category is added, then renamed through the grid; the id read after the add proves the
    ''' rename updates the same row.
    ''' </summary>
    <Fact>
    Public Sub CubFileCategoriesForm_adds_a_category_and_renames_it()
        Dim client = Admin()
        Dim name = "cat013_" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Posted names carry the user control's naming container with $ (FileCat1$...). The grid's
        ' client id used by Row below carries _ instead.
        Dim page = Html(Send(client, "CubFileCategoriesForm.aspx?tb=0", Form(Html(Send(client, "CubFileCategoriesForm.aspx?tb=0")), "FileCat1$NameTextBox", name, "FileCat1$MandatoryCheckbox", "on", "FileCat1$SaveButton", "x")))
        ' The row is looked up with Mandatory = 1 and status = 1, so the ticked checkbox must have
        ' been stored, not just the name.
        Dim id = CInt(Scalar("SELECT _CUB_FILES_CATEGORIES_Id FROM _CUB_FILES_CATEGORIES WHERE category_name = @n AND Mandatory = 1 AND status = 1", New SqlParameter("@n", name)))
        Assert.Contains(name, page)

        ' chosen in the grid and saved under another name: the same row changes
        page = Html(Send(client, "CubFileCategoriesForm.aspx?tb=0", Form(page, "__EVENTTARGET", "FileCat1$CategoriesGrid", "__EVENTARGUMENT", "Select$" & Row(page, "FileCat1_CategoriesGrid", name))))
        ' The selected row's id stays in the page's form state, so saving with a changed name
        ' updates that row instead of adding a new one.
        Send(client, "CubFileCategoriesForm.aspx?tb=0", Form(page, "FileCat1$NameTextBox", name & "x", "FileCat1$SaveButton", "x"))
        Assert.Equal(name & "x", CStr(Scalar("SELECT category_name FROM _CUB_FILES_CATEGORIES WHERE _CUB_FILES_CATEGORIES_Id = @i", New SqlParameter("@i", id))))
    End Sub
    ''' <summary>
    ''' The public site's handler is exercised without a back-end login: requesting a link mails it,
    ''' and the hash in it unlocks the file exactly once asked for.
    ''' </summary>
    <Fact>
    Public Sub SecureFileAccess_mails_a_download_link_whose_hash_answers_the_file_once_asked_for()
        Dim client = Site.Client()
        ' A unique address lets the test pick out its own mail among all .eml files of the run.
        Dim email = "dl" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
        Dim answer = Html(Send(client, "SecureFileAccess.ashx?action=request&serviceDefinitionId=1&fileName=report.pdf&email=" & email &
                               "&websiteUrl=" & WebUtility.UrlEncode("http://127.0.0.1/download.aspx") & "&callback=got"))
        ' callback=got makes the handler answer in the JSONP form got("..."). The anchored pattern
        ' requires the whole body to be that call, with the link in its ReturnValue.
        Dim link = Regex.Match(answer, "^got\(""\{ReturnValue :\\""(http://127\.0\.0\.1/download\.aspx\?hash=\w+)\\""\}""\);$").Groups(1).Value
        Assert.NotEmpty(link)
        ' Single fails if no mail, or more than one mail, contains the address.
        Dim mail = IO.Directory.GetFiles(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "mail"), "*.eml").Select(Function(f) IO.File.ReadAllText(f)).Single(Function(t) t.Contains(email))
        ' The mail body is quoted-printable: "=" plus CRLF is a soft line break, and "=3D" stands
        ' for "=", so both are undone before looking for the link.
        Assert.Contains(link, mail.Replace("=" & vbCrLf, "").Replace("=3D", "="))

        ' 5 is the length of "hash=", so this keeps everything after it.
        Dim hash = link.Substring(link.IndexOf("hash=") + 5)
        Assert.Equal("true|/files/report.pdf", Html(Send(client, "SecureFileAccess.ashx?action=download&hash=" & hash)))
        ' A leading 0 turns the hash into one the handler doesn't know, which it answers with
        ' "false|none".
        Assert.Equal("false|none", Html(Send(client, "SecureFileAccess.ashx?action=download&hash=0" & hash)))
        ' Without serviceDefinitionId and websiteUrl the request produces no link.
        Assert.Contains("Cannot Generate link", Html(Send(client, "SecureFileAccess.ashx?action=request&fileName=report.pdf&email=" & email)))
        Assert.Equal("Wrong Access Type!", Html(Send(client, "SecureFileAccess.ashx?action=other")))
    End Sub
    ''' <summary>
    ''' A file object on a page of a new web is uploaded, served by the public site, found and
    ''' renamed by the directory search, and then used for the upload applet's resume and
    ''' temp-folder paths.
    ''' </summary>
    <Fact>
    Public Sub A_file_uploaded_in_the_back_end_is_served_publicly_found_and_renamed_and_an_applet_upload_resumes()
        Dim client = Admin()
        Dim name = "pub" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' a web whose template path lies in the CU application (the seed's web has the public site's /templates/, which
        ' the CU application's host does not map), its page and a file object: stored under /ContentUpdate/files/,
        ' linked on the public site as /files/
        Dim web = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 1, @n)", New SqlParameter("@n", name))
        ' Web, page and file object are chained under object 1 below, and the page gets a language
        ' row for language 0.
        Dim page = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('docs', 3, 'docs')")
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 9, @n)", New SqlParameter("@n", name))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1, @w, 1, 3, 5), (@w, @p, 1, 3, 1), (@p, @o, 1, 3, 1); INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@p, 0)",
               New SqlParameter("@w", web), New SqlParameter("@p", page), New SqlParameter("@o", id))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@w, 25, 0, '/ContentUpdate/'), (@o, 4, 0, '/files/'), (@o, 25, 0, '/ContentUpdate/files/')",
               New SqlParameter("@w", web), New SqlParameter("@o", id))
        Dim content = New Byte(999) {}
        ' 1000 seeded random bytes give content that is the same on every run and can't be
        ' confused with any other file.
        Call New Random(15).NextBytes(content)
        Dim url = "fileupload.aspx?image_id=" & id
        Upload(client, url, Form(Html(Send(client, url)), "UploadButton", "Upload"), "filefield", name & ".pdf", content)
        ' A fresh public-site client fetches files/<name>.pdf, so the bytes come through the
        ' public URL, not the back end.
        Assert.Equal(content, Site.Client().GetAsync("files/" & name & ".pdf").Result.Content.ReadAsByteArrayAsync().Result)

        ' the page made a directory page in its Properties tab: the page editor shows its directory-name row and the search
        ' button, which opens the search for the page
        For Each field In {"Deletable", "PageAsFileDirectory", "PageDirectorySearchModifyActive"}
            ' Each property is set through the back end's own form, so this test depends on
            ' SetProperty of the other part's tests.
            Part_013_EntriesAndLinks_Tests.SetProperty(client, page, web, field, "1")
        Next
        ' All three property rows must now hold '1' for the page, whatever SetProperty does in
        ' between.
        Assert.Equal(3, CInt(Scalar("SELECT COUNT(*) FROM OBJ_PROP_VALUE WHERE obj_id = @p AND obj_prop_field_id IN (53, 130, 138) AND [value] = '1'", New SqlParameter("@p", page))))
        url = "page.aspx?page_id=" & page & "&parent_id=" & web & "&WebID=" & web & "&Lang=0"
        Dim editor = Html(Send(client, url))
        ' The directory-name row appears only after the Properties tab's button has been posted,
        ' not in the first page.
        Assert.Contains("id=""liDirectoryName""", Html(Send(client, url, Form(editor, "btnPageProperties", "x"))))
        ' The search button opens its URL through window.open in its onclick; the pattern reads
        ' that URL out of the decoded markup.
        url = Regex.Match(WebUtility.HtmlDecode(editor), "id=""btnSearchDirectory"" type=""button"" value=""Verzeichnis durchsuchen""[^>]*window\.open\('([^']*)'").Groups(1).Value
        Assert.Equal("File_Directory_Search.aspx?rootId=" & page, url)

        ' found below the page by a part of its name, none by an unknown name, then renamed: object, file row and file
        Dim search = Html(Send(client, url))
        ' name plus "zz" matches nothing, and the result page shows a count of 0.
        Assert.Contains(">0 ", Html(Send(client, url, Form(search, "txtFileNameSearch", name & "zz", "btnSearch", "x"))))
        ' name.Substring(0, 7) is "pub" and four hex digits, a proper prefix, so a hit proves the
        ' search matches part of a name.
        Dim found = Html(Send(client, url, Form(search, "txtFileNameSearch", name.Substring(0, 7), "btnSearch", "x")))
        Assert.Contains(">" & id & "</span>", found)
        ' idColection lists the chosen ids, each after a "|". Action index 2 with txtNewName
        ' renames the object.
        Send(client, url, Form(found, "idColection", "|" & id, "actionSelectedIndex", "2", "txtNewName", name & "x", "btnApply", "x"))
        Assert.Equal(name & "x.pdf", CStr(Scalar("SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = @o AND obj_prop_field_id = 20", New SqlParameter("@o", id))))
        ' Exactly one _CUB_FILES row must carry the new name under the same template path.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE templatepath = '/ContentUpdate/files/' AND filename = @f", New SqlParameter("@f", name & "x.pdf"))))
        Assert.Equal(content, Site.Client().GetAsync("files/" & name & "x.pdf").Result.Content.ReadAsByteArrayAsync().Result)
        ' The old name's file is gone, so the rename moved the file instead of copying it.
        Assert.False(IO.File.Exists(IO.Path.Combine(AppFolder, "files", name & ".pdf")))

        ' the upload applet's target keeps a first chunk in the web's temp folder and tells its size, so the upload resumes
        url = "JavaUpload.aspx?pageId=" & page & "&fileName=" & name & ".zip&totalSize=4&FilePath_=" & name & ".zip&action="
        ' totalSize says 4 bytes but only 2 are posted, leaving the upload unfinished.
        Assert.StartsWith("<javapowupload><ok /></javapowupload>", Html(client.PostAsync(Tool & url & "upload", New ByteArrayContent({1, 2})).Result))
        ' The check action reports the 2 bytes already held, which is the size from which the
        ' applet resumes.
        Assert.StartsWith("<javapowupload><ok size='2'/>", Html(Send(client, url & "check")))

        ' the search's browse button (openMultiUpload, no default page and part) has the applet put a folder's file into the
        ' search's temporary folder
        Dim temp = Regex.Match(WebUtility.HtmlDecode(search), "openMultiUpload\('Upload\|" & page & "\|([^|]*)\|").Groups(1).Value
        ' Empty defaultPageId and defaultPartId plus Temp4FileDirectorySearch send the file to the
        ' search's temp folder. FilePath_ carries the sub folder neu/ that the file must land in.
        url = "JavaUpload.aspx?pageId=" & page & "&defaultPageId=&defaultPartId=&lang=0&Temp4FileDirectorySearch=" & Uri.EscapeDataString(temp) & "&listid=&fileName=" & name & ".txt&totalSize=2&FilePath_=neu/" & name & ".txt&fixedDate=&action=upload"
        Assert.StartsWith("<javapowupload><ok /></javapowupload>", Html(client.PostAsync(Tool & url, New ByteArrayContent({1, 2})).Result))
        ' In the page the Base64 padding "=" is written as "-_-"; undone and decoded, it gives the
        ' temp folder's path on disk.
        Assert.True(IO.File.Exists(IO.Path.Combine(Text.Encoding.UTF8.GetString(Convert.FromBase64String(temp.Replace("-_-", "="))), "neu", name & ".txt")))
    End Sub
    ''' <summary>
    ''' An FTP server is started on the upload folder and its address is registered in the settings.
    ''' An image and a text file are pushed over FTP, the import takes in only the image, which is
    ''' then given a category in the image list.
    ''' </summary>
    <Fact>
    Public Sub Images_come_in_over_FTP_and_FileCategoriesForm_categorizes_them()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' the FTP server: this machine's, on the folder of the uploads (CU setting FileFtpPath), its address in FileFtpUrl
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Port 0 lets the system pick a free port; the listener is stopped at once so the FTP
        ' server can bind that same port.
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim ftpRoot = CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'FileFtpPath'"))
        Using ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -w -p " & port & " -d " & ftpRoot) With {.UseShellExecute = False, .RedirectStandardError = True})
            Try
                ' 50 tries 200 ms apart wait up to about 10 seconds for the server to accept
                ' connections. If it never does, the loop simply ends and later steps fail.
                For i = 1 To 50
                    Try
                        Using probe As New Sockets.TcpClient("127.0.0.1", port)
                        End Using
                        Exit For
                    Catch ex As Sockets.SocketException
                        Threading.Thread.Sleep(200)
                    End Try
                Next
                ' Any existing FileFtpUrl is removed first, so the settings page inserts the only
                ' row with this run's port.
                Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = 'FileFtpUrl'")
                Dim settings = Html(Send(client, "CUSettings.aspx", Form(Html(Send(client, "CUSettings.aspx")), "btnInsertEntry", "x")))
                ' The new entry's id is the current highest id plus one.
                Send(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", "FileFtpUrl", "txtInsValue", "ftp://127.0.0.1:" & port & "/", "btnSave", "x"))

                ' an image and a text file uploaded into the user's folder (DBOwner and user name)
                Dim folder = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("dboadmin"))
                ' The empty name creates the user's folder first; the two files are then uploaded
                ' into it. Both receive the same 30 x 20 PNG bytes, so only the name tells the
                ' text file apart.
                For Each f In {"", "photo" & tag & ".png", "readme" & tag & ".txt"}
                    Dim request = CType(WebRequest.Create("ftp://127.0.0.1:" & port & "/" & folder & "/" & f), FtpWebRequest)
                    request.Method = If(f = "", WebRequestMethods.Ftp.MakeDirectory, WebRequestMethods.Ftp.UploadFile)
                    If f <> "" Then
                        Using bitmap As New Drawing.Bitmap(30, 20), stream = request.GetRequestStream()
                            bitmap.Save(stream, Drawing.Imaging.ImageFormat.Png)
                        End Using
                    End If
                    Try
                        request.GetResponse().Close()
                    Catch ex As WebException When f = ""
                    End Try
                Next

                ' a page of the web with a container and an image (the image list previews through it)
                Dim ids = {3, 4, 6}.Select(Function(c) NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", "cat" & tag), New SqlParameter("@c", c))).ToArray()
                ' Page, container and image are chained under object 2, the web whose id is passed
                ' as webid.
                Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, @p, 1, 3, 9), (@p, @k, 1, 3, 1), (@k, @i, 1, 3, 1)",
                       New SqlParameter("@p", ids(0)), New SqlParameter("@k", ids(1)), New SqlParameter("@i", ids(2)))

                ' a category made on the first tab
                Dim url = "FileCategoriesForm.aspx?tb=0&webid=2&page_id=" & ids(0)
                ' The category is made on the first tab, and its id is then read back by name.
                Send(client, url, Form(Html(Send(client, url)), "filecategories1$NameTextBox", "cat" & tag, "filecategories1$SaveButton", "x"))
                Dim category = CInt(Scalar("SELECT category_id FROM FILECATEGORIES WHERE category_name = @n", New SqlParameter("@n", "cat" & tag)))

                ' the web's image folder chosen, the FTP import shows the address and moves the image there; the text file is dropped
                url = "FileCategoriesForm.aspx?tb=1&webid=2&page_id=" & ids(0)
                ' sel|0 is the argument a TreeView postback uses to select its first node, here
                ' the web's image folder.
                Dim page = Html(Send(client, url, Form(Html(Send(client, url)), "__EVENTTARGET", "imagecategories1$DirectoriesTreeView", "__EVENTARGUMENT", "sel|0")))
                page = Html(Send(client, url, Form(page, "imagecategories1$ImageUploadButton", "x")))
                Assert.Contains("ftp://127.0.0.1:" & port & "/" & folder, page)
                ' The import's save moves files into the chosen folder; the asserts below show the
                ' text file is removed from the FTP folder and named on the page.
                page = Html(Send(client, url, Form(page, "imagecategories1$FtpUpload$SaveButton", "x")))
                Dim images = IO.Path.Combine(CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")), "templates", "images")
                Assert.True(IO.File.Exists(IO.Path.Combine(images, "photo" & tag & ".png")))
                Assert.False(IO.File.Exists(IO.Path.Combine(ftpRoot, folder, "readme" & tag & ".txt")))
                Assert.Contains("readme" & tag & ".txt", page)

                ' the image chosen in the list gets the category
                page = Html(Send(client, url, Form(page, "imagecategories1$ShowImagesButton", "x")))
                ' Quotes in the postback script are HTML-encoded as &#39;. The link button is the
                ' one whose img shows the imported photo.
                Dim link = Regex.Match(page, "__doPostBack\(&#39;([^&]+linkbutton1)&#39;,&#39;&#39;\)""><img[^>]*src=""/templates/images/photo" & tag).Groups(1).Value
                page = Html(Send(client, url, Form(page, "__EVENTTARGET", link)))
                ' The checkbox is picked by its value, the category's id, because its name depends
                ' on its place in the list.
                Dim box = Regex.Match(page, "name=""([^""]+CategoriesList\$ctl\d+\$CategoriesBox)""[^>]*value=""" & category & """").Groups(1).Value
                Send(client, url, Form(page, box, "on", "imagecategories1$SaveButton", "x"))
                Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM FILECATEGORIES_CATEGORIES WHERE fk_category_id = @c AND path = @p",
                                            New SqlParameter("@c", category), New SqlParameter("@p", "/templates/images/photo" & tag & ".png"))))
            Finally
                ' The FTP server is killed in Finally so it doesn't outlive a failed assertion.
                ftp.Kill()
            End Try
        End Using
    End Sub
    ''' <summary>After one image's categories are saved, the images then ticked in the list get the ticked category and the
    ''' first image keeps its own.</summary>
    <Fact>
    Public Sub ImageCategoriesManager_gives_the_ticked_images_the_category_after_one_image_was_saved()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim images = IO.Path.Combine(CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")), "templates", "images")
        ' CreateDirectory does nothing if the folder exists, so the two images can be written
        ' directly.
        IO.Directory.CreateDirectory(images)
        For Each name In {"one", "two"}
            Using bitmap As New Drawing.Bitmap(30, 20)
                bitmap.Save(IO.Path.Combine(images, name & tag & ".png"), Drawing.Imaging.ImageFormat.Png)
            End Using
        Next
        Dim ids = {3, 4, 6}.Select(Function(c) NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", "ic" & tag), New SqlParameter("@c", c))).ToArray()
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, @p, 1, 3, 9), (@p, @k, 1, 3, 1), (@k, @i, 1, 3, 1)",
               New SqlParameter("@p", ids(0)), New SqlParameter("@k", ids(1)), New SqlParameter("@i", ids(2)))
        Dim category = NewId("INSERT INTO FILECATEGORIES (category_name) VALUES (@n)", New SqlParameter("@n", "ic" & tag))
        ' Counts rows tying this category to one image's public path; 1 means tagged once, with no
        ' duplicate.
        Dim tagged = Function(name As String) CInt(Scalar("SELECT COUNT(*) FROM FILECATEGORIES_CATEGORIES WHERE fk_category_id = @c AND path = @p",
                                                          New SqlParameter("@c", category), New SqlParameter("@p", "/templates/images/" & name & tag & ".png")))

        Dim url = "FileCategoriesForm.aspx?tb=1&webid=2&page_id=" & ids(0)
        Dim page = Html(Send(client, url, Form(Html(Send(client, url)), "__EVENTTARGET", "imagecategories1$DirectoriesTreeView", "__EVENTARGUMENT", "sel|0")))
        page = Html(Send(client, url, Form(page, "imagecategories1$ShowImagesButton", "x")))
        ' The capture stops before $linkbutton1, leaving the item's naming prefix, which also
        ' addresses that item's ImageBox.
        Dim item = Function(name As String) Regex.Match(page, "__doPostBack\(&#39;([^&]+)\$linkbutton1&#39;,&#39;&#39;\)""><img[^>]*src=""/templates/images/" & name & tag).Groups(1).Value
        Dim one = item("one"), two = item("two")
        page = Html(Send(client, url, Form(page, "__EVENTTARGET", one & "$linkbutton1")))
        Dim box = Regex.Match(page, "name=""([^""]+CategoriesList\$ctl\d+\$CategoriesBox)""[^>]*value=""" & category & """").Groups(1).Value
        page = Html(Send(client, url, Form(page, box, "on", "imagecategories1$SaveButton", "x")))
        Assert.Equal(1, tagged("one"))
        ' The category box stays ticked and only two's ImageBox is added, so the save has to apply
        ' the category to two without a duplicate row for one.
        Send(client, url, Form(page, box, "on", two & "$ImageBox", "on", "imagecategories1$SaveButton", "x"))
        Assert.Equal(1, tagged("two"))
        Assert.Equal(1, tagged("one"))
    End Sub
    <Fact>
    Public Sub ProductCategories_gives_an_object_the_ticked_product_categories_and_takes_the_others_away()
        Dim client = Admin()
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('prodcat013', 4, 'prodcat013')")
        Dim url = "product_categories.aspx?button=1&lang=0&obj_id=" & id
        ' Returns the object's product categories as a sorted comma list, or '' when none, so the
        ' assertions can compare plain strings.
        Dim categories = Function() CStr(Scalar("SELECT COALESCE(group_concat(c), '') FROM (SELECT fk_PROD_base_Category_id AS c FROM PROD_Base_Object_Category WHERE fk_obj_id = @o AND button_reference = 1 ORDER BY 1)", New SqlParameter("@o", id)))
        ' SelectedCategories is posted as one field holding "4,5", not as repeated fields.
        Dim page = Html(Send(client, url, Form(Html(Send(client, url)), "SelectedCategories", "4,5", "btnSave", "x")))
        Assert.Equal("4,5", categories())
        ' The answer page shows category 4 ticked after saving.
        Assert.Matches("value='4'[^>]*checked='checked'", page)
        ' Posting only "5" must remove 4, not just add.
        Send(client, url, Form(page, "SelectedCategories", "5", "btnSave", "x"))
        Assert.Equal("5", categories())
    End Sub
    <Fact>
    Public Sub FileBulkUpload_adds_a_list_entry_per_uploaded_file_and_leaves_out_a_program()
        Dim client = Admin()
        Dim tag = "bulk" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' a list of the start page whose master entry holds a file object stored under /ContentUpdate/files/
        Dim ids = {7, 4, 9}.Select(Function(c) NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", tag), New SqlParameter("@c", c))).ToArray()
        ' The master entry hangs under the list with relation type 2, whereas list entries are
        ' counted below with type 1, so only new entries are counted.
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @l, 1, 3, 8), (@l, @m, 2, 3, 1), (@m, @f, 1, 3, 1)",
               New SqlParameter("@l", ids(0)), New SqlParameter("@m", ids(1)), New SqlParameter("@f", ids(2)))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@f, 4, 0, '/files/'), (@f, 25, 0, '/ContentUpdate/files/')", New SqlParameter("@f", ids(2)))

        Dim page = Html(Send(client, "tool_FileBulkUpload.aspx?path=3-2&page_id=3&webid=2&lang=0&mode=0&listid=" & ids(0)))
        ' The upload URL is read from the page's script, where & is written as %26; that is undone
        ' so the query works as is.
        Dim handler = Regex.Match(page, "uploadUrl: ""([^""]+)""").Groups(1).Value.Replace("%26", "&")
        Dim content = Text.Encoding.UTF8.GetBytes("%PDF " & tag)
        For Each name In {tag & ".pdf", tag & ".exe"}
            Dim body As New MultipartFormDataContent
            body.Add(New ByteArrayContent(content), "Filedata", name)
            ' Both posts answer 200, including the .exe, so whether it was kept can only be seen
            ' on disk and in the database.
            Assert.Equal(HttpStatusCode.OK, client.PostAsync(Tool & handler, body).Result.StatusCode)
        Next
        Assert.Equal(content, IO.File.ReadAllBytes(IO.Path.Combine(AppFolder, "files", tag & ".pdf")))
        Assert.False(IO.File.Exists(IO.Path.Combine(AppFolder, "files", tag & ".exe")))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE templatepath = '/ContentUpdate/files/' AND filename = @f", New SqlParameter("@f", tag & ".pdf"))))
        ' the list's new entry: a copy of the master whose file object shows the file
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS e JOIN OBJ_RELATIONS f ON f.parent_obj_id = e.child_obj_id JOIN OBJ_PROP_VALUE v ON v.obj_id = f.child_obj_id " &
                                    "WHERE e.parent_obj_id = @l AND e.type = 1 AND v.obj_prop_field_id = 20 AND v.[value] = @f", New SqlParameter("@l", ids(0)), New SqlParameter("@f", tag & ".pdf"))))
    End Sub
    <Fact>
    Public Sub FileExplorer_makes_a_folder_in_the_web_root_opens_it_and_refuses_one_outside()
        Dim client = Admin()
        Dim name = "fe013_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim url = "FileExplorer.aspx?action=addnew&folder=/&new=folder"
        Dim page = Html(Send(client, url))
        ' Both posts reuse the same first page's form state.
        Send(client, url, Form(page, "NewFolderTextBox", name, "NewFolderButton", "OK"))
        ' "../" plus the name would resolve to a folder beside the CU application's folder. The
        ' assert two lines down shows nothing is created there.
        Send(client, url, Form(page, "NewFolderTextBox", "../" & name, "NewFolderButton", "OK"))
        Assert.True(IO.Directory.Exists(IO.Path.Combine(AppFolder, name)))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(AppFolder), name)))
        ' The browse view for the target field shows the opened folder as the web root followed by
        ' "/name/".
        Assert.Contains("{WebRoot} /" & name & "/<", Html(Send(client, "FileExplorer.aspx?field=target&folder=/" & name)))
    End Sub
End Class
